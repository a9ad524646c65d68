/*
 * Connects and disconnects a list of IConnectable items on thread-pool threads and reports
 * progress through two events. The public entry points reset the cancel flag and queue a worker
 * overload that takes an object argument. Each worker ends up in the two-argument ConnectOne or
 * DisconnectOne, which sleeps the pre-delay, calls Connect or Disconnect, sleeps the post-delay
 * and raises status events. The whole-list workers collect every failure into one message and
 * raise a single completion event: EventParams when there were no failures, ErrorEventArgs
 * otherwise. They also set the flag that AllConnected reads. _cancel and _allConnected are written
 * both by the calling thread and by the workers.
 */
using System;

using System.Diagnostics;

namespace ZalraRex
{
	/// <summary>
	/// Summary description for Connections.
	/// </summary>
	public class Connections
	{
		/// <summary>
		/// Used as the sender of every trace entry and event this class raises.
		/// </summary>
		private string _name = "ConnectionList";

		/// <summary>
		/// ConnectionCompleteEvent fires once per object-taking single operation or per whole-list
		/// pass. ConnectionStatusEvent fires for each step within them.
		/// </summary>
		public event EnhancedEventHandler ConnectionCompleteEvent;
		public event EnhancedEventHandler ConnectionStatusEvent;

		/// <summary>
		/// Items stay in the order they were added, and whole-list passes visit them in that order.
		/// </summary>
		private ItemList<IConnectable> _connectionList;
		private bool _cancel;
		private bool _allConnected;
		/// <summary>
		/// The pre and post delays surround both Connect and Disconnect calls. The loop delay
		/// follows each item in a whole-list pass, whether the item succeeded or failed.
		/// </summary>
		private int _PreConnectDelayMS;
		private int _PostConnectDelayMS;
		private int _ConnectLoopDelayMS;

		/// <summary>
		/// These values are passed straight to Thread.Sleep, so they are milliseconds. -1 sleeps
		/// forever, and any other negative value throws when the sleep runs.
		/// </summary>
		public Connections(int PreConnectDelayMS, int PostConnectDelayMS, int ConnectLoopDelayMS)
		{
			_connectionList = new ItemList<IConnectable>();
			_PreConnectDelayMS = PreConnectDelayMS;
			_PostConnectDelayMS = PostConnectDelayMS;
			_ConnectLoopDelayMS = ConnectLoopDelayMS;
		}

		public void AddConnection(IConnectable Connection)
		{
			// Name is read first, so a null Connection throws here and is never added. Duplicates
			// are not checked, so an item added twice is handled twice per pass.
			new TraceEntry(TraceLevel.Verbose, _name, "Adding Connection: {0}", Connection.Name);
			_connectionList.Add(Connection);
		}

		/// <summary>
		/// Connect a single IConnectable Items
		/// NOTE: Generates Only Connection Status Events, Not a Connection Complete Event
		/// </summary>
		/// <param name="connection"></param>
		public void ConnectOne(IConnectable connection, bool TestIfAlreadyConnected)
		{
			// When the test is requested and the item is already connected, only a trace is
			// written: there are no status events and no delays. If Connect throws, the exception
			// reaches the caller after the "Attempting" event but without the "Succeeded" event.
			if (TestIfAlreadyConnected && connection.IsConnected)
				new TraceEntry(TraceLevel.Verbose, _name, "Already Connected To: {0}", connection.Name);
			else
			{
				new TraceEntry(TraceLevel.Verbose, _name, "Attempting Connection To: {0}", connection.Name);
				ConnectionStatusEvent?.Invoke(new EventParams(_name, "Attempting Connection To: {0}", connection.Name));

				// These sleeps block the current thread. Through the public entry points, that
				// thread is a pool worker.
				System.Threading.Thread.Sleep(_PreConnectDelayMS);

				connection.Connect();

				System.Threading.Thread.Sleep(_PostConnectDelayMS);

				new TraceEntry(TraceLevel.Verbose, _name, "Connection To {0} Succeeded", connection.Name);
				ConnectionStatusEvent?.Invoke(new EventParams(_name, "Connection To {0} Succeeded", connection.Name));
			}
		}

