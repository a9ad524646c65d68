/*
 * Watches a set of guard inputs, an enable input and an optional air-pressure input, and reports
 * their combined state. Each input's NewState handler first adjusts the Cancel flag and then
 * raises events through the protected Send methods; the derived class's overrides unlock the doors
 * whenever the reported state is disabled. The Cancel setter is the one gate on that flag: it
 * accepts true at any time, but refuses false while the system is disabled, a guard is open or air
 * pressure is low. A two-second timer, started when the enable input turns on, checks the air
 * pressure once more after that delay.
 */
using System;

namespace ZalraRex
{
    /// <summary>
    /// Holds the name and the events. Derived classes raise the events only through the protected
    /// Send methods, and each invoke is null-conditional, so having no subscribers is harmless.
    /// </summary>
    public abstract class ISafetySystem
    {
        protected string _name;

        public event EnhancedEventHandler SafetyEvent;
        public event SafetySystemEventDelegate EnabledEvent;
        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;
        public event SafetySystemEventDelegate SafetySystemEvent;


        /// <summary>
        /// Raises EnabledEvent with the full state, then pushes a green or red status indicator,
        /// depending only on systemEnabled.
        /// </summary>
        protected virtual void SendEnableEvent(bool systemEnabled, bool airPressureTooLow, bool systemViolated, string violator)
        {
            //Let the results to the device
            EnabledEvent?.Invoke(new SafetySystemEventArgs(systemEnabled, airPressureTooLow, systemViolated, violator));

            //Update Status Indicators
            if (systemEnabled)
            {
                SendStatusIndicatorUpdateEvent("System Enabled", StatusIndicator.Colors.Green);
            }
            else
            {
                SendStatusIndicatorUpdateEvent("System Not Enabled", StatusIndicator.Colors.Red);
            }
        }

        /// <summary>
        /// The error args carry this system's name, and the status indicator text is the violation
        /// description itself, shown in red.
        /// </summary>
        protected virtual void SendViolationEvent(string description)
        {
            //Let the results to the device
            SafetyEvent?.Invoke(new ErrorEventArgs(_name, description));
            SendStatusIndicatorUpdateEvent(description, StatusIndicator.Colors.Red);
        }

        /// <summary>
        /// Unlike SendEnableEvent, this raises only SafetySystemEvent and leaves the status
        /// indicator unchanged.
        /// </summary>
        protected virtual void SendSafetyEvent(bool systemEnabled, bool airPressureTooLow, bool systemViolated, string violator)
        {
            //Let the results to the device
            SafetySystemEvent?.Invoke(new SafetySystemEventArgs(systemEnabled, airPressureTooLow, systemViolated, violator));
        }

        protected void SendStatusIndicatorUpdateEvent(string Description, StatusIndicator.Colors Color)
        {
            StatusIndicatorUpdateEvent?.Invoke(new StatusIndicatorUpdateArgs(Description, Color));
        }

        /// <summary>
        /// Builds a new object on every read, and it is always the red "Not Enabled" entry for this
        /// name, whatever the current input state.
        /// </summary>
        public StatusIndicatorUpdateArgs UpdateInfo => new StatusIndicatorUpdateArgs("Not Enabled", _name,
            StatusIndicator.Colors.Red);
    }

    /// <summary>
    /// Tracks guard inputs, the enable input, an optional air-pressure input and optional door-lock
    /// outputs, and keeps _cancel in step with them through the Cancel property.
    /// </summary>
    public class SafetySystem : ISafetySystem, IStatusUpdater
    {
        private InputPoint _systemEnable;
        private bool _cancel;
        /// <summary>
        /// Created only when an air-pressure input is supplied; otherwise it stays null, and the
        /// enable handler checks for that before starting it.
        /// </summary>
        private System.Timers.Timer _airCheckTimer;

        public event EnhancedEventHandler CancelEvent;

        public bool LockDoorsOnEnable { get; set; } = true;

        public SafetySystem()
        {
            _cancel = false;
        }

        /// <summary>
        /// The enable input must not be null, because its NewState is subscribed without a check. A
        /// null guard list or air input is allowed and is treated everywhere as nothing to check.
        /// </summary>
        public SafetySystem(string name, bool isSlave, ItemList<InputPoint> safetyInputs, InputPoint systemEnable, InputPoint airPressure) : this()
        {
            IsSlave = isSlave;
            _name = name;
            _systemEnable = systemEnable;
            
            SafetyInputs = safetyInputs;
            if (safetyInputs != null)
            {
                foreach (InputPoint i in SafetyInputs)
                {
                    i.NewState += SafetyInput_NewState;
                }
            }

            _systemEnable.NewState += _systemEnable_NewState;

            if (airPressure != null)
            {
                AirPressureOK = airPressure;
                AirPressureOK.NewState += _airPressure_NewState;
                // Runs for 2000 ms. The Elapsed handler stops it on its first tick, so each Start
                // gives a single delayed check, raised on a thread-pool thread.
                _airCheckTimer = new System.Timers.Timer(2000);
                _airCheckTimer.Elapsed += _airCheckTimer_Elapsed;
            }

            // Stays null for the five-argument constructor. The six-argument constructor chains
            // here and assigns the list afterwards, which a get-only property allows inside a
            // constructor.
            DoorLocks = null;
            // Cancel starts out set while the enable input is off.
            _cancel = !_systemEnable.On;

        }

