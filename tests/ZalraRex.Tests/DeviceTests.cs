using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;
using static ZalraRex.Tests.Kit;

namespace ZalraRex.Tests
{
    /// <summary>Serial device, its debug panel, socket client and connection list; single stepping; keyboard button.</summary>
    public class DeviceTests
    {
        private class Scale : SerialDevice
        {
            public readonly List<string> Weights = new List<string>();
            public Scale(bool init, string sot = "", string eot = "\r")
            {
                _name = "Scale";
                _port = new SerialPort("/dev/null-scale");
                _receiveSOT = sot;
                _receiveEOT = eot;
                if (init) Init(10, 1000);
            }
            protected override void ProcessData(bool complete, string data, string command) => Weights.Add(data);
        }

        [Fact]
        public void SerialDeviceFramesMessagesAndReportsPortFailures()
        {
            Assert.Throws<TraceException>(() => new Scale(false).Connect());
            var scale = new Scale(true);
            var received = new List<string>();
            scale.DataReceivedEvent += e => received.Add(e.Description);
            Field<System.Text.StringBuilder>(scale, "_recievedB").Append("12.5\r13.0\r1");
            Kit.Invoke(scale, "ReadData");
            Assert.Equal(new[] { "12.5", "13.0" }, scale.Weights);
            Assert.Equal(scale.Weights, received);
            Assert.Equal("1", Field<System.Text.StringBuilder>(scale, "_recievedB").ToString());
            var framed = new Scale(true, "<", "\r\n");
            Field<System.Text.StringBuilder>(framed, "_recievedB").Append("<14.5\r\n");
            var read = System.Threading.Tasks.Task.Run(() => Kit.Invoke(framed, "ReadData"));
            WaitUntil(() => read.IsCompleted);
            Assert.Equal(new[] { "14.5" }, framed.Weights);

            var error = Assert.Throws<TraceException>(() => scale.SendTerminalCommand("W"));
            Assert.Contains("Communication Failure sending data to Scale", error.Message);
            Assert.ThrowsAny<Exception>(() => scale.Connect());
        }

        /// <summary>A caller's link: what is sent comes back as received data.</summary>
        private class LoopbackLink : ByteStreamConnection
        {
            public LoopbackLink() : base("Loop", "\r") { }
            public override void Send(string data) => OnDataReceived(data.ToUpper());
            public override bool Connect() => _isConnected = true;
            public override void Disconnect() => _isConnected = false;
            public override string ConnectionName => "loop:1";
        }

        private enum Program { Home }

        private class Drive : IDeviceConnectionDebug
        {
            public string Name => "Drive";
            public IByteStreamConnection Connection { get; } = new LoopbackLink();
            public event EnhancedEventHandler ResponseEvent;
            public void RunCommand(Enum command, string parameters) => ResponseEvent?.Invoke(new EventParams(Name, command + " " + parameters + " done"));
        }

        [Fact]
        public void SerialDeviceDebugTerminalShowsTrafficAndRunsPrograms()
        {
            var drive = new Drive();
            drive.Connection.AddCommand("STATUS");
            var debug = new SerialDeviceDebug();
            debug.Init(drive);
            debug.AddCommand(Program.Home);
            using (var form = Show(debug))
            {
                Assert.Equal("loop:1", Field<Label>(debug, "lblComPort").Text);
                Field<CheckBox>(debug, "chkbxShowTerminalTraffic").Checked = true;
                var terminal = Field<TextBox>(debug, "txtDeviceTerminal");
                terminal.AppendText("status");
                Kit.Invoke(debug, "txtTerminal_KeyDown", terminal, new KeyEventArgs(Keys.Return));
                var combo = Field<ComboBox>(debug, "cmbCommands");
                combo.SelectedItem = Program.Home;
                Field<TextBox>(debug, "txtParams").Text = "fast";
                Field<Button>(debug, "btnRunProgram").PerformClick();
                Assert.Equal(new[] { "status>STATUS", ">Home fast done", "" }, terminal.Lines);
                Assert.Equal(new object[] { "STATUS", Program.Home }, combo.Items.Cast<object>());
                combo.SelectedItem = "STATUS";   // the connection's own command is sent on it
                var boxes = new List<string>();
                using (PanelTests.Dismiss(boxes, form))
                    Field<Button>(debug, "btnRunProgram").PerformClick();
                Assert.Equal(new[] { "status>STATUS", ">Home fast done", ">STATUS FAST", "" }, terminal.Lines);
                Assert.Empty(boxes);
            }
        }

