/*
 * A named device that exposes its IByteStreamConnection and raises response events.
 */
namespace ZalraRex
{
    public interface IDeviceConnection
    {
        string Name { get; }
        IByteStreamConnection Connection { get; }
		event EnhancedEventHandler ResponseEvent;
    }
}
