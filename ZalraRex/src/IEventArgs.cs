/*
 * Event payload contract: sender name, description, raw bytes and an error flag.
 */
namespace ZalraRex
{
    public interface IEventArgs
    {
        string Sender { get; }
        string Description { get; }
        byte[] ByteData { get; }
        bool IsError { get; }
    }
}