		/// <summary>
		/// Connect a single IConnectable Item
		/// NOTE: Generates a Connection Complete Event, Not Status Events
		/// </summary>
		/// <param name="data"></param>
		public void ConnectOne(object data)
		{
			try
			{
				// Data that is not an IConnectable throws InvalidCastException, which the catch
				// below reports as a completion error. Passing false connects even an item that is
				// already connected.
				IConnectable connection = (IConnectable)data;

				ConnectOne(connection, false);

				ConnectionCompleteEvent?.Invoke(new EventParams(_name, "Connection Successful"));
			}
			catch (Exception e)
			{
				// Only the exception message is reported here. ConnectAll also appends the item's
				// name and connection info.
				string errorString = e.Message;
				new TraceEntry(TraceLevel.Verbose, _name, "Error Connecting: {0}", errorString);
				ConnectionCompleteEvent?.Invoke(new ErrorEventArgs(_name, "Connection Error: " + errorString));
			}
		}

		private void ConnectAll(object data)
		{
			// data arrives as a boxed bool: false from ConnectAll() and true from ReconnectAll().
			bool testIfAlreadyConnected = (bool)data;

			string concatenatedConnectionErrorMessages = String.Empty;
			foreach (IConnectable connection in _connectionList)
			{
				// Cancel is checked only between items, so a connect in progress finishes. The
				// completion event still follows and reports the cancel as a failure.
				if (_cancel)
				{
					concatenatedConnectionErrorMessages += "Connect Cancelled" + Environment.NewLine;
					break;
				}
				try
				{
					ConnectOne(connection, testIfAlreadyConnected);
				}
				catch (Exception e)
				{
					// For example, message "Timeout", Name "A" and ConnectionInfo "B" give
					// "Timeout A B".
					string errorString = String.Format("{0} {1} {2}", e.Message, connection.Name, connection.ConnectionInfo);
					new TraceEntry(TraceLevel.Verbose, _name, "Error Connecting: {0}", errorString);
					ConnectionStatusEvent?.Invoke(new EventParams(_name, "Error Connecting: {0}", errorString));

					// One line per failed item or a cancel; an empty string afterwards means every
					// item was attempted and none threw.
					concatenatedConnectionErrorMessages += errorString + Environment.NewLine;
				}
				System.Threading.Thread.Sleep(_ConnectLoopDelayMS);
			}
			// With an empty list no item is visited, so the string stays empty, the pass reports
			// success and _allConnected becomes true.
			if (concatenatedConnectionErrorMessages == String.Empty)
			{
				new TraceEntry(TraceLevel.Verbose, _name, "All Connections Successful");
				ConnectionCompleteEvent?.Invoke(new EventParams(_name, "All Connections Successful"));
				_allConnected = true;
			}
			else
			{
				new TraceEntry(TraceLevel.Verbose, _name, "Some Connections Failed");
				ConnectionCompleteEvent?.Invoke(new ErrorEventArgs(_name, concatenatedConnectionErrorMessages));
				_allConnected = false;
			}
		}

		/// <summary>
		/// Disconnect a single connectable
		/// NOTE: Generates Only Connection Status Events, Not Complete Events
		/// </summary>
		/// <param name="connection"></param>
		public void DisconnectOne(IConnectable connection, bool TestIfAlreadyDisonnected)
		{
			// This mirrors ConnectOne: when the test is requested and the item is already
			// disconnected, only a trace is written.
			if (TestIfAlreadyDisonnected && !connection.IsConnected)
				new TraceEntry(TraceLevel.Verbose, _name, "Already Disconnected From: {0}", connection.Name);
			else
			{
				new TraceEntry(TraceLevel.Verbose, _name, "Attempting Disconnection From: {0}", connection.Name);
				ConnectionStatusEvent?.Invoke(new EventParams(_name,"Attempting Disconnection From: {0}", connection.Name));

				System.Threading.Thread.Sleep(_PreConnectDelayMS);

				connection.Disconnect();

				System.Threading.Thread.Sleep(_PostConnectDelayMS);

				new TraceEntry(TraceLevel.Verbose, _name, "Disconnection From {0} Succeeded", connection.Name);
				ConnectionStatusEvent?.Invoke(new EventParams(_name,"Disconnection From {0} Succeeded", connection.Name));
			}
		}

