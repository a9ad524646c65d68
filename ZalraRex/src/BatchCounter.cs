/*
 * Counts items toward a preset batch size and announces when the batch is complete. SetPresetCount
 * zeroes the count and sets a target. Each Increment then publishes a "count/preset" status text.
 * When the count equals the preset, it raises BatchCountReachedEvent, then clears both the preset
 * and the count, so the counter waits for a new preset.
 */
using System;


namespace ZalraRex
{
    public class BatchCounter : Counter, IActionStatusUpdater
    {
        public event EnhancedEventHandler BatchCountReachedEvent;

        protected int _presetCount;

        public BatchCounter(string Name)
            :base()
        {
            _currentCount = 0;
            _name = Name;
        }

        #region IActionStatusUpdater Members

        public void StatusUpdateAction()
        {

        }

        #endregion

        public int PresetBatchCount
        {
            get { return _presetCount; }
        }

        public void SetPresetCount(int PresetCount)
        {
            // Goes through the CurrentCount setter, so subscribers first receive a plain "0"
            // before the "0/preset" text below.
            CurrentCount = 0;
            _presetCount = PresetCount;
            if(_presetCount > 0)
            {
                FireStatusUpdateEvent(this.ToString());
            }
        }

        public override int Increment()
        {
            base.Increment();
            if(_presetCount > 0)
            {
                FireStatusUpdateEvent(this.ToString());
            }
            // Example: with a preset of 3, the third Increment shows "3/3", raises "Batch Count: 3
            // Reached", then zeroes the preset and the count.
            if(_currentCount == _presetCount)
            {
                if (BatchCountReachedEvent != null) BatchCountReachedEvent(new EventParams(_name, String.Format("Batch Count: {0} Reached", _presetCount)));
                _presetCount = 0;
                CurrentCount = 0;
            }
                return _currentCount;
        }



        public override string ToString()
        {
            if (_presetCount > 0)
            {
                return string.Format("{0}/{1}", _currentCount, _presetCount);
            }
            else
            {
                // With no positive preset, the text is the preset itself, such as "0", not the
                // count.
                return _presetCount.ToString();
            }
        }

    }
}
