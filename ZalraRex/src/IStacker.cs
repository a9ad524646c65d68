/*
 * Stacker contract. It steps up or down, travels to the over-travel or empty positions, and stops.
 * It exposes empty and over-travel inputs and outputs for up, down, slow and clockwise. Speed uses
 * the StateMachineStacker.Speeds type, and an event signals completion.
 */
namespace ZalraRex
{
    public interface IStacker
    {
        void MoveUpNext();

        void MoveDownNext();

        void MoveToOverTravel();

        void MoveToEmpty();

        void Stop();

        InputPoint StackerEmptyInput { get; }

        InputPoint StackerOverTravelInput { get; }

        OutputPoint StackerMoveUpOutput { get; }

        OutputPoint StackerMoveDownOutput { get; }

        OutputPoint StackerMoveSlowOutput { get; }

        OutputPoint StackerDirectionClockWiseOutput { get; }

        string Name { get; }

        StateMachineStacker.Speeds MoveSpeed { get; set; }

        event EnhancedEventHandler StateMachineCompleteEvent;
    }
}
