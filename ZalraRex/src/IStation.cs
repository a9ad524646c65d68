using System;

namespace ZalraRex
{
    /// <summary>
    /// Interface that should be implemented by any Station.  Although not
    /// required, it's hightly advised that you have all of your classes and objects
    /// implement an interface.  This will allow for better encapsulation between a
    /// class's implementation and it's public accessible contract.
    /// </summary>
    public interface IStation
    {
        /// <summary>
        /// Gets the name of this station.
        /// </summary>
        String Name { get; }

        /// <summary>
        /// Required station's must complete before the next station in the line
        /// can be processed.  Set to false for stations that can be missed to add
        /// to the cycle time.
        /// </summary>
        Boolean IsRequired { get; set; }

        /// <summary>
        /// Tells the StationLine whether or not the machine is actually empty.
        /// Should return true when the station is empty.  Bases on actuator position?
        /// </summary>
        Boolean IsEmpty { get; }

        /// <summary>
        /// Informs the StationLine that this station is the last station.
        /// The StationLine will stop feeding once this station is told to run.
        /// </summary>
        bool IsLastStation { get; }

        /// <summary>
        /// Gets the station number of the current station
        /// </summary>
        int StationNumber { get; }

        /// <summary>
        /// Gets the station's internal StateMachine and steppable states.
        /// </summary>
        StateMachine StateMachine { get; }

        /// <summary>
        /// Use for starting a station within a StationLine
        /// </summary>
        void Run();

        /// <summary>
        /// Stops the station
        /// </summary>
        void Stop();

        /// <summary>
        /// Gets the station's status outside of the active running state machine
        /// </summary>
        Status Status{ get; }

        /// <summary>
        /// StationCompleteEvent - tells the stationline the station is complete
        /// </summary>
        event StationCompleteEventHandler StationCompleteEvent;

        /// <summary>
        /// StationStatusIndicatorUpdateEvent - tells parent controller to update status indicatory
        /// </summary>
        event StationStatusIndicatorEventHandler StationStatusIndicatorEvent;

        /// <summary>
        /// StationTestResultEvent - report a test result JUST like a part wide event handler - same function
        /// </summary>
        event StationTestResultEventHandler StationTestResultEvent;


    }
}
