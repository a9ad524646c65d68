/*
 * A WinForms control that shows one status row: an address label, a coloured lamp, and a text
 * shown on either a label or a checkbox button. Each constructor binds the row to at most one
 * source (input point, output point, PLC tag, status updater, action updater, analog input or
 * axis), takes the initial colour and text from that source's current state, and subscribes to its
 * change event. The event handlers move to the UI thread with BeginInvoke when needed, then an
 * Update method recomputes ColorSelected and ButtonLabelText. The current colour is kept only in
 * the lamp image's Tag. Toggling the button inverts whichever source is bound, and a right-click
 * on an I/O row opens a force menu.
 */
using MetroFramework.Controls;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MetroFramework.Drawing;

namespace ZalraRex
{
    public partial class StatusIndicator : MetroUserControl
    {
        #region Private Members

        /// <summary>
        /// Only stored and exposed through Address; nothing else in the control reads it.
        /// </summary>
        private int _address;
        /// <summary>
        /// Selects the lamp images whose resource names end in 48 instead of the small ones.
        /// </summary>
        private bool _bigColors;
        /// <summary>
        /// When true, ColorSelected also sets the lamp label's BackColor to match the colour.
        /// </summary>
        private bool _colorBackground;
        /// <summary>
        /// The fields from here to _statusUpdater hold the bound source. Each constructor sets at
        /// most one of them; the others stay null, and the click handlers check each one for null.
        /// </summary>
        private Tag _plcTag;
        private OutputPoint _outputPoint;
        private InputPoint _inputPoint;
        private IActionStatusUpdater _actionUpdater;
        private IStatusUpdater _statusUpdater;
        /// <summary>
        /// Texts shown for the on and off states; the parameterless constructor sets "ON" and
        /// "OFF", and the point, tag and axis constructors may replace them.
        /// </summary>
        private string _ioOnText;
        private string _ioOffText;
        /// <summary>
        /// When both colours are None, the update methods use green for on and red for off.
        /// Otherwise they use these two colours as given.
        /// </summary>
        private Colors _ioOnColor = Colors.None;
        private Colors _ioOffColor = Colors.None;

        /// <summary>
        /// Created only by the input and output point constructors; OnGlobalClick returns before
        /// using it on any other row.
        /// </summary>
        private ContextMenuStrip _contextMenuStrip;

        /// <summary>Raised when the operator presses or releases the indicator button.</summary>
        public event StatusIndicatorUpdate StatusIndicatorStateChange;

        private int _addressWidth;

        /// <summary>
        /// Appended after the on/off text while a bound point is forced; CancelIOPointForce strips
        /// it again.
        /// </summary>
        private const string FORCED_IO_STRING = "(F)";

        #endregion

        #region Constructors
        public StatusIndicator()
        {

            // These fields start out null; the chaining constructors rely on that and set only the
            // one source they bind.
            _plcTag = null;
            _outputPoint = null;
            _actionUpdater = null;
            _statusUpdater = null;
            _ioOffText = "OFF";
            _ioOnText = "ON";

            // Must run before any child control is touched; lblIndicator and checkBoxIndicator
            // exist only after it.
            InitializeComponent();

            _bigColors = false;

            // If the designer left no image, a green one is loaded so the lamp always starts with
            // an image.
            if (lblIndicator.BackgroundImage == null)
            {
                lblIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_green;
            }

            lblIndicator.BackgroundImageAlignment = MetroBackgroundImageAlignment.Tile;
            // The ColorSelected getter unboxes this Tag; unboxing a null Tag to Colors would
            // throw, so a value is stored at once.
            lblIndicator.BackgroundImage.Tag = Colors.Green;

            // Hooked in code, so the force handlers can detach and reattach it around programmatic
            // Checked changes.
            checkBoxIndicator.CheckedChanged += checkBoxIndicator_CheckedChanged;

        }

        /// <summary>
        /// Does not chain to the parameterless constructor, so it repeats the image setup and
        /// leaves the on/off texts null.
        /// </summary>
        public StatusIndicator(Int32 address, String addressLabelText, String buttonIndicatorText, Colors initialColor, Boolean indicatorIsButton)
        {
            InitializeComponent();

            if (lblIndicator.BackgroundImage == null)
            {
                lblIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_green;
            }

            lblIndicator.BackgroundImageAlignment = MetroBackgroundImageAlignment.Tile;
            lblIndicator.BackgroundImage.Tag = Colors.Green;

            checkBoxIndicator.CheckedChanged += checkBoxIndicator_CheckedChanged;

            // Set after the image setup above, so it replaces the initial green lamp with
            // initialColor.
            ColorSelected = initialColor;
            _address = address;
            ButtonLabelText = buttonIndicatorText;
            AddressLabelText = addressLabelText;
            IndicatorIsButton = indicatorIsButton;
        }

