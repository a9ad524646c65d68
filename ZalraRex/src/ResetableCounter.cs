/*
 * Counter that, besides the status update, raises NewCountEvent with the new count after
 * Increment, Decrement and Clear, and treats the status action as a request to clear.
 */
namespace ZalraRex
{
    public class ResetableCounter: Counter, IActionStatusUpdater
    {
        public event CountChangedEvent NewCountEvent;

        public ResetableCounter(string Name)
            : this(Name, 0)
        {
        }

        public ResetableCounter(string Name, int InitialCount):base()
        {
            _currentCount = InitialCount;
            _name = Name;
        }

        public override int Increment()
        {
            base.Increment();
            if(NewCountEvent != null) NewCountEvent(_currentCount);
            return _currentCount;
        }

        public override int Decrement()
        {
            base.Decrement();
            if(NewCountEvent != null) NewCountEvent(_currentCount);
            return _currentCount;
        }

        public void StatusUpdateAction()
        {
            Clear();
        }


        /// <summary>
        /// Reset from Counter is not overridden, so it updates the status without raising
        /// NewCountEvent.
        /// </summary>
        public void Clear()
        {
            CurrentCount = 0;
            if(NewCountEvent != null) NewCountEvent(_currentCount);
        }




    }
}
