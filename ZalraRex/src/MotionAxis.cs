/*
 * Abstract base for a motion axis that holds its name, position and velocity units and its maximum
 * velocity. The constructor creates a 500 ms timer but neither starts it nor attaches a handler.
 * MaxVelocity has no setter, so only derived classes can set _maxVelocity.
 */
using System.Timers;

namespace ZalraRex
{
    public abstract class MotionAxis
    {
        protected string _name;
        protected string _positionUnits;
        protected string _velocityUnits;
        protected int _maxVelocity;
        protected Timer _parameterUpdateTimer;

        public MotionAxis()
        {
            _parameterUpdateTimer = new Timer(500);
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string PositionUnits
        {
            get { return _positionUnits; }
            set { _positionUnits = value; }
        }
        public string VelocityUnits
        {
            get { return _velocityUnits; }
            set { _velocityUnits = value; }
        }
        public int MaxVelocity
        {
            get { return _maxVelocity; }
        }

    }
}