        public StatusIndicator(Int32 address, String addressLabelText, String buttonIndicatorText, Colors initialColor, Boolean indicatorIsButton, Int32 addressWidth) :
            this (address, addressLabelText, buttonIndicatorText, initialColor, indicatorIsButton)
        {
            // Applied after the base constructor has sized the row.
            AddressWidth = addressWidth;
        }

        public StatusIndicator(Int32 address, String addressLabelText, String buttonIndicatorText, Colors initialColor, Boolean indicatorIsButton, Int32 addressWidth, DockStyle dockStyle, Int32 height) :
            this(address, addressLabelText, buttonIndicatorText, initialColor, indicatorIsButton, addressWidth)
        {
            Dock = dockStyle;
            // Dock is set before Height; with a Top dock the height stays under the control's own
            // setting.
            this.Height = height;
        }

        /// <summary>
        /// _bigColors and _colorBackground are set before ColorSelected, so the first lamp already
        /// uses the requested size and background.
        /// </summary>
        public StatusIndicator(String addressLabelText, String buttonIndicatorText, Boolean useBigColors, Boolean useBackgroundColors, Colors initialColor, Int32 addressWidth, Int32 height) :
            this()
        {
            Dock = DockStyle.Top;
            AddressWidth = addressWidth;
            this.Height = height;
            _bigColors = useBigColors;
            _colorBackground = useBackgroundColors;
            
            ColorSelected = initialColor;
            ButtonLabelText = buttonIndicatorText;
            AddressLabelText = addressLabelText;
            IndicatorIsButton = false;
        }

        /// <summary>
        /// Shows an input point: green and "ON" when State is true, red and "OFF" otherwise, as a
        /// label rather than a button.
        /// </summary>
        public StatusIndicator(InputPoint inputPoint) :
            this()
        {
            _ioOnText = "ON";
            _ioOffText = "OFF";
            _inputPoint = inputPoint;

            Dock = DockStyle.Top;
            Height = 40;
            AddressWidth = 150;
            ColorSelected = inputPoint.State == true ? Colors.Green : Colors.Red;
            ButtonLabelText = inputPoint.State == true ? _ioOnText : _ioOffText;
            // The row shows two lines, for example "X0.1\nDoor closed".
            AddressLabelText = inputPoint.Name + "\n" + inputPoint.Label;
            IndicatorIsButton = false;

            // _io_NewState keeps the row in step with later changes of the point.
            _inputPoint.NewState += _io_NewState;

            // Right-click menu for forcing the input; each item calls a handler that forwards to
            // ForceIOPointOn, ForceIOPointOff or CancelIOPointForce.
            _contextMenuStrip = new ContextMenuStrip();

            _contextMenuStrip.Text = _inputPoint.Label;

            _contextMenuStrip.Items.Add("Force On", null, ForceInputOn);
            _contextMenuStrip.Items.Add("Force Off", null, ForceInputOff);
            _contextMenuStrip.Items.Add("Cancel Force", null, CancelInputForce);
        }

        public StatusIndicator(InputPoint inputPoint, Int32 width) :
            this(inputPoint)
        {
            // Replaces the 150 set by the chained constructor.
            AddressWidth = width;
        }

        public StatusIndicator(InputPoint inputPoint, String onText, String offText, Boolean useBigColors) :
            this(inputPoint)
        {
            _bigColors = useBigColors;
            _ioOnText = onText;
            _ioOffText = offText;
            // The chained constructor already set the text with "ON"/"OFF"; it is recomputed here
            // with the custom texts. The colour stays green or red.
            ButtonLabelText = inputPoint.State == true ? _ioOnText : _ioOffText;
        }

        public StatusIndicator(InputPoint inputPoint, String displayText, String onText, String offText, Boolean useBigColors) :
            this(inputPoint)
        {
            _bigColors = useBigColors;
            _ioOnText = onText;
            _ioOffText = offText;
            // Same as the previous overload, with the address label replaced by displayText.
            ButtonLabelText = inputPoint.State == true ? _ioOnText : _ioOffText;
            AddressLabelText = displayText;
        }

