namespace ZalraRex
{
    /// <summary>
    /// A locking door guard has to be closed and locked before the StationLine can run
    /// </summary>
    public interface ILockingDoor
    {
        /// <summary>
        /// Both inputs must be true before the door counts as closed and locked.
        /// </summary>
        InputPoint DoorClosedInput { get; }
        InputPoint DoorLockedInput { get; }
        OutputPoint DoorLockOutput { get; }

        /// <summary>
        /// Drives DoorLockOutput.
        /// </summary>
        void LockDoor();

        void UnLockDoor();
    }
}
