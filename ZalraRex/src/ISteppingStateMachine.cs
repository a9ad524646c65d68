namespace ZalraRex
{
    /// <summary>
    /// Provides a generic interface for State machines that can 
    /// be Programatically stepped through
    /// </summary>
    public interface ISteppingStateMachine
    {
        /// <summary>
        /// Begins single-step mode at the named state, which must be one of the names from
        /// GetStates.
        /// </summary>
        void StartSingleStepping(string State);

        /// <summary>
        /// Advances exactly one state while single stepping is active.
        /// </summary>
        void SingleStep();

        /// <summary>
        /// Runs the machine through one whole cycle starting from the named state.
        /// </summary>
        void SingleCycle(string State);

        /// <summary>
        /// The name of the state machine used for the StateMachine messages
        /// generated through the state machine.  The specified string is appended to this name
        /// when when state machine messages are generated.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Retrieve the state names of this machine used when stepping.
        /// </summary>
        /// <returns></returns>
        string[] GetStates();

        /// <summary>
        /// Stops the machine
        /// </summary>
        void Stop();

        /// <summary>
        /// Will send out updates when a Status event happens for the state machine
        /// </summary>
        event EnhancedEventHandler StateMachineStatusEvent;


        /// <summary>
        /// Will send out updates when a Complete event happens for the state machine
        /// </summary>
        event EnhancedEventHandler StateMachineCompleteEvent;
    }
}
