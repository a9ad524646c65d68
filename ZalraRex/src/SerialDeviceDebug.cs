/*
 * A debug panel for a single device connection. Init must run first, because every handler
 * dereferences _deviceConnection. It fills the command list from the connection, routes device
 * responses into the terminal text box on the UI thread, and sends either a selected command or
 * the last typed terminal line. The checkbox adds or removes the raw-traffic feed on the same text
 * box.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using MetroFramework;

namespace ZalraRex
{
    public partial class SerialDeviceDebug : UserControl
    {
        private IDeviceConnectionDebug _deviceConnection;
        private int _terminalLine;

        public SerialDeviceDebug()
        {
            InitializeComponent();
        }

        public void Init(IDeviceConnectionDebug SerialDevice)
        {
            _deviceConnection = SerialDevice;
            _deviceConnection.ResponseEvent += _deviceConnection_ResponseEvent;
            lblComPort.Text = SerialDevice.Connection.ConnectionName;
            // The listener is keyed by the connection's name and starts at the Error trace level.
            debugLoggerControlSerialDevice.SetupTraceListener(SerialDevice.Connection.Name, TraceLevel.Error);
            // Prefixes the designer's "Terminal" text, so a device named X shows "X Terminal".
            lblTerminalName.Text = SerialDevice.Name + " " + lblTerminalName.Text;

            foreach (string command in SerialDevice.Connection.Commands)
            {
                AddCommand(command);
            }
        }

        public void AddCommand(string Command)
        {
            cmbCommands.Items.Add(Command);
        }

        /// <summary>
        /// Items added as Enum values take the RunCommand path when Run is clicked.
        /// </summary>
        public void AddCommand(Enum Command)
        {
            cmbCommands.Items.Add(Command);
        }

        public void AddCommands(string[] Commands)
        {
            foreach (string command in Commands)
            {
                cmbCommands.Items.Add(command);
            }
        }

        /// <summary>
        /// KeyDown fires before the newline is inserted, so the last line is the one just typed. An
        /// empty box has no lines, the index becomes -1, and the exception is shown in the message
        /// box.
        /// </summary>
        private void txtTerminal_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                try
                {
                    _deviceConnection.Connection.SendTerminalCommand(txtDeviceTerminal.Lines[txtDeviceTerminal.Lines.Length - 1]);
                }
                catch (Exception ex)
                {
                    MetroMessageBox.Show(this, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else if (e.KeyCode == Keys.Delete)
            {
                _terminalLine = 0;
            }
        }

        private void _serialDevice_DataReceivedEvent(IEventArgs e)
        {
            if (InvokeRequired)
            {
                // BeginInvoke queues this same method on the UI thread without blocking the thread
                // that raised the event.
                BeginInvoke(new MethodInvoker(() => _serialDevice_DataReceivedEvent(e)));
            }
            else
            {
                txtDeviceTerminal.AppendText(">" + e.Description + Environment.NewLine);
                _terminalLine += 2;
            }
        }

        private void _deviceConnection_ResponseEvent(IEventArgs e)
        {
            if (InvokeRequired)
            {
                // Marshalled the same way as raw traffic; both kinds share the ">" prefix in the
                // terminal.
                BeginInvoke(new MethodInvoker(() => _deviceConnection_ResponseEvent(e)));
            }
            else
            {
                txtDeviceTerminal.AppendText(">" + e.Description + Environment.NewLine);
                _terminalLine += 2;
            }
        }

        private void btnRunProgram_Click(object sender, EventArgs e)
        {
            try
            {
                // Commands added as strings through AddCommand(string) or Init are the
                // connection's own, so they are sent on it with their parameters; any other
                // item is run as the device's Enum command.
                if (cmbCommands.SelectedItem is string)
                    _deviceConnection.Connection.SendTerminalCommand((cmbCommands.SelectedItem + " " + txtParams.Text).Trim());
                else
                    _deviceConnection.RunCommand((Enum)cmbCommands.SelectedItem, txtParams.Text);
            }
            catch (Exception ex)
            {
                // Send failures, including a cast failure for an unexpected item type, end up here
                // instead of propagating.
                MetroMessageBox.Show(this, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Each change of the checkbox state adds or removes exactly one subscription, so toggling
        /// it does not stack handlers.
        /// </summary>
        private void chkbxShowTerminalTraffic_CheckedChanged(object sender, EventArgs e)
        {
            if (chkbxShowTerminalTraffic.Checked)
            {
                _deviceConnection.Connection.DataReceivedEvent += _serialDevice_DataReceivedEvent;
            }
            else
            {
                _deviceConnection.Connection.DataReceivedEvent -= _serialDevice_DataReceivedEvent;
            }
        }
    }
}
