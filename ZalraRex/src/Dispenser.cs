/*
 * Drives a dispenser through a dispense output, an enable output and a ready input, using three
 * timers. When online, StartDispense requires Enable and stores the shot count. Each shot
 * decrements the count, attaches a handler to the ready input's NowOn, switches the dispense
 * output on, and starts a timeout timer and a 100 ms shutoff timer. The shutoff timer ends the
 * pulse. The ready signal stops the timeout and then fires the next shot or reports completion. If
 * the timeout fires first, it switches the output off, detaches the handler and raises an error
 * event. When offline, the enable output is switched off at construction and a dispense only runs
 * a one-second timer that reports completion.
 */
using System.Diagnostics;
using System.Timers;

namespace ZalraRex
{
    public class Dispenser : IDispenser, IStatusUpdater
    {
        InputPoint _dispenserReady;
        OutputPoint _dispenseMaterial;
        OutputPoint _dispenseEnable;
        System.Timers.Timer _timeoutTmr;
        System.Timers.Timer _offlineTmr;
        /// <summary>
        /// Only one of _offlineTmr and _dispenseShutoffTmr is created, depending on Offline; the
        /// other stays null.
        /// </summary>
        System.Timers.Timer _dispenseShutoffTmr;
        string _name;
        bool _offline;
        /// <summary>
        /// The number of shots still to fire after the current one. It is decremented before each
        /// shot starts.
        /// </summary>
        int _dispenseShots;


        /// <summary>
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="DispenserReady"></param>
        /// <param name="Dispense"></param>
        /// <param name="DispenseEnable"></param>
        /// <param name="Offline"></param>
        /// <param name="TimeoutFromDispenseOffToReadyMS"></param>
        public Dispenser(string Name,
            InputPoint DispenserReady,
            OutputPoint Dispense, 
            OutputPoint DispenseEnable,
            bool Offline,
            int TimeoutFromDispenseOffToReadyMS)
        {
            _name = Name;
            _offline = Offline;
            _dispenserReady = DispenserReady;
            _dispenseMaterial = Dispense;
            _dispenseEnable = DispenseEnable;
            
            // A zero or negative interval makes the Timer constructor throw. AutoReset defaults to
            // true, which is why every handler stops its own timer.
            _timeoutTmr = new System.Timers.Timer(TimeoutFromDispenseOffToReadyMS);
            _timeoutTmr.Elapsed += new System.Timers.ElapsedEventHandler(_timeoutTmr_Elapsed);

            if (Offline)
            {
                // Offline mode forces the enable output off once. After that, the Enable setter
                // ignores writes.
                _dispenseEnable.Off = true;
                _offlineTmr = new System.Timers.Timer(1000);
                _offlineTmr.Elapsed += new System.Timers.ElapsedEventHandler(_offlineTmr_Elapsed);
            }
            else
            {
                // This interval sets the width of each dispense pulse.
                _dispenseShutoffTmr = new System.Timers.Timer(100);
                _dispenseShutoffTmr.Elapsed += new System.Timers.ElapsedEventHandler(_dispenseShutoffTmr_Elapsed);
            }
        }

        void _timeoutTmr_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            _timeoutTmr.Stop();
            _dispenseMaterial.Off = true;
            // Removing a fresh delegate instance works because delegate equality compares target
            // and method. Removing one that is not attached does nothing.
            _dispenserReady.NowOn -= new UpdateIOPointState(_dispenserReady_NowOn);
            new TraceEntry(string.Format("Dispenser Timeout Ready Not recieved within {0} MS", _timeoutTmr.Interval), TraceLevel.Info, _name);
            DispenserEvent?.Invoke(new ErrorEventArgs(_name, "Dispenser Timeout, Ready Signal Not Received"));
        }

