/*
 * Base class that holds the current fix and a buffer of recent fixes, and turns reports from
 * subclasses into LocationAcquired and LocationLost events. Subclasses implement DoStart and
 * DoStop. They call OnLocationAcquired for each good reading and OnLocationLost for each failed
 * one. Start and Stop call DoStart and DoStop under a lock, and only when the started state
 * changes. _locationLock guards the current fix, the loss counter and the buffer, and both events
 * are raised after that lock is released.
 */
using ZalraRex;
using System;

namespace LocationControllerDriver
{
    public abstract class LocationController
    {
        public const int DEFAULT_LOCATION_LOST_COUNT = 100;
        public const int DEFAULT_LOCATION_BUFFER_SIZE = 1000;

        public delegate void LocationAcquiredEventHandler(object sender, LocationAcquiredEventArgs args);
        public delegate void LocationLostEventHandler(object sender, LocationLostEventArgs args);
        public event LocationAcquiredEventHandler LocationAcquired;
        public event LocationLostEventHandler LocationLost;

        //Thread locks
        object _startStopLock;
        /// <summary>
        /// _getLocationLock is taken only in LastKnownLocation, and always outside _locationLock,
        /// so the two locks are always acquired in the same order.
        /// </summary>
        object _locationLock;
        object _getLocationLock;

        private bool _started;
        private DateStampedLocation _currentLocation;
        /// <summary>
        /// _locationLostCount is the threshold and _locationLostCounter is the number of lost
        /// reports in a row since the last acquisition.
        /// </summary>
        private int _locationLostCount;
        private int _locationLostCounter;

        public LocationController(int bufferSize)
        {
            //Initialize thread locks
            _startStopLock = new object();
            _locationLock = new object();
            _getLocationLock = new object();

            _locationLostCount = LocationController.DEFAULT_LOCATION_LOST_COUNT;

            _locations = new CircularBuffer<DateStampedLocation>(bufferSize);
        }

        protected abstract void DoStart();

        protected abstract void DoStop();

        
        
        /// <summary>
        /// OnLocationAcquired pushes every fix to the front of this buffer, so recent history stays
        /// available after the current fix is cleared.
        /// </summary>
        private CircularBuffer<DateStampedLocation> _locations;

        //Basic properties
        //Is the controller running
        public bool IsStarted
        {
            get { return _started; }
        }

        //How many times should location be lost before reporting that it is lost?
        //REGION GET AND SET START
        public int LocationLostCount
        {
            get { return _locationLostCount; }
            set
            {
                if (value <= 0)
                {
                    throw new Exception("Location lost count must be greater than 0");
                }
                _locationLostCount = value;
            }
        }
        //REGION GET AND SET END

        //Gets the most recently saved locations
        public CircularBuffer<DateStampedLocation> Locations { get { return _locations; } }

        //Do we have a valid location?
        public bool LocationValid
        {
            get
            {
                lock (_locationLock)
                {
                    return _currentLocation != null;
                }
            }
        }

        //Gets front-most location in _locations or _currentLocation if valid
        public DateStampedLocation LastKnownLocation
        {
            get
            {
                // LocationValid takes _locationLock again inside this block. Monitor locks are
                // re-entrant, so the nested acquisition on the same thread does not deadlock.
                lock (_getLocationLock)
                lock (_locationLock)
                {
                    // _locationLock is held across the check and the return, so writers cannot
                    // change _currentLocation or the buffer in between.
                    if (LocationValid)
                    {
                        return _currentLocation;
                    }
                    // With no current fix, the value falls back to the buffer's Front(), where
                    // OnLocationAcquired pushes each fix.
                    return _locations.Front();
                }
            }
        }

        protected void OnLocationAcquired(DateStampedLocation dateStampedLocation)
        {
            bool isFirstLock;
            lock (_locationLock)
            {
                // True when there is no current fix: either the very first fix, or the first fix
                // after OnLocationLost cleared the previous one.
                isFirstLock = LocationValid == false;
                _currentLocation = dateStampedLocation;
                // Any acquisition restarts the count of lost reports in a row.
                _locationLostCounter = 0;

                _locations.PushFront(_currentLocation);
            }

            // Raised after the lock is released, so handlers run without holding _locationLock.
            LocationAcquired?.Invoke(this, new LocationAcquiredEventArgs(dateStampedLocation, isFirstLock));
        }

        protected void OnLocationLost()
        {
            DateStampedLocation lastLocation = null;
            lock (_locationLock)
            {
                // With no current fix, lost reports are ignored and the counter does not move, so
                // LocationLost fires at most once between acquisitions.
                if (LocationValid)
                {
                    // The post-increment compares the old value. With LocationLostCount 100,
                    // reports 1 to 100 raise the counter from 0 to 100, and the 101st report in a
                    // row sees 100 >= 100 and clears the fix.
                    if (_locationLostCounter++ >= LocationLostCount)
                    {
                        lastLocation = _currentLocation;
                        _currentLocation = null;
                    }
                }
            }
            // lastLocation is non-null only when this call cleared the fix.
            if (lastLocation != null)
            {
                LocationLost?.Invoke(this, new LocationLostEventArgs(lastLocation));
            }
        }

        //Methods
        //START
        public void Start()
        {
            lock (_startStopLock)
            {
                if (_started)
                {
                    return;
                }
                DoStart();
                // _started is set only after DoStart returns, so if DoStart throws, the controller
                // stays stopped and Start can be tried again.
                _started = true;
            }
        }
        //STOP
        public void Stop()
        {
            lock (_startStopLock)
            {
                if (!_started)
                {
                    return;
                }
                DoStop();
                // If DoStop throws, _started stays true.
                _started = false;
            }
        }
    }
}
