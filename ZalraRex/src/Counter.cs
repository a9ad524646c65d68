/*
 * Holds a named integer count and reports each change to a status indicator. The CurrentCount
 * setter, Increment and Decrement each raise StatusIndicatorUpdateEvent with UpdateInfo, which
 * carries the count as text, the name and no color. FireStatusUpdateEvent lets subclasses send
 * their own text under the same name.
 */
namespace ZalraRex
{
    public class Counter : IStatusUpdater
    {
        protected string _name;
        protected int _currentCount;


        /// <summary>
        /// Leaves _name null and the count 0; subclasses that call it assign the protected fields
        /// themselves.
        /// </summary>
        public Counter()
        {

        }
        public Counter(string Name)
            : this(Name, 0)
        {
        }

        public Counter(string Name, int InitialCount)
        {
            _currentCount = InitialCount;
            _name = Name;

        }

        public int CurrentCount
        {
            get { return _currentCount; }
            set
            {
                _currentCount = value;
                if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(this.UpdateInfo);
            }
        }
        public virtual void Reset()
        {
            Reset(0);
        }

        /// <summary>
        /// Assigns through CurrentCount so that a reset is reported like any other change.
        /// </summary>
        public virtual void Reset(int ResetCount)
        {
            CurrentCount = ResetCount;
        }

        public virtual int Increment()
        {
            // Changes the field directly and raises the event here, so subclass overrides that
            // call this first add their own notifications after this one.
            this._currentCount++;
            if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(this.UpdateInfo);
            return _currentCount;
        }

        public virtual int Decrement()
        {
            this._currentCount--;
            if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(this.UpdateInfo);
            return _currentCount;
        }

        protected void FireStatusUpdateEvent(string Text)
        {
            if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(new StatusIndicatorUpdateArgs(Text, _name, StatusIndicator.Colors.None));
        }

        #region IStatusUpdater Members

        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get { return new StatusIndicatorUpdateArgs(_currentCount.ToString(), _name, StatusIndicator.Colors.None); }
        }

        #endregion
    }
}