        public SafetySystem(string name, bool isSlave, ItemList<InputPoint> safetyInputs,  InputPoint systemEnable, InputPoint airPressure, ItemList<OutputPoint> doorLocks) : this(name, isSlave, safetyInputs, systemEnable, airPressure)
        {
            DoorLocks = doorLocks;
        }

        /// <summary>
        /// The base events go out first, and only then are the locks released, so subscribers see
        /// the disabled state while the doors are still locked.
        /// </summary>
        protected override void SendEnableEvent(bool systemEnabled, bool airPressureTooLow, bool systemViolated, string violator)
        {
            base.SendEnableEvent(systemEnabled, airPressureTooLow, systemViolated, violator);

                if (systemEnabled == false)
                {
                    UnlockDoors();
                }
        }

        protected override void SendSafetyEvent(bool systemEnabled, bool airPressureTooLow, bool systemViolated,
            string violator)
        {
            base.SendSafetyEvent(systemEnabled, airPressureTooLow, systemViolated, violator);

                if (systemEnabled == false)
                {
                    UnlockDoors();
                }
        }

        //safety system functions
        private void _airPressure_NewState(int address, bool state)
        {
            // Cancel changes only while the system is enabled. A pressure drop sets it; a recovery
            // clears it only if it is set, and the setter can still refuse, for example while a
            // guard is open. The event below is sent in every case, with airPressureTooLow being
            // the inverse of the new state.
            if (_systemEnable.On)
            {
                if (state == false)
                {
                    //cancel the warning and send the event
                    Cancel = true;
                }
                else if (_cancel == true) //reenable
                {
                    Cancel = false;
                }
            }

            SendSafetyEvent(_systemEnable.On, !state, IsViolated(), GetViolatorName());
        }

        /// <summary>
        /// For example, if enable turns on at t=0 and the air input is still off at t=2s, Cancel
        /// becomes true and a safety event reports airPressureTooLow as true.
        /// </summary>
        private void _airCheckTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            _airCheckTimer.Stop();
            if (AirPressureOK.Off && _systemEnable.State)
            {
                Cancel = true;
                SendSafetyEvent(_systemEnable.On, AirPressureOK.Off, IsViolated(), GetViolatorName());
            }
        }

        private void _systemEnable_NewState(int address, bool state)
        {
            // Blocks the thread that raised the event for 100 ms before the branches below read
            // the enable state again.
            System.Threading.Thread.Sleep(100);
            if (state == true)
            {
                // This goes through the setter, so it is ignored while a guard is open or air is
                // low. Starting the timer gives the air input two seconds before it is checked
                // again.
                Cancel = false;
                if (_airCheckTimer != null)
                {
                    _airCheckTimer.Start();
                }
            }
            else
            {
                Cancel = true;                
            }
            // With no air input configured, airPressureTooLow is always reported as false.
            if (AirPressureOK != null)
            {
                this.SendEnableEvent(_systemEnable.On, AirPressureOK.Off, IsViolated(), GetViolatorName());
            }
            else
            {
                this.SendEnableEvent(_systemEnable.On, false, IsViolated(), GetViolatorName());
            }
        }

        private void SafetyInput_NewState(int address, bool state)
        {
            // An input turning off cancels only when every guard input is off and the system is
            // disabled. The safety event below is raised in every case, so one opened guard is
            // still reported as a violation.
            if (state == false)
            {
                //check if all inputs are false
                bool allOff = true;
                if (SafetyInputs != null)
                {
                    foreach (InputPoint ip in SafetyInputs)
                    {
                        if (ip.State == true)
                        {
                            allOff = false; //one is not in error, no cancel
                        }
                    }
                }

                if (allOff && _systemEnable.State == false)
                {
                    //cancel the warning and send the event
                    Cancel = true;
                }
            }
            else //the input is on
            {
                // While the system is disabled, a guard turning on sets Cancel, provided its
                // address matches one in the list.
                if (_systemEnable.Off)
                {
                    if (SafetyInputs != null)
                    {
                        foreach (InputPoint ip in SafetyInputs)
                        {
                            if (ip.Address == address)
                            {
                                Cancel = true;
                            }
                        }
                    }
                }
            }
            if (AirPressureOK != null)
            {
                SendSafetyEvent(_systemEnable.On, AirPressureOK.Off, IsViolated(), GetViolatorName());
            }
            else
            {
                SendSafetyEvent(_systemEnable.On, false, IsViolated(), GetViolatorName());
            }
        }

