/*
 * Wraps a BackgroundWorker so that only one run can be started at a time, using a busy check that
 * can be replaced. RunWorkerAsync tests IsBusy and starts the inner worker inside one lock, and
 * throws if a run is already going. IsBusy defers to an interlock function, which by default is
 * the inner worker's own busy flag; a caller may supply another. The inner worker's events are
 * relayed through this class's events, and cancellation is enabled from construction.
 */
using System;
using System.ComponentModel;


//https://stackoverflow.com/questions/44250678/preventing-multiple-backgroundworkers-from-running-an-async-method-simultaneousl
//https://stackoverflow.com/questions/30856469/should-i-always-lock-when-multithreading
namespace AlbeRia {
	public class LockedBackgroundWorker {
		public LockedBackgroundWorker(string name) : this(name, null) {
		}

		/// <summary>
		/// Initialize must run before the event wiring below, since it creates the inner worker; a
		/// null interlockFunction selects the default check.
		/// </summary>
		public LockedBackgroundWorker(string name, Func<bool> interlockFunction) {
			_name = name;
			Initialize();

			if (interlockFunction == null) {
				SetDefaultInterlockFunction();
			} else {
				_interlockFunction = interlockFunction;
			}
			_backgroundWorker.DoWork += this._backgroundWorker_DoWork;
			_backgroundWorker.ProgressChanged += this._backgroundWorker_ProgressChanged;
			_backgroundWorker.RunWorkerCompleted += this._backgroundWorker_RunWorkerCompleted;

			_backgroundWorker.WorkerSupportsCancellation = true;
		}

		private void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
			this.RunWorkerCompleted?.Invoke(sender, e);
		}

		private void _backgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e) {
			this.ProgressChanged?.Invoke(sender, e);
		}

		/// <summary>
		/// Each relay passes the inner BackgroundWorker as sender, not this wrapper, and does
		/// nothing when no handler is attached.
		/// </summary>
		private void _backgroundWorker_DoWork(object sender, DoWorkEventArgs e) {
			this.DoWork?.Invoke(sender, e);
		}

		public void CancelAsync() {
			try {
				// Exceptions from the inner CancelAsync, such as when WorkerSupportsCancellation
				// was set false, are swallowed, so the call then has no effect.
				_backgroundWorker.CancelAsync();
			} catch (Exception ex) { }
		}

		public void RunWorkerAsync(object args) {
			// Checking and starting under one lock keeps two callers from both seeing an idle
			// worker; with the default check the second one throws.
			lock (_lockObject) {
				if (IsBusy) {
					throw new Exception("Only one " + this.Name + " operation can be run at a time");
				}
				_backgroundWorker.RunWorkerAsync(args);
			}
		}

		///////////////////////////////////////////////////////////////////////
		/// Public Properties
		///////////////////////////////////////////////////////////////////////
		public bool CancellationPending => _backgroundWorker.CancellationPending;

		public bool WorkerSupportsCancellation {
			get => _backgroundWorker.WorkerSupportsCancellation;
			set => _backgroundWorker.WorkerSupportsCancellation = value;
		}

		public bool WorkerReportsProgress {
			get => _backgroundWorker.WorkerReportsProgress;
			set => _backgroundWorker.WorkerReportsProgress = value;
		}
		///////////////////////////////////////////////////////////////////////
		/// Properties
		///////////////////////////////////////////////////////////////////////
		public string Name {
			get => _name;
			set => _name = value;
		}

		public bool IsBusy {
			get {
				return _interlockFunction();
			}
		}


		/// <summary>
		/// Only used externally for informational purposes.  The busy check should be done with IsBusy
		/// </summary>
		public bool IsWorkerBusy {
			get {
				return _backgroundWorker.IsBusy;
			}
		}

		public Func<bool> InterlockFunction {
			get => _interlockFunction;
			// Null restores the default check rather than being stored, so IsBusy never calls a
			// null delegate.
			set {
				if (value == null) {
					SetDefaultInterlockFunction();
				} else {
					_interlockFunction = value;
				}

			}
		}


		////////////////////////////////////////////////////////////////////////
		/// Private Methods
		////////////////////////////////////////////////////////////////////////
		void Initialize() {
			_backgroundWorker = new BackgroundWorker();

			_lockObject = new Object();
			_internalLock = new Object();
		}

		private void SetDefaultInterlockFunction() {
			_interlockFunction = () => {
				// Reads the worker's flag under _internalLock, which is separate from the lock
				// RunWorkerAsync holds while it calls IsBusy.
				lock (_internalLock) {
					return _backgroundWorker.IsBusy;
				}
			};
		}
		////////////////////////////////////////////////////////////////////////
		/// Events
		////////////////////////////////////////////////////////////////////////
		public event RunWorkerCompletedEventHandler RunWorkerCompleted;
		public event ProgressChangedEventHandler ProgressChanged;
		public event DoWorkEventHandler DoWork;


		////////////////////////////////////////////////////////////////////////
		/// Class Members
		////////////////////////////////////////////////////////////////////////
		string _name;
		object _lockObject;
		object _internalLock;
		

		BackgroundWorker _backgroundWorker;
		Func<bool> _interlockFunction = null;
	}
}
