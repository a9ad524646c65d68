namespace ZalraRex
{
    public delegate void ReadInputBack(int Address, bool State, string Name);
    public delegate void WriteAnalogBack(int Address, double Voltage, string Name);
    public delegate void WriteOutputBack(int Address, bool State, string Name);
    public delegate void ReadAnalogBack(int address, double CurrentVoltage, string name);
    public delegate void UpdateIOPoint(int Address, bool State);
    public delegate void UpdateIOPointState();

    /// <summary>
    /// Base class for hardware logic-based input/output point.
    /// </summary>
    public abstract class IOPoint
    {
        protected int _address;
        protected string _name;
        protected string _label;
        protected bool _state;
        protected bool _newstate;
        protected bool _saveState;
        protected bool _invert = false;

        public event UpdateIOPoint NewState;
        public event UpdateIOPointState NowOn;
        public event UpdateIOPointState NowOff;
        public string Name { get { return this._name; } set { this._name = value; } }
        public string Label { get { return this._label; } set { this._label = value; } }
        public int Address { get { return this._address; } set { this._address = value; } }
        /// <summary>
        /// Indicates whether the point is forced in software through ForceState, ForceOn or ForceOff; CancelForce clears it.
        /// </summary>
        public bool IsForced { get; set; } = false;
        /// <summary>
        /// Used to indicate the state of the point as read from the controller. The actual state of the point may be something different due to a force. 
        /// Call UpdateStateFromController to initially set the state of the variable from the controller and to write it back to the controller. If the variable is forced, 
        /// the called UpdateStateFromController will update the non-forced state of the point while preserving the forced state of the point.
        /// </summary>
        /// <param name="state"></param>
        public void UpdateStateFromController(bool state)
        {
            // While forced, an input's value read from the controller is only kept in _saveState, to
            // be applied when the force is cancelled, and no update event is raised (an output's
            // read-back is its forced value: _saveState keeps what the program asked). When not
            // forced, the invert flag is applied and listeners are notified on the thread pool even
            // if the state did not change.
            if (this.IsForced)
            {
                if (this is InputPoint)
                    _saveState = state;
            }
            else
            {
                // Invert states of points for proper presentation of indicators and functionality.
                if (this._invert)
                {
                    state = !state;
                }

                if (this._state != state)
                {
                    this._state = state;
                }
                System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(Update));
            }
        }
        /// <summary>
        /// Forces the IOPoint to the desired state. UpdateStateFromController() will forward the value of state back to point.
        /// </summary>
        /// <param name="state"></param>
        public virtual void ForceState(bool state)
        {
            // The invert turns the shown state into the controller's, which UpdateStateFromController
            // below inverts back while IsForced is false. _saveState keeps the controller's
            // state from before the first force, as CancelForce hands it to UpdateStateFromController.
            if (this._invert)
            {
                state = !state;
            }

            if (!this.IsForced)
                _saveState = this._invert ? !_state : _state;
            this.IsForced = false;
            if (this._state != state)
            {
                this._state = state;
            }
            this.UpdateStateFromController(state);
            // IsForced is set only after the controller update call, so that call takes the
            // unforced path and writes the state.
            this.IsForced = true;
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(Update));
        }
        /// <summary>
        /// Forces the IOPoint On. UpdateStateFromController() will forward the value of state back to point.
        /// </summary>
        public void ForceOn()
        {
            ForceState(true);
        }
        /// <summary>
        /// Forces the IOPoint Off. UpdateStateFromController() will forward the value of state back to point.
        /// </summary>
        public void ForceOff()
        {
            ForceState(false);
        }
        /// <summary>
        /// Cancels the force of the IOPoint.
        /// </summary>
        public virtual void CancelForce()
        {
            // Calling this on a point that is not forced does nothing.
            if (!this.IsForced)
                return;

            this.IsForced = false;
            this.UpdateStateFromController(_saveState);
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(Update));
        }


        /// <summary>
        /// Runs on a thread-pool thread, so subscribers must marshal to the UI thread themselves.
        /// It reads _state when it runs, not when it was queued.
        /// </summary>
        private void Update(object state)
        {
            if (this.NewState != null)
                this.NewState(this._address, this._state);

            if (this._state == true && this.NowOn != null)
                this.NowOn();

            if (this._state == false && this.NowOff != null)
                this.NowOff();
        }


        public override string ToString()
        {
            return string.Format("{0} state: {1} label: {2}", this._name, this._state ? "ON" : "OFF", this._label);
        }

        /// <summary>
        /// Get formatted enum Input name
        /// </summary>
        /// <param name="Name">Enum of type Input</param>
        /// <returns></returns>
        public static string GetInputName(System.Enum Name)
        {
            // Every occurrence of "Input" is removed, not just a prefix. For example, "InputEStop"
            // becomes "EStop" and then "E Stop". A name that consists only of "Input" leaves an
            // empty string, which throws in GetName.
            return GetName(Name.ToString().Replace("Input", ""));
        }

        /// <summary>
        /// Get formatted enum Output name
        /// </summary>
        /// <param name="Name">Enum of type Output</param>
        /// <returns></returns>
        public static string GetOutputName(System.Enum Name)
        {
            return GetName(Name.ToString().Replace("Output", ""));
        }

        // This code splits off the Caps and starts a new word whenever a Cap is found 
        // for multi capital words.
        // so for EStop1 it will result in "E Stop1" so that it can be read by the labels of input/output.
        public static string GetEnumName(System.Enum Name)
        {
            string str = Name.ToString();

            string Result = str[0].ToString();

            for (int i = 1; i <= str.Length - 1; i++)
            {
                if (str[i] > 64 && str[i] < 91)
                    Result += " " + str[i];
                else
                    Result += str[i];
            }

            return Result;
        }

        /// <summary>
        /// Calls GetEnumName and then converts the result to uppercase
        /// </summary>
        /// <param name="Name">Enum Name</param>
        /// <returns>The name in all caps</returns>
        public static string GetEnumNameUpper(System.Enum Name)
        {
            // then convert the string to all upper case to convert to Tag Name.
            // return the result.
            return GetEnumName(Name).ToUpper();
        }

        private static string GetName(string name)
        {
            string Result = name[0].ToString();

            for (int i = 1; i <= name.Length - 1; i++)
            {
                if (name[i] > 64 && name[i] < 91)  // is the Character a Capitol Letter.
                    Result += " " + name[i];
                else
                    Result += name[i];  // add the Character to end of Result.
            }
            return Result;
        }

        /// <summary>
        /// Creates a label using "I:" + Address
        /// </summary>
        /// <param name="Address"></param>
        /// <returns></returns>
        public static string GetInputLabel(int Address)
        {
            return string.Format("I:{0}", Address);
        }

        /// <summary>
        /// Creates a label using "O:" + Address
        /// </summary>
        /// <param name="Address"></param>
        /// <returns></returns>
        public static string GetOutputLabel(int Address)
        {
            return string.Format("O:{0}", Address);
        }
    }

    public class InputPoint : IOPoint
    {
        private int _handle;

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="Address">Address of input</param>
        /// <param name="Name">Name of input point</param>
        /// <param name="Label">Label for input to display in IOPanel</param>
        /// <param name="invert">Boolean that inverts the state of input for display purposes, but does not affect the actual behavior of an input.</param>
        public InputPoint(int address, string name, string label, bool invert)
            : this(address, name, label, 0)
        {
            this._invert = invert;
        }

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="Address">Address of input</param>
        /// <param name="Name">Name of input point</param>
        /// <param name="Label">Label for input to display in IOPanel</param>
        /// <param name="invert">Boolean that inverts the state of input for display purposes, but does not affect the actual behavior of an input.</param>
        /// <param name="handle">Stores handle for Logix tag</param>
        public InputPoint(int address, string name, string label, bool invert, int handle)
            : this(address, name, label, handle)
        {
            this._invert = invert;
        }

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="Address">Address of input</param>
        /// <param name="Name">Name of input point</param>
        /// <param name="Label">Label for input to display in IOPanel</param>
        /// <param name="handle">Stores handle for Logix tag</param>
        public InputPoint(int address, string name, string label, int handle)
        {
            this._address = address;
            this._name = name;
            this._label = label;
            this._handle = handle;
        }

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="Address">Address of input</param>
        /// <param name="Name">Name of input point</param>
        /// <param name="Label">Label for input to display in IOPanel</param>
        public InputPoint(int address, string name, string label)
        {
            this._address = address;
            this._name = name;
            this._label = label;
        }

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="initialState">Initial state of input</param>
        /// <param name="Address">Address of input</param>
        /// <param name="Name">Name of input point</param>
        /// <param name="Label">Label for input to display in IOPanel</param>
        /// <param name="handle">Stores handle for Logix tag</param>
        public InputPoint(bool initialState, int address, string name, string label, int handle)
            : this(address, name, label, handle)
        {
            this._state = initialState;
        }

        /// <summary>
        /// Inputs on a PLC
        /// </summary>
        /// <param name="initialState">Initial state of input</param>
        /// <param name="address">Address of input</param>
        /// <param name="name">Name of input point</param>
        /// <param name="label">Label for input to display in IOPanel</param>
        /// <param name="invert">Boolean that inverts the state of input for display purposes, but does not affect the actual behavior of an input.</param>
        /// <param name="handle">Stores handle for Logix tag</param>
        public InputPoint(bool initialState, int address, string name, string label, bool invert, int handle)
            : this(address, name, label, invert, handle)
        {
            this._state = initialState;
        }

        public event ReadInputBack ReadBack;

        public bool State
        {
            get
            {
                return this._state;
            }
        }

        public bool On
        {
            get
            {
                return this._state;
            }
        }

        public bool Off
        {
            get
            {
                return !this._state;
            }
        }

        /// <summary>
        /// Provides an easy way to invert the state of an input point.
        /// </summary>
        public bool IsInverted
        {
            get
            {
                return this._invert;
            }
            set
            {
                this._invert = value;
            }
        }

        /// <summary>
        /// Provides the state of a point that is adjusted for being inverted. i.e. If invert is set and input is on, state will show on, but this property will return false to indicate the "non-inverted state of the point". IOPoint.State will show as on.
        /// </summary>
        public bool NonInvertedState
        {
            get
            {
                if (this._invert)
                {
                    return !this._state;
                }
                else
                {
                    return this._state;
                }
            }
        }

        public void Read()
        {
            if (this.ReadBack != null)
            {
                // ReadBack reports the un-inverted state, the same value as NonInvertedState.
                this.ReadBack(this._address, this._invert ? !this._state : this._state, this._name);
            }
        }

        public int Handle
        {
            get { return _handle; }
            set { _handle = value; }
        }
    }

    public class OutputPoint : IOPoint
    {
        private int _handle;

        public event WriteOutputBack WriteBack;

        /// <summary> empty constructor</summary>
        public OutputPoint() { }

        /// <summary>
        /// Outputs on a PLC
        /// </summary>
        /// <param name="Address">Address of output</param>
        /// <param name="Name">Name of output point</param>
        /// <param name="Label">Label for output to display in IOPanel</param>
        /// <param name="InitialState">Initial state of output</param>
        public OutputPoint(int address, string name, string label, bool InitialState)
            : this()
        {
            // The constructor queues a write of its initial state, but WriteBack has no
            // subscribers yet at that point, so the queued write normally does nothing.
            this._address = address;
            this._name = name;
            this._label = label;
            this._state = InitialState;
            this.WriteState(InitialState);
        }

        /// <summary>
        /// Outputs on a PLC
        /// </summary>
        /// <param name="Address">Address of output</param>
        /// <param name="Name">Name of output point</param>
        /// <param name="Label">Label for output to display in IOPanel</param>
        /// <param name="InitialState">Initial state of output</param>
        /// <param name="handle">Stores handle for Logix tag</param>
        public OutputPoint(int address, string name, string label, bool InitialState, int handle)
            : this(address, name, label, InitialState)
        {
            this._handle = handle;
        }

        /// <summary>
        /// Outputs on a PLC
        /// </summary>
        /// <param name="Address">Address of output</param>
        /// <param name="Name">Name of output point</param>
        /// <param name="InitialState">Initial state of output</param>
        public OutputPoint(int address, string name, bool InitialState)
            : this(address, name, name, InitialState)
        {
        }

        /// <summary>
        /// Outputs on a PLC
        /// </summary>
        /// <param name="Address">Address of output</param>
        /// <param name="Name">Name of output.</param>
        public OutputPoint(int address, string name)
            : this(address, name, name, false)
        {
        }

        /// <summary>
        /// Operations that cause a functional change to the PLC program state should attempt to use this property to set the output. Use of it will call the event for WriteOutput allowing writing back to the controller.
        /// </summary>
        public bool State
        {
            get
            {
                return this._state;
            }
            set
            {
                // While forced, a new value is only stored for when the force is released. When
                // not forced, a write is queued only when the value differs, and _state is not
                // changed here; it follows later through UpdateStateFromController.
                if (this.IsForced)
                    _saveState = value;
                else
                    if (value != this._state) { this.WriteState(value); }
            }
        }

        public bool On
        {
            get
            {
                return this._state;
            }
            set
            {
                this.State = value;
            }
        }

        public bool Off
        {
            get
            {
                return !this._state;
            }
            set
            {
                this.State = !value;
            }
        }

        public int Handle
        {
            get { return _handle; }
            set { _handle = value; }
        }

        /// <summary>
        /// Forces the IOPoint to the desired state. UpdateStateFromController() will forward the value of state back to point.
        /// </summary>
        /// <param name="state"></param>
        public override void ForceState(bool state)
        {
            // Written as the State setter would (only on a change), but after the base call has
            // kept the program's value in _saveState and set IsForced, so the read-back can't reach it.
            bool write = state != this._state;
            base.ForceState(state);
            if (write) { this.WriteState(state); }
        }

        /// <summary>
        /// Cancels the force of the IOPoint.
        /// </summary>
        public override void CancelForce()
        {
            // Writes _saveState, the value the program last asked for, after the base call has
            // cleared IsForced and shown it.
            base.CancelForce();
            this.WriteState(_saveState);
        }

        /// <summary>
        /// Turns on the Output
        /// </summary>
        public void TurnOn()
        {
            this.State = true;
        }

        /// <summary>
        /// Turns off the Output
        /// </summary>
        public void TurnOff()
        {
            this.State = false;
        }

        private void WriteState(bool state)
        {
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(this.WorkerWriteState), state);
        }

        private void WorkerWriteState(object data)
        {
            if (this.WriteBack != null)
            {
                this.WriteBack(this._address, (bool)data, this._name);
            }
        }
    }

    /// <summary>
    /// Base class for hardware analog input/output point.
    /// </summary>
    public abstract class AnalogPoint : IAnalog
    {
        protected int _address;
        protected string _name;
        protected double _currentVoltage;

        public event WriteAnalogBack WriteAnalogState;
        public event UpdateAnalogVoltage UpdateAnalogValue;

        public int Address { get { return this._address; } }
        public string Name { get { return this._name; } }
        public double CurrentVoltage
        {
            get { return this._currentVoltage; }
            set
            {
                // WriteAnalogState is raised synchronously, and only when the value actually
                // changes. Comparing doubles exactly means any tiny difference counts as a change.
                if (this._currentVoltage != value)
                {
                    this._currentVoltage = value;
                    if (this.WriteAnalogState != null) { this.WriteAnalogState(this._address, this._currentVoltage, this._name); };
                }
            }
        }

        /// <summary>
        /// Updates the voltage without raising WriteAnalogState, so a value read from the
        /// controller is not written back. Listeners are notified on the thread pool even when
        /// nothing changed.
        /// </summary>
        public void UpdateStateFromController(double Value)
        {
            if (this._currentVoltage != Value) { this._currentVoltage = Value; }
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(Update));
        }
        private void Update(object state)
        {
            if (this.UpdateAnalogValue != null) { this.UpdateAnalogValue.Invoke(this); }
        }

        // Does not make sense to have direct instantiation of base class.
        protected AnalogPoint() { }

    }

    public class AnalogOutput : AnalogPoint, IAnalogOutput
    {
        private double _minVoltage;
        private double _maxVoltage;
        private double _offVoltage;

        public AnalogOutput(string Name, int Address, double InitialVoltage, double MinVoltage, double MaxVoltage)
        {
            this._name = Name;
            this._address = Address;
            this._currentVoltage = InitialVoltage;
            // The off voltage defaults to 0 unless the six-argument overload is used.
            this._offVoltage = 0;
            this._minVoltage = MinVoltage;
            this._maxVoltage = MaxVoltage;
        }
        public AnalogOutput(string Name, int Address, double InitialVoltage, double OffVoltage, double MinVoltage, double MaxVoltage)
            : this(Name, Address, InitialVoltage, MinVoltage, MaxVoltage)
        {
            this._offVoltage = OffVoltage;
        }

        public double MinVoltage { get { return this._minVoltage; } }
        public double MaxVoltage { get { return this._maxVoltage; } }
        public double OffVoltage { get { return this._offVoltage; } }
    }

    public class AnalogInput : AnalogPoint, IAnalogInput
    {
        public AnalogInput(string Name, int Address)
        {
            this._name = Name;
            this._address = Address;
        }
    }

    public class IOPoints
    {
        private ItemList<OutputPoint> _OutputPoints;
        private ItemList<InputPoint> _InputPoints;
        private ItemList<AnalogOutput> _AnalogOutputs;
        private ItemList<AnalogInput> _AnalogInputs;
        public event EnhancedEventHandler IOError;

        public IOPoints()
        {
            this._OutputPoints = new ItemList<OutputPoint>();
            this._InputPoints = new ItemList<InputPoint>();
            this._AnalogOutputs = new ItemList<AnalogOutput>();
            this._AnalogInputs = new ItemList<AnalogInput>();
        }

        public ItemList<OutputPoint> OutputPoints
        {
            get
            {
                return this._OutputPoints;
            }
        }
        public ItemList<InputPoint> InputPoints
        {
            get
            {
                return this._InputPoints;
            }
        }
        public ItemList<AnalogOutput> AnalogOutputs
        {
            get
            {
                return this._AnalogOutputs;
            }
        }
        public ItemList<AnalogInput> AnalogInputs
        {
            get
            {
                return this._AnalogInputs;
            }
        }

        /// <summary>
        /// Matches on either Name or Label and returns the first match. On a miss it raises
        /// IOError, if anyone is subscribed, and returns null.
        /// </summary>
        public InputPoint GetInput(string name)
        {
            foreach (InputPoint p in this._InputPoints)
            {
                if (p.Name == name || p.Label == name)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Input point: " + name + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public InputPoint GetInput(int address)
        {
            foreach (InputPoint p in this._InputPoints)
            {
                if (p.Address == address)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Input point at address: " + address.ToString() + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public OutputPoint GetOutput(string name)
        {
            foreach (OutputPoint p in this._OutputPoints)
            {
                if (p.Name == name || p.Label == name)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Output point: " + name + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public OutputPoint GetOutput(int address)
        {
            foreach (OutputPoint p in this._OutputPoints)
            {
                if (p.Address == address)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Output point at address: " + address.ToString() + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public AnalogOutput GetAnalogOutput(string Name)
        {
            foreach (AnalogOutput p in this._AnalogOutputs)
            {
                if (p.Name == Name)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Analog output " + Name + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public AnalogOutput GetAnalogOutput(int Address)
        {
            foreach (AnalogOutput p in this._AnalogOutputs)
            {
                if (p.Address == Address)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Analog output " + Address.ToString() + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public AnalogInput GetAnalogInput(string Name)
        {
            foreach (AnalogInput p in this._AnalogInputs)
            {
                if (p.Name == Name)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Analog input " + Name + " cannot be found.  Please check connections."));
            }
            return null;
        }

        public AnalogInput GetAnalogInput(int Address)
        {
            foreach (AnalogInput p in this._AnalogInputs)
            {
                if (p.Address == Address)
                {
                    return p;
                }
            }
            if (this.IOError != null)
            {
                this.IOError(new TracingErrorEventArgs("IO", "Analog input " + Address.ToString() + " cannot be found.  Please check connections."));
            }
            return null;
        }

        /// <summary>
        /// Each TurnOff goes through State, so forced outputs only record false in _saveState and
        /// stay on.
        /// </summary>
        public void ClearOutputs()
        {
            foreach (OutputPoint p in this._OutputPoints)
            {
                p.TurnOff();
            }
        }
    }
}