        public bool IsEnabled()
        {
            return _systemEnable.State;
        }

        public bool IsAirPressureOK()
        {
            if (AirPressureOK == null)
            {
                return true;
            }
            else
            {
                return AirPressureOK.On;
            }
        }

        /// <summary>
        /// Any guard in the off state counts as a violation. With no guard list, this returns false
        /// at once, before the air input is examined.
        /// </summary>
        public bool IsViolated()
        {

            if (SafetyInputs == null)
            {
                return false;
            }
            if (SafetyInputs != null)
            {
                foreach (InputPoint ip in SafetyInputs)
                {
                    if (ip.State == false)
                    {
                        return true;
                    }
                }
            }

            if (AirPressureOK != null)
            {
                if (AirPressureOK.Off)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Checks in order: the first off guard in list order, then the air input's name, then
        /// "ESTOP" if enable is off. For example, with guard A on, guard B off and enable off, the
        /// result is "B". A null guard list returns "" straight away.
        /// </summary>
        public string GetViolatorName()
        {
            if (SafetyInputs == null)
            {
                return "";
            }
            if (SafetyInputs != null)
            {
                //return the name of the first violator.
                foreach (InputPoint ip in SafetyInputs)
                {
                    if (ip.State == false)
                    {
                        return ip.Name;
                    }
                }
            }

            if (AirPressureOK != null)
            {
                if (AirPressureOK.Off)
                {
                    return AirPressureOK.Name;
                }
            }

            if (_systemEnable.Off)
            {
                return "ESTOP";
            }

            return "";
        }

        /// <summary>
        /// Returns true only when the system is enabled and a lock list exists; in that case every
        /// lock output is switched on.
        /// </summary>
        public bool LockDoors()
        {
            if (IsEnabled() == true)
            {
                if (DoorLocks != null)
                {
                    foreach (OutputPoint op in DoorLocks)
                    {
                        op.On = true;
                    }

                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Unlike LockDoors, this does not look at the enable state.
        /// </summary>
        public void UnlockDoors()
        {
                if (DoorLocks != null)
                {
                    foreach (OutputPoint op in DoorLocks)
                    {
                        op.On = false;
                    }
                }
        }

        public ItemList<InputPoint> SafetyInputs { get; }
        public string Name => _name;
        public bool IsSlave { get; }
        public ItemList<OutputPoint> DoorLocks { get; }
        public InputPoint AirPressureOK { get; }

        /// <summary>
        /// Setting true is always stored. Setting false is silently dropped when enable is off, a
        /// guard is violated or air is low; in that case neither _cancel nor CancelEvent changes.
        /// When the value is accepted, the event fires even if the value is the same as before.
        /// </summary>
        public bool Cancel
        {
            get => _cancel;
            set
                {
                    if (_systemEnable.Off && value == false)
                    {
                        return;
                    }

                    if (IsViolated() && value == false)
                    {
                        //not allowed to cancel warning
                        return;
                    }

                    if (IsAirPressureOK() == false && value == false)
                    {
                        return;
                    }

                    _cancel = value;
                    if (CancelEvent != null)
                    {
                        if (value)
                        {
                            CancelEvent(new ErrorEventArgs(_name, "Cancel Pressed"));
                        }
                        else
                        {
                            CancelEvent(new EventParams(_name, "Enabled"));
                        }
                    }
                }
        }

    }


    /// <summary>
    /// Immutable. The two-argument constructor reports no violation and an empty violator name.
    /// </summary>
    public class SafetySystemEventArgs
    {
        public SafetySystemEventArgs(bool systemEnabled, bool airPressureTooLow)
        {
            SystemEnabled = systemEnabled;
            AirPressureTooLow = airPressureTooLow;
            SystemViolated = false;
            Violator = String.Empty;
        }

        public SafetySystemEventArgs(bool systemEnabled, bool airPressureTooLow, bool systemViolated, string violator)
        {
            SystemEnabled = systemEnabled;
            AirPressureTooLow = airPressureTooLow;
            SystemViolated = systemViolated;
            Violator = violator;
        }

        public bool AirPressureTooLow { get; }

        public bool SystemEnabled { get; }

        public bool SystemViolated { get; }

        public string Violator { get; }
    }
}
