/*
 * Gives connection classes a shared base that turns outgoing bytes into text and raises a
 * data-received event for incoming data. Subclasses supply the transport through the abstract
 * string Send, Connect and Disconnect. Byte sends and terminal commands both end up in that string
 * Send. The connected flag, receive buffer and end-of-transmission settings are protected state
 * that subclasses drive; this class only exposes them or clears the buffer.
 */
using System;

namespace ZalraRex
{
    public abstract class ByteStreamConnection : IByteStreamConnection, ITerminal
    {
        protected bool _isConnected;
        protected int _numberOfBytesToRecieve;
        private string _name;

        public abstract void Send(string Data);
        public abstract bool Connect();
        public abstract void Disconnect();
        public abstract string ConnectionName { get; }

        public event EnhancedEventHandler DataReceivedEvent;

        protected ItemList<string> _commands = new ItemList<string>();

        protected System.Text.StringBuilder _receivedBuffer = new System.Text.StringBuilder();
        protected string _endOfTransmission = String.Empty;
        protected bool _appendEOT = true;

        /// <summary>
        /// Name is stamped on every event this instance raises, and EOT seeds EndOfTransmission,
        /// which this class only stores.
        /// </summary>
        public ByteStreamConnection(string Name, string EOT)
        {
            _name = Name;
            _endOfTransmission = EOT;
        }

        /// <summary>
        /// Leaves _name null, so raised events carry a null name unless a subclass sets it.
        /// </summary>
        public ByteStreamConnection()
        {
        }

        public void SendTerminalCommand(string Command)
        {
            Send(Command);
        }

        public void AddCommand(string Command)
        {
            _commands.Add(Command);
        }

        /// <summary>
        /// Decodes the bytes as UTF-8 and routes them through the subclass's string Send, so both
        /// overloads share one transport.
        /// </summary>
        public virtual void Send(byte[] Data)
        {
            Send(System.Text.Encoding.UTF8.GetString(Data));
        }

        public virtual void OnDataReceived(byte[] Data)
        {
            // Raising is skipped when nothing has subscribed.
            if (DataReceivedEvent != null)
            {
                DataReceivedEvent(new EventParams(_name, Data));
            }
        }

        protected void OnDataReceived(string Data)
        {
            if (DataReceivedEvent != null)
            {
                DataReceivedEvent(new EventParams(_name, Data));
            }
        }

        public void ClearInputBuffer()
        {
            // Removing from index 0 for the full length empties the buffer but keeps the same
            // StringBuilder instance.
            _receivedBuffer.Remove(0, _receivedBuffer.Length);
        }

        public bool DoAppendEOT
        {
            get
            {
                return _appendEOT;
            }
            set
            {
                _appendEOT = value;
            }
        }

        public string EndOfTransmission
        {
            get
            {
                return _endOfTransmission;
            }
            set
            {
                _endOfTransmission = value;
            }
        }

        public bool IsConnected
        {
            get
            {
                return _isConnected;
            }
        }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public ItemList<string> Commands
        {
            get
            {
                return _commands;
            }
        }

        /// <summary>
        /// Strips each listed char everywhere in the string, not only at the ends: "a\r\nb" with
        /// {'\r','\n'} gives "ab". An empty array returns the input unchanged.
        /// </summary>
        public static string TrimIt(string TrimStr, char[] TrimChars)
        {
            foreach (char chr in TrimChars)
            {
                TrimStr = TrimStr.Replace(chr.ToString(), "");
            }
            return TrimStr;
        }
    }
}
