/*
 * Declares contracts for motion hardware. IController pairs a name with status updates.
 * IMotionAxis covers relative and absolute moves, jogs, stop, homing, velocity settings, soft
 * limits and units, and raises events for motion, homing, errors, parameter updates and limits.
 * IMotionAxisWithHomeInput extends IMotionAxis with a home input point. IMotionAxisOffsetPosition
 * stands alone, so a class takes on the offset behaviour only by also implementing that interface.
 */
using LogixInterfaceDotNet;

namespace ZalraRex
{
    public interface IController : IStatusUpdater
    {
        string Name { get; }
    }
    public interface IMotionAxis
    {
        double ActualPosition { get; }


        void RelativeMove(double Distance);
        void AbsoluteMove(double Position);
        void JogPositive();
        void JogNegative();
        void Stop();
        void Home();
        /// <summary>
        /// One velocity setter takes a percentage and the other a direct value; the interface
        /// leaves the scale and units to the implementer.
        /// </summary>
        void SetCommandedVelocityPercent(double Velocity);
        void SetCommandedVelocity(double Velocity);

        double ActualVelocity { get; }
        int MaxVelocity { get; }
        double PositiveLimit { get; set; }
        double NegativeLimit { get; set; }
        bool InPositiveLimit { get; }
        bool InNegativeLimit { get; }
        string Name { get; set; }
        IController Controller { get; }
        string PositionUnits { get; set; }
        string VelocityUnits { get; set; }
        bool IsEnabled { get; }
        bool CheckObstructed { get; }

        event MotionCompleteEventHandler HomeCompleteEvent;
        event MotionCompleteEventHandler MotionCompleteEvent;
        event EnhancedEventHandler ErrorEvent;
        event MotionAxisParameterUpdateEventHandler MotionAxisParameterUpdateEvent;
        event EnhancedEventHandler MotionAxisLimitEvent;
    }

    public interface IMotionAxisWithHomeInput : IMotionAxis
    {
        InputPoint HomeInput { get; }
    }

    public interface IMotionAxisOffsetPosition 
    {
        void SaveCurrentPositionAsOffset();
        double PositionOffset { get;}
    }
}