		/// <summary>
		/// Disconnect a single IConnectable Item
		/// NOTE: Generates a Connection Complete Event, Not Status Events
		/// </summary>
		/// <param name="data"></param>
		public void DisconnectOne(object data)
		{
			try
			{
				IConnectable connection = (IConnectable)data;

				DisconnectOne(connection, false);

				ConnectionCompleteEvent?.Invoke(new EventParams(_name, "Disconnection Successful"));
			}
			catch (Exception e)
			{
				string errorString = e.Message;
				new TraceEntry(TraceLevel.Verbose, _name, "Error Disconnecting: {0}", errorString);
				ConnectionCompleteEvent?.Invoke(new ErrorEventArgs(_name,  "Disconnection Error: "  + errorString));
			}
		}

		private void DisconnectAll(object data)
		{
			// DisconnectAll() always passes true, so items that are already disconnected are
			// skipped.
			bool testIfAlreadyDisconnected = (bool)data;

			string concatenatedConnectionErrorMessages = String.Empty;
			foreach (IConnectable connection in _connectionList)
			{
				if (_cancel)
				{
					concatenatedConnectionErrorMessages += "Disconnect Cancelled" + Environment.NewLine;
					break;
				}
				try
				{
					DisconnectOne(connection, testIfAlreadyDisconnected);
				}
				catch (Exception e)
				{
					string errorString = String.Format("{0} {1} {2}", e.Message, connection.Name, connection.ConnectionInfo);
					new TraceEntry(TraceLevel.Verbose, _name, "Error Disconnecting: {0}", errorString);
					ConnectionStatusEvent?.Invoke(new EventParams(_name,"Error Disconnecting: {0}", errorString));

					concatenatedConnectionErrorMessages += errorString + Environment.NewLine;
				}
				System.Threading.Thread.Sleep(_ConnectLoopDelayMS);
			}
			// Both branches clear _allConnected, so after any disconnect pass it is false whether
			// or not failures occurred.
			if (concatenatedConnectionErrorMessages == String.Empty)
			{
				new TraceEntry(TraceLevel.Verbose, _name, "All Disconnections Successful");
				ConnectionCompleteEvent?.Invoke(new EventParams(_name, "All Disconnections Successful"));
				_allConnected = false;
			}
			else
			{
				new TraceEntry(TraceLevel.Verbose, _name, "Some Disconnections Failed");
				ConnectionCompleteEvent?.Invoke(new ErrorEventArgs(_name, concatenatedConnectionErrorMessages));
				_allConnected = false;
			}
		}

		/// <summary>
		/// Returns at once; the result arrives only through ConnectionCompleteEvent. Because
		/// _cancel is reset here, a Cancel set before this call has no effect on the new pass.
		/// </summary>
		public void ConnectAll()
		{
			_cancel = false;
			System.Threading.ThreadPool.QueueUserWorkItem(ConnectAll, false);
		}

		/// <summary>
		/// The method group ConnectOne becomes a WaitCallback, which selects the ConnectOne(object)
		/// overload, so this path raises a completion event.
		/// </summary>
		public void ConnectOne(IConnectable Connection)
		{
			_cancel = false;
			System.Threading.ThreadPool.QueueUserWorkItem(ConnectOne, Connection);
		}

		/// <summary>
		/// Passing true skips items whose IsConnected is already true.
		/// </summary>
		public void ReconnectAll()
		{
			_cancel = false;
			System.Threading.ThreadPool.QueueUserWorkItem(ConnectAll, true);
		}

		public void DisconnectAll()
		{
			_cancel = false;
			System.Threading.ThreadPool.QueueUserWorkItem(DisconnectAll, true);
			// The flag is cleared immediately, before the queued worker has run.
			_allConnected = false;
		}

		public void DisconnectOne(IConnectable Connection)
		{
			_cancel = false;
			System.Threading.ThreadPool.QueueUserWorkItem(DisconnectOne, Connection);
		}

		/// <summary>
		/// Reflects only the last completed whole-list pass. Single-item operations never change
		/// it.
		/// </summary>
		public bool AllConnected
		{
			get
			{
				return _allConnected;
			}
		}

		/// <summary>
		/// Only the whole-list loops read this flag, and only between items. Single-item operations
		/// ignore it.
		/// </summary>
		public bool Cancel
		{
			set
			{
				_cancel = value;
			}
			get
			{
				return _cancel;
			}
		}
	}
}
