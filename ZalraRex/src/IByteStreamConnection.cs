/*
 * A named byte-stream link that is also an ITerminal: connect and disconnect, send strings, clear
 * input, signal received data through an event, and keep a command list.
 */
namespace ZalraRex
{
    public interface IByteStreamConnection : ITerminal
    {
        event EnhancedEventHandler DataReceivedEvent;
        string EndOfTransmission { get; set; }

        void Send(string Data);
        void ClearInputBuffer();

        bool Connect();

        void Disconnect();

        bool IsConnected { get; }

        string Name { get; }

        string ConnectionName { get; }

        void AddCommand(string Command);

        ItemList<string> Commands { get; }
    }
}
