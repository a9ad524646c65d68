/*
 * Displays trace entries in a text box, filtered by device name and trace level, and can also
 * write them to a log file. SetupTraceListener must be called first. It creates a
 * DebugTraceListener with this control, adds it to Trace.Listeners and seeds the device list with
 * the listener's name. Log, Designation, the device methods and the level handlers all dereference
 * _trace or _devices. Entries arrive through the Log setter, which matches their device, raises
 * DebugLoggerNewDataEvent and passes them to LogDebugWindow on the UI thread.
 */
using MetroFramework.Controls;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class DebugLoggerControl : MetroUserControl, IDebug
    {
        private DebugTraceListener _trace;
        /// <summary>
        /// Limit on lines kept in the text box before the oldest is trimmed. It defaults to 1000
        /// and can be changed through NumberOfLinesInLog or the Set Line Count menu.
        /// </summary>
        private int _linesOfLogging;
        private ItemList<string> _devices;
        /// <summary>
        /// When true, LogDebugWindow writes every entry both to the screen and to the file,
        /// whatever the To File box says.
        /// </summary>
        private bool _logToFileAndScreen = false;

        public event DebugLoggerNewDataEventHandler DebugLoggerNewDataEvent;
      
        public DebugLoggerControl()
        {
            InitializeComponent();
            _linesOfLogging = 1000;
        }
        
        /// <summary>
        /// register the Logging control with trace
        /// </summary>
        public void SetupTraceListener(string DebugName, TraceLevel InitialLevel, bool ToFile)
        {
            SetupTraceListener(DebugName, InitialLevel);
            // Applied after the level is set. It only decides where LogDebugWindow writes, not
            // what gets through.
            cbLogToFile.Checked = ToFile;
        }

        public void SetupTraceListener(string DebugName, TraceLevel InitialLevel)
        {
            SetupTraceListener(DebugName);
            _trace.CurrentLevel = InitialLevel;
            // Checking a radio button raises Logging_CheckedChanged, which writes the same level
            // back to _trace, so the buttons and the listener stay in step.
            if (_trace.CurrentLevel == TraceLevel.Off)
            {
                rbOff.Checked = true;
            }
            else if (_trace.CurrentLevel == TraceLevel.Error)
            {
                rbError.Checked = true;
            }
            else if (_trace.CurrentLevel == TraceLevel.Warning)
            {
                rbWarning.Checked = true;
            }
            else if (_trace.CurrentLevel == TraceLevel.Info)
            {
                rbInfo.Checked = true;
            }
            else if (_trace.CurrentLevel == TraceLevel.Verbose)
            {
                rbVerbose.Checked = true;
            }
        }


        public void SetupTraceListener(string DebugName)
        {
            // Trace.Listeners is process-wide, and each call adds another listener and replaces
            // _devices.
            _trace = new DebugTraceListener(this, DebugName);
            Trace.Listeners.Add(_trace);
            lblName.Text = DebugName;
            panelLoggingLevel.Visible = true;

            // The listener's own name is always the first device, so its entries are shown.
            // AddExtraDevices lets this control also show entries tagged with other names.
            _devices = new ItemList<string>();
            _devices.Add(_trace.Name);
         
        }

        public int NumberOfLinesInLog
        {
            get { return _linesOfLogging; }
            set { _linesOfLogging = value; }
        }

        public void AddExtraDevices(string device)
        {
            _devices.Add(device);
        }

        public void ClearExtraDevices()
        {
            // The listener name is re-added after clearing so the control keeps showing its own
            // entries.
            _devices.Clear();
            _devices.Add(_trace.Name);
        }

        public void RemoveDevice(string Name)
        {
            _devices.Remove(Name);
        }

        public TraceEntry Log
        {
            set
            {
                try
                {
                    foreach (string d in _devices)
                    {
                        // Matching is case-insensitive under the current culture. A name listed
                        // twice raises the event and logs the entry twice.
                        if (d.Equals(value.Device, StringComparison.CurrentCultureIgnoreCase))
                        {
                            // pass stuff to the form
                            if (DebugLoggerNewDataEvent != null)
                            {
                                DebugLoggerNewDataEvent(value.Message);
                            }

                            // Log may be set from any thread. BeginInvoke queues LogDebugWindow on
                            // the UI thread without waiting, while the event above runs on the
                            // caller's thread.
                            if (this.InvokeRequired)
                                this.BeginInvoke(new LogDebugWindowDelegate(LogDebugWindow), new object[] { value });
                            else
                                LogDebugWindow(value);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // Failures are swallowed so logging never throws back into the code that
                    // traced.
                    try
                    {
                        Console.WriteLine(ex.StackTrace);
                    }
                    catch { }
                }
            }
        }

        public bool ShowLoggingLevelSelection
        {
            get { return panelLoggingLevel.Visible; }
            set { panelLoggingLevel.Visible = value; }
        }

        public string  Designation
        {
            get { return _trace.Name; }
        }

        public bool ShowAllTraceInfo
        {
            get { return cbShowAllTraceInfo.Checked; }
            set { cbShowAllTraceInfo.Checked = value; }
        }

        public bool LogToFileAndScreen
        {
            get { return _logToFileAndScreen; }
            set { _logToFileAndScreen = value; }
        }

        #region "Event Handlers"

        private void Logging_CheckedChanged(object sender, EventArgs e)
        {
            // Fires for the button being unchecked as well as the one being checked. The first
            // checked button wins, and the level is unchanged if none is checked at that moment.
            if (rbOff.Checked == true)
            {
                _trace.CurrentLevel = TraceLevel.Off;
            }
            else if (rbError.Checked == true)
            {
                _trace.CurrentLevel = TraceLevel.Error;
            }
            else if (rbWarning.Checked == true)
            {
                _trace.CurrentLevel = TraceLevel.Warning;
            }
            else if (rbInfo.Checked == true)
            {
                _trace.CurrentLevel = TraceLevel.Info;
            }
            else if (rbVerbose.Checked == true)
            {
                _trace.CurrentLevel = TraceLevel.Verbose;
            }
        }

        private void LogDebugWindow(TraceEntry trace)
        {
            try
            {
                string msg = trace.Message;
                if (cbShowAllTraceInfo.Checked)
                {
                    // Show All Trace Info replaces the bare message with the entry's full ToString
                    // form.
                    msg = trace.ToString();
                }

                if (msg != string.Empty)
                {
                    // The screen is skipped only when To File is checked and LogToFileAndScreen is
                    // false.
                    if (!cbLogToFile.Checked || _logToFileAndScreen)
                    {
                        // Trims one line per entry. With a limit of 1000, a box holding 1001 lines
                        // drops the text up to the first '\n' (down to 1000), then the append
                        // brings it back to 1001. remIdx guards single-line text.
                        int remIdx = txtStatusLog.Text.IndexOf('\n');
                        if (txtStatusLog.Lines.Length > _linesOfLogging && remIdx > -1)
                        {
                            txtStatusLog.Text = txtStatusLog.Text.Substring(remIdx + 1);
                        }

                        // The newline is prepended, so the first line of an empty box stays blank.
                        txtStatusLog.AppendText(Environment.NewLine + msg);
                    }

                    // log to file if file logging, or if it is an error
                    if ((cbLogToFile.Checked == true || trace.EntryLevel == TraceLevel.Error) || _logToFileAndScreen)
                    {
                        try
                        {
                            // Errors reach the file even with To File unchecked. File failures are
                            // ignored so display still completes.
                            Logger.Write(_trace.Name + " ", trace.ToString(), true);
                        }
                        catch { }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Console.WriteLine(ex.StackTrace);
            }
        }


        #endregion

        /// <summary>
        /// CLEAR
        /// </summary>
        private void clearToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Only empties the text box; file output is untouched.
            this.txtStatusLog.Clear();
        }

        /// <summary>
        /// COPY
        /// </summary>
        private void copyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            txtStatusLog.Copy();
        }

        /// <summary>
        /// CUT
        /// </summary>
        private void cutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            txtStatusLog.Cut();
        }

        /// <summary>
        /// Set Line Count
        /// </summary>
        private void setLineCountToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The dialog starts at the current limit, and the result is cast to int and applied
            // only on OK.
            using (var dialog = new DataEntryDialog("Set Line Count", "Lines kept on screen", _linesOfLogging, int.MaxValue, 1))
                if (dialog.ShowDialog(this) == DialogResult.OK) _linesOfLogging = (int)dialog.ResultData;
        }
           /// <summary>
        /// SELECT ALL
        /// </summary>
        private void selectAlltoolStripMenuItem_Click(object sender, EventArgs e)
        {
            txtStatusLog.SelectAll();
        }

        private void lblName_Click(object sender, EventArgs e)
        {

        }
    }
}
