/*
 * A named connection with connection info, connect, disconnect and a connected flag.
 */
namespace ZalraRex
{
    public interface IConnectable
    {
        string Name { get;}
        string ConnectionInfo { get;}
        void Connect();
        void Disconnect();
        bool IsConnected { get;}
    }
}
