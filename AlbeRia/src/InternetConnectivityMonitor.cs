/*
 * Tracks Internet access by combining the Windows network list manager's connectivity flag with an
 * HTTP fetch of the public IP address from a configured server, and raises acquired or lost
 * events. A background worker polls every second, and operating system address and availability
 * notifications trigger extra checks. Every path, including Start and RaiseInternetStatus, goes
 * through OnNetworkChange, which writes the shared connected flag and address. Access counts only
 * when the address fetch returns text. Start must come before reading IsInternetConnected or
 * ExternalIPAddress; otherwise both throw.
 */
using System;
using System.Net.Http;
using System.Runtime.CompilerServices;
using System.Threading;
using Microsoft.WindowsAPICodePack.Net;

namespace AlbeRia
{
    public class InternetAccessAcquiredEventArgs
    {
        /// <summary>
        /// Holds the text returned by the address server with newlines removed; it is internal, so
        /// only this assembly reads it.
        /// </summary>
        internal string externalIPAddress;

        public InternetAccessAcquiredEventArgs(string inExternalIPAddress)
        {
            externalIPAddress = inExternalIPAddress;
        }
    }

    public class InternetAccessLostEventArgs
    {
        public InternetAccessLostEventArgs()
        {
        }
    }

    public class InternetConnectivityMonitor
    {
        public delegate void InternetAccessAcquiredEventHandler(object sender, InternetAccessAcquiredEventArgs args);
        public delegate void InternetAccessLostEventHandler(object sender, InternetAccessLostEventArgs args);

        public event InternetAccessAcquiredEventHandler InternetAccessAcquired;
        public event InternetAccessLostEventHandler InternetAccessLost;

        public const int DEFAULT_HTTP_PORT = 80;
        public const int DEFAULT_HTTPS_PORT = 443;
        public const string HTTPS_IDENTIFIER = "https";  // If the external IP server address starts with this, then use the HTTPS port, otherwise the HTTP port
        public const int DEFAULT_INTERNET_ROVER_INTERVAL = 1000;  // In milliseconds
        public const int DEFAULT_ADDRESS_TIMEOUT = 3000;  // In milliseconds

        private System.ComponentModel.BackgroundWorker _internetMonitor;
        private string _externalIPServer;  // An Internet site or resource from which to determine or "rove" the external IP address.
        private int _externalIPPort;
        private bool _internetConnected;
        private bool _started;
        private object _startStopLock;

        private string _externalIPAddress;


        /// <summary>
        /// The worker is created here but not run, so nothing is checked until Start.
        /// </summary>
        public InternetConnectivityMonitor(string externalIPServer, int externalIPPort=0)
        {
            _externalIPServer = externalIPServer;
            _externalIPPort = externalIPPort;
            // A port of zero or less is chosen from the scheme: 443 for "https..." addresses, 80
            // otherwise.
            if (externalIPPort <= 0)
            {
                if (externalIPServer.StartsWith(InternetConnectivityMonitor.HTTPS_IDENTIFIER))
                    _externalIPPort = InternetConnectivityMonitor.DEFAULT_HTTPS_PORT;
                else
                    _externalIPPort = InternetConnectivityMonitor.DEFAULT_HTTP_PORT;
            }

            _startStopLock = new Object();
            _started = false;
            _internetConnected = false;

            CreateMonitorWorker();
        }

        private void CreateMonitorWorker()
        {
            _internetMonitor = new System.ComponentModel.BackgroundWorker();
            _internetMonitor.DoWork += new System.ComponentModel.DoWorkEventHandler(_internetMonitor_DoWork);
            _internetMonitor.WorkerSupportsCancellation = true;
        }

        private void _internetMonitor_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // Each pass compares only the OS flag. On a change it calls OnNetworkChange, which may
            // set the flag back to false when the fetch fails. For example, if the OS reports
            // access but every fetch fails, each pass sees a change, so a fetch and a lost event
            // happen about once a second. Cancellation is noticed only between sleeps.
            while (!((System.ComponentModel.BackgroundWorker)sender).CancellationPending)
            {
                bool lastConnectedStatus = _internetConnected;
                _internetConnected = NetworkListManager.IsConnectedToInternet;
                if (lastConnectedStatus != _internetConnected)
                    this.OnNetworkChange(true);

                Thread.Sleep(InternetConnectivityMonitor.DEFAULT_INTERNET_ROVER_INTERVAL);
            }
        }
        /// <summary>
        /// Re-checks now and raises the event that matches the result even if nothing changed, so a
        /// listener can learn the current state.
        /// </summary>
        public void RaiseInternetStatus()
        {
            this.OnNetworkChange(true);
        }
        public void Start()
        {
            lock (_startStopLock)
            {
                if (_started)
                    return;

                // A worker still finishing after Stop is left to end, and a new one is started.
                if (_internetMonitor.IsBusy)
                {
                    CreateMonitorWorker();
                }
                _internetMonitor.RunWorkerAsync();

                //Register for network events
                System.Net.NetworkInformation.NetworkChange.NetworkAddressChanged += new System.Net.NetworkInformation.NetworkAddressChangedEventHandler(this._networkChange_NetworkAddressChanged);
                System.Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged += new System.Net.NetworkInformation.NetworkAvailabilityChangedEventHandler(this._networkChange_NetworkAvailabilityChanged);

                // _started is set before the first check, so handlers can read IsInternetConnected
                // and ExternalIPAddress without them throwing.
                _started = true;
                this.OnNetworkChange(false);  // Raise status events
            }
        }

