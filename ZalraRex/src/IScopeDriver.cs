/*
 * A named status updater that exposes an IByteStreamConnection.
 */
namespace ZalraRex
{
    public interface IScopeDriver : IStatusUpdater
    {
        string Name { get; }

        IByteStreamConnection Connection { get; }
    }
}