        void _offlineTmr_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            _offlineTmr.Stop();
            DispenserEvent?.Invoke(new EventParams(_name, "Dispense Offline Complete"));
            new TraceEntry("Dispenser Offline Ready", TraceLevel.Info, _name);
        }

        void _dispenserReady_NowOn()
        {
            _timeoutTmr.Enabled = false;
            _dispenserReady.NowOn -= new UpdateIOPointState(_dispenserReady_NowOn);
            
            // For example, StartDispense(3) fires a shot and leaves 2. Each ready signal then
            // fires another shot, leaving 1 and then 0. The fourth ready signal finds 0 and
            // reports completion, so three shots are dispensed in total.
            if (_dispenseShots > 0)
            {
                new TraceEntry(string.Format("Dispense Shot: {0} complete", _dispenseShots), TraceLevel.Info, _name);
                DispenseOneShot();
            }
            else
            {
                new TraceEntry("Dispenser Ready", TraceLevel.Info, _name);
                DispenserEvent?.Invoke(new EventParams(_name, "Dispense Complete"));
                StatusIndicatorUpdateEvent?.Invoke(new StatusIndicatorUpdateArgs("Ready", _name, StatusIndicator.Colors.Green));
                
            }
        }
        /// <summary>
        /// Ends the pulse whether or not ready has arrived. The wait for ready continues under the
        /// timeout timer.
        /// </summary>
        void _dispenseShutoffTmr_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            _dispenseShutoffTmr.Stop();
            _dispenseMaterial.Off = true;
        }

        public event EnhancedEventHandler DispenserEvent;


        #region IDispenser Members

        /// <summary>
        /// When offline, both DispenseShots and Enable are ignored.
        /// </summary>
        public void StartDispense(int DispenseShots)
        {
            if (_offline)
            {
                new TraceEntry("Starting Offline Dispense", TraceLevel.Info, _name);
                _offlineTmr.Start();
            }
            else
            {
                if (!Enable)
                {
                    throw new TraceException(_name, "Dispenser Not Enabled");
                }
                new TraceEntry(string.Format("Starting Dispense for: {0} Shots", DispenseShots), TraceLevel.Info, _name);

                _dispenseShots = DispenseShots;
                DispenseOneShot();
            }
        }

        /// <summary>
        /// The ready handler is attached before the output goes on, so a ready signal raised in
        /// response already has a subscriber.
        /// </summary>
        private void DispenseOneShot()
        {
            new TraceEntry(string.Format("Dispensing Shot: {0}", _dispenseShots), TraceLevel.Info, _name);
            _dispenseShots--;
            _dispenserReady.NowOn += new UpdateIOPointState(_dispenserReady_NowOn);
            _dispenseMaterial.On = true;
            _timeoutTmr.Start();
            _dispenseShutoffTmr.Start();
            StatusIndicatorUpdateEvent?.Invoke(new StatusIndicatorUpdateArgs("Dispensing", _name, StatusIndicator.Colors.Yellow));
        }

        /// <summary>
        /// Zeroing the count makes the next ready signal report completion instead of firing
        /// another shot. Restarting the timeout means a missing ready signal still ends in the
        /// timeout error.
        /// </summary>
        public void StopDispense()
        {
            if (_offline)
            {
                new TraceEntry("Stopping Offline Dispense", TraceLevel.Info, _name);
                _offlineTmr.Stop();
            }
            else
            {
                new TraceEntry("Dispenser Stopping", TraceLevel.Info, _name);
                _dispenseShots = 0;
                _dispenseMaterial.Off = true;
                _timeoutTmr.Start();
            }
        }

        #endregion

        #region IHardware Members

        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// The getter reads the enable output even when offline; only writes are ignored.
        /// </summary>
        public bool Enable
        {
            get
            {
                return _dispenseEnable.State;
            }
            set
            {
                if(_offline == false)
                {
                    _dispenseEnable.State = value;
                    StatusIndicatorUpdateEvent?.Invoke(new StatusIndicatorUpdateArgs((value ? "Enabled" : "Not Enabled"), _name, (value ? StatusIndicator.Colors.Green : StatusIndicator.Colors.Red)));
                }
            }
        }

        #endregion

        #region IStatusUpdater Members

        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        /// <summary>
        /// Always reports red, with "Offline" or "Off", regardless of the current output state.
        /// </summary>
        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get { return new StatusIndicatorUpdateArgs((_offline ? "Offline" : "Off"), _name, StatusIndicator.Colors.Red); }
        }

        #endregion
    }
}