        [Fact]
        public void SocketClientExchangesLinesWithAServer()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var client = new SocketClient("Reader", AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            var connected = new ConcurrentQueue<bool>();
            client.ConnectedEvent += connected.Enqueue;
            client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
            using (var server = listener.AcceptTcpClient())
            {
                var stream = server.GetStream();
                stream.Write(new byte[] { (byte)'A', 13, (byte)' ', (byte)'B', 13 }, 0, 5);
                Assert.Equal("A", client.ReceiveMessageQueue.Consume());
                Assert.Equal("B", client.ReceiveMessageQueue.Consume());
                client.SendMessage("PING");
                client.SendMessage("PONG");
                var buffer = new byte[8];
                int read = 0;
                server.ReceiveTimeout = 2000;
                while (read < 8) read += stream.Read(buffer, read, 8 - read);
                Assert.Equal("PINGPONG", System.Text.Encoding.ASCII.GetString(buffer));
            }
            WaitUntil(() => connected.Count == 2);
            Assert.Equal(new[] { true, false }, connected);
            Assert.False(client.IsConnected());
            listener.Stop();
            Assert.Throws<TraceException>(() => client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port));
        }

        private class Link : IConnectable
        {
            public string Name { get; set; }
            public string ConnectionInfo => "127.0.0.1";
            public bool Fails;
            public bool IsConnected { get; set; }
            public int Connects;
            public void Connect() { Connects++; if (Fails) throw new Exception("refused"); IsConnected = true; }
            public void Disconnect() => IsConnected = false;
        }

        [Fact]
        public void ConnectionsConnectEachAndReportFailures()
        {
            var plc = new Link { Name = "PLC" };
            var scanner = new Link { Name = "Scanner", Fails = true };
            var connections = new Connections(0, 0, 0);
            connections.AddConnection(plc);
            connections.AddConnection(scanner);
            var done = new ConcurrentQueue<IEventArgs>();
            connections.ConnectionCompleteEvent += done.Enqueue;

            connections.ConnectAll();
            WaitUntil(() => done.Count == 1);
            Assert.True(done.Single().IsError);
            Assert.Equal("refused Scanner 127.0.0.1" + Environment.NewLine, done.Single().Description);
            Assert.False(connections.AllConnected);

            scanner.Fails = false;
            connections.ReconnectAll();
            WaitUntil(() => done.Count == 2);
            Assert.True(connections.AllConnected);
            Assert.Equal(1, plc.Connects);

            connections.DisconnectAll();
            WaitUntil(() => done.Count == 3);
            Assert.False(plc.IsConnected || scanner.IsConnected);
        }

        private class SteppedMachine : StateMachine
        {
            public readonly List<string> Ran = new List<string>();
            public SteppedMachine() { _name = "Stepped"; _timeoutMS = 1000; }
            protected override void Cleanup() { }
            public override void StartSingleStepping(string state)
            {
                _singleStepping = true;
                StartSMTask(_ => CallStateMachine(Steps, true));
            }
            private IEnumerable<WaitFor> Steps()
            {
                foreach (var name in new[] { "Clamp", "Weld" })
                    yield return (ref string error, ref bool skip) => { Ran.Add(name); SetMRE(); return name; };
            }
        }

        [Fact]
        public void SingleSteppingRunsOneStateAPress()
        {
            var machine = new SteppedMachine();
            var done = new ConcurrentQueue<IEventArgs>();
            machine.StateMachineCompleteEvent += done.Enqueue;
            machine.StartSingleStepping(null);
            WaitUntil(() => machine.IsBusy);
            System.Threading.Thread.Sleep(100);
            Assert.Empty(machine.Ran);
            machine.SingleStep();
            WaitUntil(() => machine.Ran.Count == 1);
            System.Threading.Thread.Sleep(100);
            Assert.Single(machine.Ran);
            machine.SingleStep();
            WaitUntil(() => done.Count == 1);
            Assert.Equal(new[] { "Clamp", "Weld" }, machine.Ran);
            Assert.Equal("Stepped Completed", done.Single().Description);
        }

        [Fact]
        public void KeyboardButtonOpensTheKeyboardAndKeepsTheFieldFocused()
        {
            var field = new TextBox();
            var button = new OnScreenKeyboardButton { FocusControl = field, Dock = DockStyle.Bottom };
            using (var form = new Form())
            {
                form.Controls.Add(field);
                form.Controls.Add(button);
                button.SetParentForm(form);
                form.Show();
                Field<Button>(button, "btnOnScreenKeyboard").PerformClick();
                var keyboard = Field<OnScreenKeyboardForm>(button, "oskf");
                Assert.True(keyboard.Visible);
                Assert.Same(form, keyboard.Owner);
                button.CloseKeyboard();
                Assert.False(keyboard.Visible);
            }
        }
    }
}
