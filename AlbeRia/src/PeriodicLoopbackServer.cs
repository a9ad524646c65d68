using System;
using System.Collections.Generic;
using System.Threading;


using SuperSimpleTcp;

namespace AlbeRia {
	/// <summary>
	/// A lightweight server that provides constant up-to-date informaiton to loopback clients.
	/// </summary>
	public class PeriodicLoopbackServer {
		public PeriodicLoopbackServer(string message, int port = DefaultPort) {
			_server = new SimpleTcpServer(string.Format("{0}:{1}", DefaultIpAddress, port));
			_connectionsLock = new object();
			_connections = new HashSet<string>();
			_notificationTimer = new Timer(OnTimerExpired);
			_server.Events.ClientConnected += this.ClientConnected;
			_server.Events.ClientDisconnected += this.ClientDisconnected;
			_server.Events.DataReceived += this.DataReceived;
			_updateFrequency = DEFAULT_UPDATE_FREQUENCY;
			_message = message;
		}

		public string Message {
			get => _message;
			set {
				if (value == null) {
					throw new Exception("Message cannot be null");
				}
				_message = value;
			}
		}

		public int UpdateFrequency {
			get => _updateFrequency;
			set {
				if (value <= 0) {
					throw new Exception("UpdateFrequency must be a positive, non-zero integer");
				}
				_updateFrequency = value;
				SetUpdateFrequency();
			}
		}

		/// <summary>
		/// Calling this while the server is already listening restarts the listener instead of
		/// failing.
		/// </summary>
		public void Start() {
			lock (_connectionsLock) {
				if (_server.IsListening) {
					_server.Stop();
				}
				_server.Start();
				_notificationTimer.Change(_updateFrequency, _updateFrequency);
			}
		}

		public void Stop() {
			lock (_connectionsLock) {
				if (_server.IsListening) {
					_server.Stop();
				}
				// An infinite due time and period disable the timer until Start sets it again.
				_notificationTimer.Change(Timeout.Infinite, Timeout.Infinite);
			}
		}


		private void ClientConnected(object sender, ConnectionEventArgs e) {
			AddConnection(e.IpPort);
		}

		private void ClientDisconnected(object sender, ConnectionEventArgs e) {
			RemoveConnection(e.IpPort);
		}

		private void DataReceived(object sender, DataReceivedEventArgs e) {
		}

		private void OnTimerExpired(object state) {
			//lock the timer here in case the connections take a while to write to or something
			_notificationTimer.Change(Timeout.Infinite, Timeout.Infinite);
			lock (_connectionsLock) {
				foreach (var connection in _connections) {
					_server.Send(connection, Message);
				}
			}
			//start the timer after all clients have been notified
			_notificationTimer.Change(_updateFrequency, _updateFrequency);
		}


		private void SetUpdateFrequency() {
			// A due time of 0 fires the timer at once, so changing the frequency sends
			// immediately, even before Start.
			_notificationTimer.Change(0, UpdateFrequency); //fire it up as soon as the frequency is set, rather than waiting for it to expire naturally
		}

		private void RemoveConnection(string ipPort) {
			lock (_connectionsLock) {
				if (!_connections.Contains(ipPort)) {
					return;
				}
				_connections.Remove(ipPort);
			}
		}

		/// <summary>
		/// The set keeps each client endpoint only once, so a repeated connect event never sends
		/// twice to the same client.
		/// </summary>
		private void AddConnection(string ipPort) {
			lock (_connectionsLock) {
				if (_connections.Contains(ipPort)) {
					return;
				}
				_connections.Add(ipPort);
			}
		}

		public const int DEFAULT_UPDATE_FREQUENCY = 1000; //ms

		const string DefaultIpAddress = "127.0.0.1";
		const int DefaultPort = 8123;
		object _connectionsLock;
		int _updateFrequency;
		string _message;
		SimpleTcpServer _server;
		HashSet<string> _connections;
		Timer _notificationTimer;
	}
}
