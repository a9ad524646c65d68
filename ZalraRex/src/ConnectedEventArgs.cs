/*
 * Event arguments carrying one connected flag, set by the constructor and still writable
 * afterwards through Connected.
 */
using System;

namespace ZalraRex
{
    public class ConnectedEventArgs : EventArgs
    {
        private bool _connected;
        

        public ConnectedEventArgs(bool connected)
        {
            _connected = connected;
        }

        public bool Connected
        {
            get { return _connected; }
            set { _connected = value; }
        }
    }
}