        public StatusIndicator(InputPoint inputPoint, String displayText, String onText, String offText, Boolean useBigColors, Colors onColor, Colors offColor) :
            this(inputPoint)
        {
            _bigColors = useBigColors;
            _ioOnText = onText;
            _ioOffText = offText;
            // Stored so later updates in UpdateIOState use these colours instead of green and red.
            _ioOffColor = offColor;
            _ioOnColor = onColor;

            ButtonLabelText = inputPoint.State == true ? _ioOnText : _ioOffText;
            // Recomputed because the chained constructor chose green or red before the custom
            // colours were known.
            ColorSelected = inputPoint.State == true ? onColor : offColor;
            AddressLabelText = displayText;
        }

        /// <summary>
        /// Shows an output point as a button, so the operator can toggle it; the address text puts
        /// Label before Name, the reverse of the input row.
        /// </summary>
        public StatusIndicator(OutputPoint outputPoint) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            AddressWidth = 150;
            ColorSelected = outputPoint.State == true ? Colors.Green : Colors.Red;
            ButtonLabelText = outputPoint.State == true ? _ioOnText : _ioOffText;
            AddressLabelText = outputPoint.Label + "\n" + outputPoint.Name;
            IndicatorIsButton = true;

            _outputPoint = outputPoint;
            _outputPoint.NewState += _io_NewState;

            _contextMenuStrip = new ContextMenuStrip();

            _contextMenuStrip.Text = _outputPoint.Label;

            // Force handlers for outputs also set the checkbox without toggling the output.
            _contextMenuStrip.Items.Add("Force On", null, ForceOutputOn);
            _contextMenuStrip.Items.Add("Force Off", null, ForceOutputOff);
            _contextMenuStrip.Items.Add("Cancel Force", null, CancelOutputForce);
        }

        public StatusIndicator(OutputPoint outputPoint, Boolean useButton) :
            this(outputPoint)
        {
            // Lets an output be shown without a clickable button.
            IndicatorIsButton = useButton;
        }

        public StatusIndicator(OutputPoint outputPoint, String onText, String offText, Boolean useBigColors) :
            this(outputPoint)
        {
            _bigColors = useBigColors;
            _ioOnText = onText;
            _ioOffText = offText;
            // Recomputes the text with the custom on/off texts; the colour stays green or red.
            ButtonLabelText = outputPoint.State == true ? _ioOnText : _ioOffText;
        }

        public StatusIndicator(OutputPoint outputPoint, String displayText, String onText, String offText, Boolean useBigColors, Boolean useButton) :
            this(outputPoint, onText, offText, useBigColors)
        {
            AddressLabelText = displayText;
            IndicatorIsButton = useButton;
        }

        /// <summary>
        /// Takes colour and both texts from UpdateInfo; later StatusIndicatorUpdateEvent calls
        /// replace them through UpdateStatusUpdater.
        /// </summary>
        public StatusIndicator(IStatusUpdater statusUpdater) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            ColorSelected = statusUpdater.UpdateInfo.Color;
            ButtonLabelText = statusUpdater.UpdateInfo.ButtonLabelText;
            AddressLabelText = statusUpdater.UpdateInfo.AddressLabelText;
            IndicatorIsButton = false;