        public void Stop()
        {
            lock (_startStopLock)
            {
                if (!_started)
                    return;

                // CancelAsync only requests a stop, and the worker ends after its current sleep;
                // this is why Start replaces a worker that is still busy.
                _internetMonitor.CancelAsync();

                //Unregister for network events
                System.Net.NetworkInformation.NetworkChange.NetworkAddressChanged -= new System.Net.NetworkInformation.NetworkAddressChangedEventHandler(this._networkChange_NetworkAddressChanged);
                // Removing with a new delegate works because delegates for the same method and
                // target compare equal.
                System.Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged -= new System.Net.NetworkInformation.NetworkAvailabilityChangedEventHandler(this._networkChange_NetworkAvailabilityChanged);

                _started = false;
            }
        }

        public bool IsInternetConnected
        {
            get
            {
                if (!_started)
                    throw new Exception("InternetConnectivityManager not started");
                return _internetConnected;
            }
        }

        public string ExternalIPAddress
        {
            get
            {
                if (!_started)
                    throw new Exception("InternetConnectivityManager not started");
                return _externalIPAddress;
            }
        }
        
        public bool IsStarted
        {
            get
            {
                return _started;
            }
        }

        private void _networkChange_NetworkAddressChanged(object sender, EventArgs args)
        {
            this.OnNetworkChange(true);
        }

        private void _networkChange_NetworkAvailabilityChanged(object sender, EventArgs args)
        {
            this.OnNetworkChange(true);
        }

        public string GetPublicIPv4Address()
        {
            return InternetConnectivityMonitor.GetPublicIPv4Address(_externalIPServer, _externalIPPort);
        }

        /// <summary>
        /// The port is appended to the end of the whole server string; e.g. a string starting with
        /// "https" and port 0 is requested as that string followed by ":443". Any failure,
        /// including the three-second timeout, returns an empty string, which callers treat as no
        /// access.
        /// </summary>
        public static string GetPublicIPv4Address(string externalIPServer, int externalIPPort)
        {
            string prefix = externalIPServer;
            int port = externalIPPort;
            if (externalIPPort <= 0)
            {
                if (externalIPServer.StartsWith(InternetConnectivityMonitor.HTTPS_IDENTIFIER))
                    port = InternetConnectivityMonitor.DEFAULT_HTTPS_PORT;
                else
                    port = InternetConnectivityMonitor.DEFAULT_HTTP_PORT;
            }

            try
            {
                string externalIPServerPlus = string.Format("{0}:{1}", prefix, port);
                // A new HttpClient is made per call and the request is waited on synchronously, so
                // the calling thread blocks for up to 3 seconds.
                HttpClient client = new HttpClient();
                client.Timeout = TimeSpan.FromMilliseconds(DEFAULT_ADDRESS_TIMEOUT);
                return client.GetStringAsync(externalIPServerPlus).GetAwaiter().GetResult().Replace("\n", "");
            }
            catch (Exception ex)
            {
                return "";
            }
        }

        /// <summary>
        /// An acquired event is raised when connected and the call is forced or the connection is
        /// new. A lost event is raised when disconnected and the call is forced or the connection
        /// was just lost. With forceUpdate true, exactly one of the two is raised on each call.
        /// </summary>
        private void OnNetworkChange(bool forceUpdate)
        {
            bool previouslyConnected = _internetConnected;
            _internetConnected = NetworkListManager.IsConnectedToInternet;
            if (_internetConnected)
                _externalIPAddress = this.GetPublicIPv4Address();
            else
                _externalIPAddress = "";
            // A network the OS reports as online counts as no access if the address server gives
            // no answer.
            _internetConnected = _externalIPAddress != "";

            if (_internetConnected && forceUpdate || (!previouslyConnected && _internetConnected))
            {
                if (this.InternetAccessAcquired != null)
                    this.InternetAccessAcquired(this, new InternetAccessAcquiredEventArgs(_externalIPAddress));
            }
            if (!_internetConnected && forceUpdate || (previouslyConnected && !_internetConnected))
            {
                if (this.InternetAccessLost != null)
                    this.InternetAccessLost(this, new InternetAccessLostEventArgs());
            }
        }
    }
}
