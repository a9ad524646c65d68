using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static ZalraRex.Tests.Kit;

namespace ZalraRex.Tests
{
    /// <summary>IO panels, manual control panels, status indicators: opened under Xvfb, buttons pressed.</summary>
    public class PanelTests
    {
        private static IEnumerable<T> All<T>(Control root) =>
            root.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All<Control>(c))).OfType<T>();

        private static StatusIndicator Indicator(Control root, string caption) =>
            All<StatusIndicator>(root).First(i => i.AddressLabelText.Contains(caption));

        /// <summary>Closes each message box that the panel opens, keeping its text.</summary>
        internal static Timer Dismiss(List<string> texts, params Form[] keep)
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => !keep.Contains(f) && f.Modal).ToList())
                {
                    texts.Add(box.Text);
                    box.Close();
                }
            };
            timer.Start();
            return timer;
        }

        [Fact]
        public void IOPanelAndIODebugShowAndDriveTheirPoints()
        {
            var io = new IOPoints();
            var input = new InputPoint(1, "Door", "I:1");
            var output = Wire(2, "Horn");
            io.InputPoints.Add(input);
            io.OutputPoints.Add(output);
            io.AnalogOutputs.Add(new AnalogOutput("Valve", 3, 1.5, 0, 10));
            var panel = new IOPanel();
            panel.Init(io, 30);
            using (var form = Show(panel))
            {
                var horn = Indicator(panel, "Horn");
                horn.IndicatorButtonPressed = true;
                WaitUntil(() => output.State && horn.ButtonLabelText == "ON");

                input.UpdateStateFromController(true);
                var door = Indicator(panel, "Door");
                WaitUntil(() => door.ColorSelected == StatusIndicator.Colors.Green);
                Field<ContextMenuStrip>(door, "_contextMenuStrip").Items[1].PerformClick();
                WaitUntil(() => door.ButtonLabelText == "OFF (F)" && input.IsForced);
                Field<ContextMenuStrip>(door, "_contextMenuStrip").Items[2].PerformClick();
                Assert.Equal("OFF", door.ButtonLabelText);
            }

            var debug = new IODebug();
            debug.Init(io, 30, 50);
            using (var form = Show(debug))
            {
                Assert.Equal("1.50", Indicator(debug, "Valve").ButtonLabelText);
                Indicator(debug, "Horn").IndicatorButtonPressed = true;
                WaitUntil(() => !output.State);
            }
        }

        [Fact]
        public void StatusIndicatorFollowsTagsAnalogsAxesAndUpdaters()
        {
            var tag = new Tag(1, "Run", 0);
            var analog = new AnalogInput("Pressure", 4);
            var axis = new Axis("X");
            var counter = new BatchCounter("Batch");
            var input = new InputPoint(5, "Guard", "I:5");
            var panel = new Panel();
            var indicators = new[] { new StatusIndicator(tag, "Run", true), new StatusIndicator(analog), new StatusIndicator(axis),
                                     new StatusIndicator(counter), new StatusIndicator(input) };
            panel.Controls.AddRange(indicators);
            using (var form = Show(panel))
            {
                tag.Value = 1;
                analog.UpdateStateFromController(2.345);
                axis.IsHomed = true;
                counter.SetPresetCount(3);
                WaitUntil(() => indicators[0].ButtonLabelText == "ON" && indicators[1].ButtonLabelText == "2.35"
                                && indicators[2].ButtonLabelText == "Homed" && indicators[3].ButtonLabelText == "0/3");

                indicators[0].IndicatorButtonPressed = !indicators[0].IndicatorButtonPressed;
                WaitUntil(() => tag.Off && indicators[0].ColorSelected == StatusIndicator.Colors.Red);

                Invoke(indicators[4], "_io_NewState", 5, true);
                Assert.Equal("ON", indicators[4].ButtonLabelText);
            }
        }

        [Fact]
        public void CylinderPanelsMoveTheirCylinders()
        {
            var enable = new InputPoint(true, 0, "Enable", "I:0", 0);
            var safety = new SafetySystem("Safety", false, null, enable, null);
            enable.UpdateStateFromController(true);
            var extended = new InputPoint(1, "Extended", "I:1");
            var retracted = new InputPoint(true, 2, "Retracted", "I:2", 0);
            var cylinder = new StateMachineAirCylinder("Clamp", extended, retracted,
                Wire(1, "Extend", (extended, true), (retracted, false)), 2000, 0, safety);
            var panel = new AirCylinderManualControl();
            panel.Init(cylinder);
            var one = new InputPoint(3, "One", "I:3");
            var two = new InputPoint(4, "Two", "I:4");
            var back = new InputPoint(true, 5, "Back", "I:5", 0);
            var twoStage = new StateMachineDoubleExtendAirCylinder("Pusher", one, two, back,
                Wire(2, "Push", (one, true), (two, true), (back, false)), 2000, 0, safety);
            var panel2 = new DoubleExtendAirCylinderManualControl();
            panel2.Init(twoStage);
            using (var form = Show(panel))
            using (var form2 = Show(panel2))
            {
                WaitUntil(() => !safety.Cancel);
                Field<RadioButton>(panel, "rdbtnExtend").Checked = true;
                Field<Button>(panel, "btnGo").PerformClick();
                WaitUntil(() => extended.On && Field<StatusIndicator>(panel, "statusIndicatorExtended").ColorSelected == StatusIndicator.Colors.Green);

                Field<RadioButton>(panel2, "rdbtnExtend").Checked = true;
                Field<Button>(panel2, "btnGo").PerformClick();
                WaitUntil(() => two.On && back.Off && Field<StatusIndicator>(panel2, "statusIndicatorExtendedTwo").ColorSelected == StatusIndicator.Colors.Green);
            }
        }

        [Fact]
        public void StackerVacuumAndAnalogPanelsDriveTheirOutputs()
        {
            var empty = new InputPoint(1, "Empty", "I:1");
            var up = Wire(1, "Up");
            up.WriteBack += (address, on, name) => { if (on) empty.UpdateStateFromController(true); };
            var slow = Wire(4, "Slow");
            var stacker = new StateMachineStacker("Stacker", null, empty, new InputPoint(2, "OverTravel", "I:2"), up,
                Wire(2, "Down"), Wire(3, "Clockwise"), slow, 2000, 2000);
            var stackerPanel = new ManualControlStacker();
            stackerPanel.Init(stacker);

            var vacuumSensor = new InputPoint(5, "VacOK", "I:5");
            var vacuum = new VacuumAndPuff(new Puffer(), "Cup", vacuumSensor, Wire(5, "Vac", (vacuumSensor, true)));
            var vacuumPanel = new ManualControlVacuumPuff();
            vacuumPanel.Init(vacuum);

            var valve = new AnalogOutput("Valve", 6, 0, 0, 10);
            var written = new List<double>();
            valve.WriteAnalogState += (address, volts, name) => written.Add(volts);
            var analogPanel = new ManualControlAnalogOutput();
            analogPanel.Init(valve);

            using (var form = Show(stackerPanel))
            {
                Field<RadioButton>(stackerPanel, "radioButtonFast").Checked = true;
                WaitUntil(() => slow.Off && stacker.MoveSpeed == StateMachineStacker.Speeds.FAST);
                Field<Button>(stackerPanel, "btnMoveUpNext").PerformClick();
                WaitUntil(() => empty.On && up.Off && !stacker.IsBusy);
            }
            using (var form = Show(vacuumPanel))
            {
                Field<Button>(vacuumPanel, "btnStartVacuum").PerformClick();
                WaitUntil(() => vacuum.VacuumOutput.On && vacuum.CheckVacuum());
                Field<Button>(vacuumPanel, "btnPuff").PerformClick();
                WaitUntil(() => vacuum.Puffer.PuffOutput.On);
                Field<Button>(vacuumPanel, "btnStopVacuum").PerformClick();
                WaitUntil(() => vacuum.VacuumOutput.Off);
            }
            using (var form = Show(analogPanel))
            {
                Field<NumericUpDown>(analogPanel, "numericUpDownVoltage").Value = 4.5m;
                Field<CheckBox>(analogPanel, "chkbxOnOff").Checked = true;
                Field<CheckBox>(analogPanel, "chkbxOnOff").Checked = false;
                Assert.Equal(new[] { 4.5, 0.0 }, written);
                valve.UpdateStateFromController(3);
                WaitUntil(() => Field<TextBox>(analogPanel, "txtOutputVoltageFromController").Text.StartsWith("3"));
            }
        }

        private class Device : IMotionAxis, ILaser, IReader
        {
            public readonly List<string> Calls = new List<string>();
            public double ActualPosition => 12.5;
            public double ActualVelocity => 0;
            public void RelativeMove(double d) { Calls.Add("Relative " + d); MotionCompleteEvent?.Invoke(new MotionCompleteEventArgs(Name, false)); }
            public void AbsoluteMove(double p) { Calls.Add("Absolute " + p); MotionCompleteEvent?.Invoke(new MotionCompleteEventArgs(Name, false)); }
            public void JogPositive() => Calls.Add("Jog+");
            public void JogNegative() => Calls.Add("Jog-");
            public void Stop() => Calls.Add("Stop");
            public void Home() { Calls.Add("Home"); HomeCompleteEvent?.Invoke(new MotionCompleteEventArgs(Name, false)); }
            public void SetCommandedVelocityPercent(double v) => Calls.Add("Velocity% " + v);
            public void SetCommandedVelocity(double v) => Calls.Add("Velocity " + v);
            public int MaxVelocity => 100;
            public double PositiveLimit { get; set; } = 100;
            public double NegativeLimit { get; set; } = -100;
            public bool InPositiveLimit => false;
            public bool InNegativeLimit => false;
            public string Name { get; set; } = "Device";
            public IController Controller => null;
            public string PositionUnits { get; set; } = "mm";
            public string VelocityUnits { get; set; } = "mm/s";
            public bool IsEnabled => true;
            public bool CheckObstructed { get; set; }
            public event MotionCompleteEventHandler HomeCompleteEvent;
            public event MotionCompleteEventHandler MotionCompleteEvent;
            public event EnhancedEventHandler ErrorEvent { add { } remove { } }
            public event MotionAxisParameterUpdateEventHandler MotionAxisParameterUpdateEvent { add { } remove { } }
            public event EnhancedEventHandler MotionAxisLimitEvent { add { } remove { } }

            public void TurnOnLaser() => Calls.Add("Laser on");
            public void TurnOffLaser() => Calls.Add("Laser off");
            public void GetStatus() => LaserStatusEvent?.Invoke(new EventParams(Name, "Enabled"));
            public double LaserPower { get; set; } = 40;
            public bool LaserSoftwareEnable { get; set; }
            public bool LaserHardwareEnabled => true;
            public string LaserPowerUnits => "%";
            public bool IsInitialized => true;
            public bool IsConnected => true;
            public bool IsAssistGasPressureTooLow => false;
            public event EnhancedEventHandler LaserStatusEvent;
            public event EnhancedEventHandler LaserErrorEvent { add { } remove { } }
            public event EnhancedEventHandler LaserInitializedEvent { add { } remove { } }
            public event UpdateLaserPowerEventHandlerDelegate UpdateLaserPowerEvent { add { } remove { } }
            public void Init() { }

            public void StartScan(int ms) { Calls.Add("Scan " + ms); ReaderEvent?.Invoke(new ReaderEventArgs("BOAT-42")); }
            public void StopScan() => Calls.Add("Stop scan");
            public event ReaderEventHandler ReaderEvent;
        }

        [Fact]
        public void AxisLaserAndReaderPanelsCommandTheirDevices()
        {
            var device = new Device();
            var axisPanel = new AxisManualControl();
            axisPanel.Init(device);
            var gas = Wire(1, "Gas");
            var laserPanel = new LaserManualControl();
            laserPanel.Init(device, new InputPoint(true, 1, "GasOK", "I:1", 0), gas);
            var readerPanel = new ReaderManualControl();
            readerPanel.Init(device, false, false);
            var messages = new List<string>();
            using (var form = Show(axisPanel))
            using (Dismiss(messages, form))
            {
                Field<NumericUpDown>(axisPanel, "numericUpDownMoveUnits").Value = 25;
                Field<Button>(axisPanel, "btnGoCommandMove").PerformClick();
                Field<Button>(axisPanel, "btnHome").PerformClick();
                Field<Button>(axisPanel, "btnStop").PerformClick();
                Assert.Equal(new[] { "Absolute 25", "Stop", "Home", "Stop" }, device.Calls);
                WaitUntil(() => messages.Count == 2);
            }
            device.Calls.Clear();
            using (var form = Show(laserPanel))
            {
                Assert.True(device.LaserSoftwareEnable);
                Field<StatusIndicator>(laserPanel, "_fireLaser").IndicatorButtonPressed = true;
                Field<StatusIndicator>(laserPanel, "_fireLaser").IndicatorButtonPressed = false;
                Field<StatusIndicator>(laserPanel, "_softwareEnable").IndicatorButtonPressed = false;
                Assert.Equal(new[] { "Laser on", "Laser off" }, device.Calls);
                Assert.False(device.LaserSoftwareEnable);
                Field<StatusIndicator>(laserPanel, "_gasOn").IndicatorButtonPressed = true;
                WaitUntil(() => gas.On && Field<StatusIndicator>(laserPanel, "_gasOn").ButtonLabelText == "ON");
                Assert.Equal("Enabled", Field<StatusIndicator>(laserPanel, "_status").ButtonLabelText);
            }
            device.Calls.Clear();
            using (var form = Show(readerPanel))
            {
                Field<Button>(readerPanel, "btnRFIDAutoScan").PerformClick();
                Assert.Equal(new[] { "Scan 1000" }, device.Calls);
                Assert.Contains("BOAT-42", Field<TextBox>(readerPanel, "richTextBoxRFID").Text);
            }
        }

        [Fact] // a move refused for an obstruction leaves no handlers behind: the next move opens one box
        public void RefusedMovesLeaveOneBoxPerGoodMove()
        {
            var device = new Device { CheckObstructed = true };
            var panel = new AxisManualControl();
            panel.Init(device);
            var messages = new List<string>();
            using (var form = Show(panel))
            using (Dismiss(messages, form))
            {
                Field<Button>(panel, "btnGoCommandMove").PerformClick();
                Field<Button>(panel, "btnHome").PerformClick();
                device.CheckObstructed = false;
                Field<Button>(panel, "btnGoCommandMove").PerformClick();
                Field<Button>(panel, "btnHome").PerformClick();
                Assert.Equal(new[] { "Error: Axis Obstruction", "Error: Axis Obstruction", "Motion Completed", "Home Completed" }, messages);
            }
        }

        [Fact]
        public void StateMachinePanelWedgeAndDataEntryDialog()
        {
            var manager = new LogixInterfaceTagManager();
            manager.Init("PLC", 20, new List<Tag>(), null);
            var tag = new Tag(1, "Count", 0, typeof(int));
            var machine = new StateMachineTagManager(manager) { CurrentTag = tag, WriteValue = 5 };
            var panel = new StateMachineManualControl();
            panel.Init(machine);
            using (var form = Show(panel))
            {
                Field<ComboBox>(panel, "comboBoxStates").SelectedItem = "Write";
                Field<Button>(panel, "btnStart").PerformClick();
                var steps = Field<ListBox>(panel, "lstboxSteps");
                WaitUntil(() => steps.Items.Contains(machine.Name + " Completed"));
                Assert.Equal("1", Field<TextBox>(panel, "txtCycleCount").Text);
            }

            var wedge = new KeyboardWedgeControl();
            using (var form = Show(wedge))
            {
                Kit.Invoke(wedge, "gpboxName_Enter", wedge, EventArgs.Empty);
                Assert.True(Field<TextBox>(wedge, "txtData").Focused);
            }

            using (var dialog = new DataEntryDialog("Lines", "How many?", 150, 100, 1))
            {
                dialog.Shown += (s, e) =>
                {
                    Field<NumericUpDown>(dialog, "numericUpDownData").Value = 42;
                    Field<Button>(dialog, "btnOK").PerformClick();
                };
                Assert.Equal(DialogResult.OK, dialog.ShowDialog());
                Assert.Equal(42, dialog.ResultData);
            }
        }
    }
}
