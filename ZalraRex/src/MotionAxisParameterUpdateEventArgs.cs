/*
 * Carries one position and velocity reading for an axis. The constructor takes position first and
 * velocity second, and both values stay writable afterwards.
 */
using System;

namespace ZalraRex
{
    public class MotionAxisParameterUpdateEventArgs
    {
        private Double _velocity;
        private Double _position;

        public MotionAxisParameterUpdateEventArgs(Double position, Double velocity)
        {
            _position = position;
            _velocity = velocity;
        }

        public Double Velocity
        {
            get { return _velocity; }
            set { _velocity = value; }
        }
        public Double Position
        {
            get { return _position; }
            set { _position = value; }
        }
    }
}