            _statusUpdater = statusUpdater;
            // AddressWidth is not set here, so it stays at 0 unless the width overload below sets
            // it.
            _statusUpdater.StatusIndicatorUpdateEvent += _statusUpdater_StatusIndicatorUpdateEvent;
        } 

        public StatusIndicator(IStatusUpdater statusUpdater, Int32 width) :
            this(statusUpdater)
        {
            AddressWidth = width;
        }

        /// <summary>
        /// Shown as a button; toggling it calls StatusUpdateAction on the updater.
        /// </summary>
        public StatusIndicator(IActionStatusUpdater statusUpdater) : this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            ColorSelected = statusUpdater.UpdateInfo.Color;
            ButtonLabelText = statusUpdater.UpdateInfo.ButtonLabelText;
            AddressLabelText = statusUpdater.UpdateInfo.AddressLabelText;
            IndicatorIsButton = true;

            _actionUpdater = statusUpdater;
            // The same handler as the plain status updater, so the display is updated the same
            // way.
            _actionUpdater.StatusIndicatorUpdateEvent += _statusUpdater_StatusIndicatorUpdateEvent;
        }
        public StatusIndicator(IActionStatusUpdater statusUpdater, Double pointSize) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            ColorSelected = statusUpdater.UpdateInfo.Color;
            ButtonLabelText = statusUpdater.UpdateInfo.ButtonLabelText;
            AddressLabelText = statusUpdater.UpdateInfo.AddressLabelText;
            IndicatorIsButton = true;
            // Rebuilds the button font from its family name at the given size; 12.0 gives a
            // 12-point font.
            ButtonIndicator.Font = new System.Drawing.Font(ButtonIndicator.Font.FontFamily.ToString(), (float)pointSize);
            _actionUpdater = statusUpdater;
            _actionUpdater.StatusIndicatorUpdateEvent += _statusUpdater_StatusIndicatorUpdateEvent;

        }
        /// <summary>
        /// Uses the tag's On flag: green and "ON" when true, red and "OFF" otherwise.
        /// </summary>
        public StatusIndicator(Tag PLCTag, String Name, Boolean UseButton) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 30;
            AddressWidth = 150;
            ColorSelected = PLCTag.On == true ? Colors.Green : Colors.Red;
            ButtonLabelText = PLCTag.On == true ? _ioOnText : _ioOffText;
            AddressLabelText = Name;
            IndicatorIsButton = UseButton;

            _plcTag = PLCTag;
            _plcTag.TagUpdateEvent += _plcTag_TagUpdateEvent;
        }

        /// <summary>
        /// Starts blue with the given text; after the first tag update, UpdateTag switches to green
        /// or red with "ON" or "OFF".
        /// </summary>
        public StatusIndicator(Tag PLCTag, String Name, String InitialOnText) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 30;
            AddressWidth = 150;
            ColorSelected = Colors.Blue;
            ButtonLabelText = InitialOnText;
            AddressLabelText = Name;
            IndicatorIsButton = false;

            _plcTag = PLCTag;
            _plcTag.TagUpdateEvent += _plcTag_TagUpdateEvent;
        }

        public StatusIndicator(Tag PLCTag, String Name, Boolean UseButton, Colors OnColor, Colors OffColor) :
            this()
        {
            Dock = DockStyle.Top;
            Height = 30;
            AddressWidth = 150;
            _ioOnColor = OnColor;
            _ioOffColor = OffColor;
            // With custom colours set, later UpdateTag calls use them instead of green and red.
            ColorSelected = PLCTag.On == true ? _ioOnColor : _ioOffColor;
            ButtonLabelText = PLCTag.On == true ? _ioOnText : _ioOffText;
            AddressLabelText = Name;
            IndicatorIsButton = UseButton;

            _plcTag = PLCTag;
            _plcTag.TagUpdateEvent += _plcTag_TagUpdateEvent;
        }

        /// <summary>
        /// The voltage is formatted with "##0.00": 3.14159 shows as "3.14", 0.5 as "0.50", and
        /// 123.456 as "123.46".
        /// </summary>
        public StatusIndicator(IAnalog analogIO)
            :
            this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            AddressWidth = 150;
            // None removes the lamp image, so only the voltage text is shown.
            ColorSelected = Colors.None;
            ButtonLabelText = analogIO.CurrentVoltage.ToString("##0.00");
            AddressLabelText = analogIO.Name;
            IndicatorIsButton = false;

            // The analog object is not stored; the only link is this subscription.
            analogIO.UpdateAnalogValue += _analogIO_UpdateAnalogValue;
        }

        /// <summary>
        /// Shows whether an axis is homed, with "Homed" and "Not Homed" replacing the on/off texts.
        /// </summary>
        public StatusIndicator(Axis axis):
            this()
        {
            Dock = DockStyle.Top;
            Height = 40;
            AddressWidth = 150;
            ColorSelected = axis.IsHomed == true ? Colors.Green : Colors.Red;
            _ioOnText = "Homed";
            _ioOffText = "Not Homed";
            ButtonLabelText = axis.IsHomed == true ? _ioOnText : _ioOffText;
            AddressLabelText = axis.Name;
            IndicatorIsButton = false;

            // _axis_AxisHomedEvent refreshes colour and text when the axis reports homing.
            axis.AxisHomedEvent += _axis_AxisHomedEvent;
        }

        #endregion

        #region Events

        /// <summary>
        /// Runs on every Checked change, including changes made in code through
        /// IndicatorButtonPressed.
        /// </summary>
        private void checkBoxIndicator_CheckedChanged(object sender, EventArgs e)
        {
            // While the output is forced, the click is undone. The handler is detached first so
            // that flipping Checked back does not re-enter this method.
            if (_outputPoint != null && _outputPoint.IsForced == true)
            {
                checkBoxIndicator.CheckedChanged -= checkBoxIndicator_CheckedChanged;
                checkBoxIndicator.Checked = !checkBoxIndicator.Checked;
                checkBoxIndicator.CheckedChanged += checkBoxIndicator_CheckedChanged;
            }
            else
            {
                if (_actionUpdater != null)
                {
                    // Each bound source is acted on independently; normally only one of these
                    // fields is non-null.
                    _actionUpdater.StatusUpdateAction();
                }
                if (_outputPoint != null)
                {
                    // The new value is the inverse of the point's own State, not taken from the
                    // checkbox's Checked value.
                    _outputPoint.State = !_outputPoint.State;
                }
                if (_plcTag != null)
                {
                    _plcTag.On = !_plcTag.On;
                }
                // Raised only when the click was not undone, with the row's text and colour as
                // they are at this point.
                StatusIndicatorStateChange?.Invoke(new StatusIndicatorUpdateArgs(ButtonLabelText, AddressLabelText, ColorSelected));
            }
        }
        #endregion

        #region Handlers

        /// <summary>
        /// The delegate types here let BeginInvoke carry the argument to the UI-thread update
        /// method.
        /// </summary>
        private delegate void UpdateAxisDelegate(Axis Axis);

        private void _axis_AxisHomedEvent(Axis Axis)
        {
            try
            {
                // Events can arrive on a worker thread; BeginInvoke queues the update on the UI
                // thread without blocking. An exception thrown later inside the queued update is
                // not caught by this try.
                if (InvokeRequired)
                    BeginInvoke(new UpdateAxisDelegate(UpdateAxis), Axis);
                else
                    UpdateAxis(Axis);
            }
            catch (Exception ex)
            {
                new TraceEntry(String.Format("Error Setting Status Indicator name: {0}, state: {1}.  Details: {2}", 
                    Axis.Name, Axis.IsHomed, ex.Message), TraceLevel.Error, "System");
            }
        }

        private void UpdateAxis(Axis Axis)
        {
            // When only one custom colour is set, the other is None: with on Blue and off None, a
            // homed axis shows blue and an unhomed axis shows no lamp.
            if (_ioOnColor == Colors.None && _ioOffColor == Colors.None)
            {
                ColorSelected = Axis.IsHomed ? Colors.Green : Colors.Red;
            }
            else
            {
                ColorSelected = Axis.IsHomed ? _ioOnColor : _ioOffColor;
            }

            // Axis rows always set the texts to "Homed" and "Not Homed", unless the fields were
            // changed after construction.
            ButtonLabelText = Axis.IsHomed ? _ioOnText : _ioOffText;
        }

        private delegate void UpdateAnalogIODelegate(IAnalog AnalogIO);
        private void _analogIO_UpdateAnalogValue(IAnalog analog)
        {
            try
            {
                // Same thread marshalling as the axis handler.
                if (InvokeRequired)
                        BeginInvoke(new UpdateAnalogIODelegate(UpdateAnalogIO), analog);
                    else
                        UpdateAnalogIO(analog);
            }
            catch(Exception ex)
            {
                new TraceEntry(String.Format("Error Setting Status Indicator name: {0}, address: {1}, voltage {2}.  Details: {3}",
                    analog.Name, analog.Address, analog.CurrentVoltage, ex.Message), TraceLevel.Error, "System");
            }
        }

        private void UpdateAnalogIO(IAnalog AnalogIO)
        {
            // Only the text changes; the lamp stays as the constructor left it (None).
            ButtonLabelText = AnalogIO.CurrentVoltage.ToString("##0.00");
        }

        private delegate void UpdateTagDelegate(Tag tag);

        private void _plcTag_TagUpdateEvent(Tag tag)
        {

            try
            {
                // Same thread marshalling as the axis handler.
                if (InvokeRequired)
                    BeginInvoke(new UpdateTagDelegate(UpdateTag), tag);
                else
                    UpdateTag(tag);
            }
            catch(Exception ex)
            {
                new TraceEntry(String.Format("Error Setting Status Indicator address: {0}, state {1}.  Details: {2}",
                    tag.Handle, (bool)tag.Value, ex.Message), TraceLevel.Error, "System");
            }
        }

        private void UpdateTag(Tag tag)
        {
            // Same colour rule as UpdateAxis, using the tag's On flag.
            if (_ioOnColor == Colors.None && _ioOffColor == Colors.None)
            {
                ColorSelected = tag.On ? Colors.Green : Colors.Red;
            }
            else
            {
                ColorSelected = tag.On ? _ioOnColor : _ioOffColor;
            }
            ButtonLabelText = tag.On == true ? _ioOnText : _ioOffText;
        }

        private delegate void UpdateIOStateDelegate(Boolean state);

        /// <summary>
        /// The address argument is used only in the error trace.
        /// </summary>
        private void _io_NewState(int address, bool state)
        {
            try
            {
                // Only the state is passed on; UpdateIOState reads the forced status from the
                // bound point itself.
                if (InvokeRequired)
                    BeginInvoke(new UpdateIOStateDelegate(UpdateIOState), state);
                else
                    UpdateIOState(state);
            }
            catch (Exception ex)
            {
                new TraceEntry(String.Format("Error Setting Status Indicator address: {0}, state {1}.  Details: {2}",
                    address, state, ex.Message), TraceLevel.Error, "System");
            }
        }

        private void UpdateIOState(Boolean state)
        {
            // Same colour rule as UpdateAxis, using the reported state.
            if (_ioOnColor == Colors.None && _ioOffColor == Colors.None)
            {
                ColorSelected = state ? Colors.Green : Colors.Red;
            }
            else
            {
                ColorSelected = state ? _ioOnColor : _ioOffColor;
            }
            String buttonText = state == true ? _ioOnText : _ioOffText;

            // For example, a forced output with state true shows "ON (F)". The output point is
            // checked before the input point.
            if (_outputPoint != null && _outputPoint.IsForced == true)
            {
                buttonText += " " + FORCED_IO_STRING;
            }
            else if (_inputPoint != null && _inputPoint.IsForced == true)
            {
                buttonText += " " + FORCED_IO_STRING;
            }

            ButtonLabelText = buttonText;
            
        }

        /// <summary>
        /// Used by BeginInvoke to carry the updater's arguments to the UI thread.
        /// </summary>
        internal delegate void UpdateStatusUpdaterDelegate(StatusIndicatorUpdateArgs e);

        private void _statusUpdater_StatusIndicatorUpdateEvent(StatusIndicatorUpdateArgs e)
        {
            try
            {
                // Same thread marshalling as the other handlers.
                if (InvokeRequired)
                    BeginInvoke(new UpdateStatusUpdaterDelegate(UpdateStatusUpdater), e);
                else
                {
                    UpdateStatusUpdater(e);
                }

            }
            catch(Exception ex)
            {
                new TraceEntry(String.Format("Error Setting Status Indicator ButtonLabel: {0}, AddressLabel {1}.  Details: {2}",
                    e.ButtonLabelText, e.AddressLabelText, ex.Message), TraceLevel.Error, "System");
            }

        }

        private void UpdateStatusUpdater(StatusIndicatorUpdateArgs e)
        {
            // The colour is always applied, even when both texts are left unchanged.
            ColorSelected = e.Color;

            // An empty string leaves the current text in place; null is not equal to String.Empty,
            // so a null text is still assigned.
            if (e.ButtonLabelText != String.Empty)
            {
                ButtonLabelText = e.ButtonLabelText;
            }

            if (e.AddressLabelText != String.Empty)
            {
                AddressLabelText = e.AddressLabelText;
            }
        }

        #endregion

        #region Public Members

        /// <summary>
        /// Lamp colours; Original and any unlisted value reach the default branch of ColorSelected.
        /// </summary>
        public enum Colors
        {
            Green,
            Red,
            Yellow,
            Blue,
            None,
            Orange,
            Gray,
            /// <summary>Asks a display to go back to its own colour.</summary>
            Original,
            /// <summary>Names read by the program's status updaters.</summary>
            RED = Red,
            /// <summary>
            /// Aliases with the same values as Red and Green; they behave the same in every switch.
            /// </summary>
            GREEN = Green
        }

        public Int32 Address
        {
            get
            {
                return _address;
            }

            set
            {
                _address = value;
            }
        }

        public Boolean LargeColors
        {
            get
            {
                return _bigColors;
            }

            set
            {
                _bigColors = value;
                // Re-assigning the current colour reloads the lamp image at the new size:
                // switching to large colours while Red reloads the 48 red image.
                this.ColorSelected = ColorSelected;
            }
        }

        public Boolean ColorBackground
        {
            get
            {
                return _colorBackground;
            }

            set
            {
                // Affects only later ColorSelected assignments; the current BackColor is not
                // changed here.
                _colorBackground = value;
            }
        }

        public Colors ColorSelected
        {
            get
            {
                // The colour is read back from the image Tag set by the setter, so None means
                // there is no image.
                if (LabelIndicator.BackgroundImage == null)
                {
                    return Colors.None;
                }
                else
                {
                    return (Colors)LabelIndicator.BackgroundImage.Tag;
                }
            }

            set
            {
                // Each named colour picks a small or a 48 image by _bigColors, and sets BackColor
                // only when _colorBackground is true.
                switch (value)
                {
                    case Colors.Green:
                        if (_bigColors)
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_green48;
                        }
                        else
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_green;
                        }

                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Lime;
                        }

                        break;
                    case Colors.Red:
                        if (_bigColors)
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_red48;
                        }
                        else
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_red;
                        }

                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Coral;
                        }
                        break;
                    case Colors.Yellow:
                        if (_bigColors)
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_yellow48;
                        }
                        else
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_yellow;
                        }

                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Yellow;
                        }
                        break;
                    case Colors.Blue:
                        if (_bigColors)
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_blue48;
                        }
                        else
                        {
                            LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_blue;
                        }
                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.LightSkyBlue;
                        }
                        break;
                    case Colors.Orange:
                        LabelIndicator.BackgroundImage = _bigColors ? Properties.Resources.bullet_ball_glass_orange48 : Properties.Resources.bullet_ball_glass_orange;
                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Orange;
                        }
                        break;
                    case Colors.Gray:
                        LabelIndicator.BackgroundImage = _bigColors ? Properties.Resources.bullet_ball_glass_gray48 : Properties.Resources.bullet_ball_glass_gray;
                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Gray;
                        }
                        break;
                    case Colors.None:
                        // With no image the Tag is not stored, and the getter returns None through
                        // its null check.
                        LabelIndicator.BackgroundImage = null;
                        if (_colorBackground)
                        {
                            LabelIndicator.BackColor = System.Drawing.Color.Transparent;
                        }
                        break;
                    default:
                        // Colors.Original and values outside the enum reach this branch. It sets
                        // the lamp to green, and the Tag then stores the value given.
                        LabelIndicator.BackgroundImage = Properties.Resources.bullet_ball_glass_green;
                        break;
                }

                // Stores the requested value, not the branch taken, so Original reads back as
                // Original although the image is green.
                if (LabelIndicator.BackgroundImage != null)
                {
                    LabelIndicator.BackgroundImage.Tag = value;
                }

                // The checkbox shows the same image, so both display modes have the same lamp.
                checkBoxIndicator.BackgroundImage = LabelIndicator.BackgroundImage;
                checkBoxIndicator.BackgroundImageAlignment = MetroBackgroundImageAlignment.Tile;
            }
        }

        public String AddressLabelText
        {
            get
            {
                return lblAddress.Text;
            }

            set
            {
                lblAddress.Text = value;
            }
        }

        public String ButtonLabelText
        {
            get
            {
                return checkBoxIndicator.Text;
            }

            set
            {
                checkBoxIndicator.Text = value;
                // Both controls get the text so it shows in either mode; the getter reads it back
                // from the checkbox.
                LabelIndicator.Text = value;
            }
        }

        public Int32 AddressWidth
        {
            get
            {
                return _addressWidth;
            }

            set
            {
                _addressWidth = value;
                // Uses the panel's width at the time of the call: with a 400 panel and 150 here,
                // the address gets 150 and the indicator and checkbox get 250 each. Later panel
                // resizes are not recomputed.
                var w = panel.Width;

                this.lblAddress.Width = _addressWidth;
                this.lblIndicator.Width = w - _addressWidth;
                this.checkBoxIndicator.Width = w - _addressWidth;
            }
        }

        public Boolean IndicatorButtonPressed
        {
            get
            {
                return this.checkBoxIndicator.Checked;
            }

            set
            {
                // Setting Checked raises CheckedChanged, which toggles the bound source just as a
                // click would.
                this.checkBoxIndicator.Checked = value;
            }
        }

        public System.Windows.Forms.Label AddressLabel
        {
            get
            {
                return lblAddress;
            }
        }

        public Boolean IndicatorIsButton
        {
            get
            {
                // The checkbox's visibility is the only record of the mode; the label is always
                // set to the opposite.
                return checkBoxIndicator.Visible;
            }

            set
            {
                checkBoxIndicator.Visible = value;
                LabelIndicator.Visible = !value;
            }
        }

        public MetroCheckBox ButtonIndicator
        {
            get
            {
                return checkBoxIndicator;
            }
        }

        public MetroLabel LabelIndicator
        {
            get
            {
                return lblIndicator;
            }
            set
            {
                // Replaces only the field the other members use; the control shown on screen is
                // not changed.
                lblIndicator = value;
            }
        }

        public MetroFramework.MetroThemeStyle MetroTheme
        {
            get
            {
                return base.Theme;
            }

            set
            {
                // Applied to the control and each child so they all share one theme.
                base.Theme = value;
                panel.Theme = value;
                lblAddress.Theme = value;
                lblIndicator.Theme = value;
                checkBoxIndicator.Theme = value;
            }
        }

        /// <summary>
        /// Declared new, so it hides an inherited member of the same name and is used only through
        /// a StatusIndicator reference.
        /// </summary>
        public new MetroFramework.MetroColorStyle MetroStyle
        {
            get
            {
                return base.Style;
            }

            set
            {
                // Applied to the control and each child so they all share one style.
                base.Style = value;
                panel.Style = value;
                lblAddress.Style = value;
                lblIndicator.Style = value;
                checkBoxIndicator.Style = value;
            }
        }

        #endregion

        #region Clicks

        private void labelIndicator_MouseClick(object sender, MouseEventArgs e)
        {
            this.OnGlobalClick(sender, e);
        }

        private void lblAddress_MouseClick(object sender, MouseEventArgs e)
        {
            this.OnGlobalClick(sender, e);
        }

        private void checkBoxIndicator_MouseUp(object sender, MouseEventArgs e)
        {

            // Left clicks on the checkbox are handled through CheckedChanged; only the right
            // button opens the menu.
            if (e.Button == MouseButtons.Right)
            {
                this.OnGlobalClick(sender, e);
            }
        }

        private void OnGlobalClick(object sender, MouseEventArgs e)
        {

            // Rows without an I/O point have no menu, so the click is ignored.
            if(_inputPoint == null && _outputPoint == null )
            {
                return;
            }

            if (e.Button == MouseButtons.Right)
            {
                // Cursor.Position is in screen coordinates, which is what ContextMenuStrip.Show
                // expects.
                _contextMenuStrip.Show(Cursor.Position);
            }
        }

        private void ForceInputOn(object sender, EventArgs e)
        {
            ForceIOPointOn(_inputPoint);
        }

        private void ForceInputOff(object sender, EventArgs e)
        {
            ForceIOPointOff(_inputPoint);
        }

        private void CancelInputForce(object sender, EventArgs e)
        {
            CancelIOPointForce(_inputPoint);
        }

        private void ForceOutputOn(object sender, EventArgs e)
        {
            // The handler is detached so that moving the checkbox does not toggle the output; the
            // force call below sets the state.
            checkBoxIndicator.CheckedChanged -= checkBoxIndicator_CheckedChanged;
            checkBoxIndicator.Checked = true;
            checkBoxIndicator.CheckedChanged += checkBoxIndicator_CheckedChanged;
            ForceIOPointOn(_outputPoint);
        }

        private void ForceOutputOff(object sender, EventArgs e)
        {
            // Same detach pattern as ForceOutputOn, for the off state.
            checkBoxIndicator.CheckedChanged -= checkBoxIndicator_CheckedChanged;
            checkBoxIndicator.Checked = false;
            checkBoxIndicator.CheckedChanged += checkBoxIndicator_CheckedChanged;
            ForceIOPointOff(_outputPoint);
        }

        private void CancelOutputForce(object sender, EventArgs e)
        {
            // Unlike the force handlers, the checkbox is left where it is.
            CancelIOPointForce(_outputPoint);
        }

        /// <summary>
        /// Input and output points both pass through these helpers as IOPoint.
        /// </summary>
        private void ForceIOPointOn(IOPoint ioPoint)
        {
            ioPoint.ForceOn();
        }
        private void ForceIOPointOff(IOPoint ioPoint)
        {
            ioPoint.ForceOff();
        }

        private void CancelIOPointForce(IOPoint ioPoint)
        {
            ioPoint.CancelForce();

            // Strips the forced marker: "ON (F)" is cut to "ON " before "(F)", then trimmed to
            // "ON".
            if(ButtonLabelText.Contains(FORCED_IO_STRING))
            {
                ButtonLabelText = ButtonLabelText.Substring(0, ButtonLabelText.IndexOf(FORCED_IO_STRING)).TrimEnd();
            }
        }

        #endregion
    }
}
