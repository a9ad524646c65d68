using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using MetroFramework;
using MetroFramework.Controls;

namespace ZalraRex
{
    public partial class ReaderManualControl : MetroUserControl
    {
        #region Private Data Members
        /// <summary>
        /// Set once by Init. Every button handler casts it to IRFIDReader or IRFIDWriter, so the
        /// reader passed in must implement whichever of those the visible buttons need, or the cast
        /// throws.
        /// </summary>
        private IReader _reader;       
        #endregion

        #region Public Methods

        public ReaderManualControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Resets the scan time to 1 second and the antenna range to 1..4. The longer overloads
        /// chain to this one first, then add or override settings, so a caller-supplied antenna
        /// range is always applied after this default.
        /// </summary>
        public void Init(IReader Reader)
        {
            _reader = Reader;
            pnlStatus.Text = Reader.Name;
            numericUpDownScanTime.NumericUpDownControl.Value = 1;
            bigButtonNumericEditAddress.NumericUpDownControl.Value = 1;
            bigButtonNumericEditAddress.NumericUpDownControl.Maximum = 4;
            bigButtonNumericEditAddress.NumericUpDownControl.Minimum = 1;
        }

        public void Init(IReader Reader, bool EnableWrite)
        {
            Init(Reader);
            btnWriteTest.Visible = EnableWrite;
            btnWriteBlnk.Visible = EnableWrite;
        }

        public void Init(IReader Reader, bool EnableWrite, bool EnableAddress)
        {
            Init(Reader, EnableWrite);
            bigButtonNumericEditAddress.Visible = EnableAddress;
            lblAddress.Visible = EnableAddress;
        }

        /// <summary>
        /// MaxAntenna is set before MinAntenna. A NumericUpDown clamps its value and other bound on
        /// each assignment, so a range lying wholly above the current minimum still works. Example:
        /// 5..8 raises the max to 8, then the min to 5, and the value moves from 1 to 5.
        /// </summary>
        public void Init(IReader Reader, bool EnableWrite, bool EnableAddress, int MinAntenna, int MaxAntenna)
        {
            Init(Reader, EnableWrite, EnableAddress);
            bigButtonNumericEditAddress.NumericUpDownControl.Maximum = MaxAntenna;
            bigButtonNumericEditAddress.NumericUpDownControl.Minimum = MinAntenna;
        }
        #endregion

        #region Properties

        public string AddressText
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
        #endregion

        #region Events
        ////////////////////////////////////////////////////////////////
        // Opts Call for the Manual Reader via Events handled below
        ////////////////////////////////////////////////////////////////
        private void _reader_BarcodeReaderEvent(ReaderEventArgs e)
        {
            // Runs on the reader's thread or the UI thread. The handler removes itself first, so
            // each Scan click gets at most one result. Another scan needs a new click to
            // resubscribe.
            try
            {   
                // remove the reader event
                // this prevent a data leak if _reader.StopScan() is called
                // over and over to prevent all events from firing if the
                // call to stop the scan doesn't work properly

                _reader.ReaderEvent -= new ReaderEventHandler(_reader_BarcodeReaderEvent);

                string displayString = string.Empty;
                // The checks go in order: error, no-read, tag list, then barcode. A non-null but
                // empty tag list leaves the string empty, so a blank line is appended.
                if (e.IsError)
                {
                    displayString = e.Error;
                }
                else if (e.NoRead)
                {
                    displayString = @"NOREAD";
                }
                else if (e.TagList != null)
                {
                    // show tag list
                    if (e.TagList.Count > 0)
                    {
                        displayString = string.Join(@",", e.TagList.ToArray());
                    }
                }
                else
                {
                    displayString = e.Barcode;
                }

                // Each UI update is queued separately with BeginInvoke. The scan button is
                // re-enabled before the data is shown, and the order of the queued calls is kept.
                if (InvokeRequired)
                {
                    // need to do BeginInvoke instead of Invoke so as not to chance a deadlock between the Log writing
                    // this Event which is running on a different thread

                    // renable the scan button
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        btnRFIDAutoScan.Enabled = true;
                    })); 

                    // display the data
                    if (e.IsError)
                    {
                        BeginInvoke(new MethodInvoker(() =>
                        {
                            MetroMessageBox.Show(this, displayString, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }));                       
                    }
                    else
                    {
                        BeginInvoke(new MethodInvoker(() =>
                        {
                            richTextBoxRFID.AppendText(displayString + Environment.NewLine);
                        }));                        
                    }
                }
                else
                {
                    // renable the scan button
                    btnRFIDAutoScan.Enabled = true;                    

                    // display the data
                    if (e.IsError)
                    {
                        MetroMessageBox.Show(this, displayString, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    else
                    {
                        richTextBoxRFID.AppendText(displayString + Environment.NewLine);
                    }
                }
            }
            catch (Exception ex)
            {
                // This can also run off the UI thread, and it shows the box without marshalling.
                MetroMessageBox.Show(this, @"Error: " + ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion

        #region RFID Buton Event Delegates

        private void btnRFIDAutoScan_Click(object sender, EventArgs e)
        {
            try
            {                
                // Subscribes before starting, so a result raised straight from StartScan is not
                // lost. Repeated clicks add duplicate handlers, and the next result unsubscribes
                // only one of them.
                _reader.ReaderEvent += new ReaderEventHandler(_reader_BarcodeReaderEvent);

                // The antenna is only set while the address editor is visible, which EnableAddress
                // controls.
                if(bigButtonNumericEditAddress.Visible)
                {
                    // set the selected channel/antenna
                    ((IRFIDReader)_reader).SetAntenna((int)bigButtonNumericEditAddress.NumericUpDownControl.Value);
                }

                // start the scan
                _reader.StartScan((int)numericUpDownScanTime.NumericUpDownControl.Value * 1000);

                // Disabled only after StartScan returns. If StartScan throws, the button stays
                // enabled, but the handler stays subscribed.
                btnRFIDAutoScan.Enabled = false;
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, @"Error: " + ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnRFIDStopScan_Click(object sender, EventArgs e)
        {
            try
            {
                // Removing a handler that was never added does nothing, so Stop is harmless
                // without a prior Scan.
                _reader.ReaderEvent -= new ReaderEventHandler(_reader_BarcodeReaderEvent);

                _reader.StopScan();

                btnRFIDAutoScan.Enabled = true;
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, @"Error: " + ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnWriteTest_Click(object sender, EventArgs e)
        {
            StartWrite(writer => writer.TestWrite());
        }

        /// <summary>
        /// Subscribes before the write, the same way as Scan. The write buttons are never disabled
        /// here, so the re-enable in the event handler has nothing to undo.
        /// </summary>
        private void StartWrite(Action<IRFIDWriter> write)
        {
            try
            {
                ((IRFIDWriter)_reader).WriteEvent -= new WriterEventHandler(ReaderManualControl_WriteEvent);
                ((IRFIDWriter)_reader).WriteEvent += new WriterEventHandler(ReaderManualControl_WriteEvent);

                if (bigButtonNumericEditAddress.Visible)
                {
                    // set the selected channel/antenna
                    ((IRFIDReader)_reader).SetAntenna((int)bigButtonNumericEditAddress.NumericUpDownControl.Value);
                }

                write((IRFIDWriter)_reader);
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, @"Error: " + ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void ReaderManualControl_WriteEvent(WriteEventArgs e)
        {
            try
            {
                // remove the reader event
                // this prevent a data leak if _reader.StopScan() is called
                // over and over to prevent all events from firing if the
                // call to stop the scan doesn't work properly

                ((IRFIDWriter)_reader).WriteEvent -= new WriterEventHandler(ReaderManualControl_WriteEvent);

                string displayString = string.Empty;
                if (e.IsError)
                {
                    displayString = e.Error;
                }
                else 
                {
                    displayString = e.Response;
                }

                // The cross-thread path re-enables the write buttons. The same-thread path
                // re-enables the scan button instead.
                if (InvokeRequired)
                {
                    // need to do BeginInvoke instead of Invoke so as not to chance a deadlock between the Log writing
                    // this Event which is running on a different thread

                    // renable the buttons
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        btnWriteTest.Enabled = true;
                        btnWriteBlnk.Enabled = true;
                    }));

                    // display the data
                    if (e.IsError)
                    {
                        BeginInvoke(new MethodInvoker(() =>
                        {
                            MetroMessageBox.Show(this, displayString, @"Error");
                        }));
                    }
                    else
                    {
                        BeginInvoke(new MethodInvoker(() =>
                        {
                            richTextBoxRFID.AppendText(displayString + Environment.NewLine);
                        }));
                    }
                }
                else
                {
                    // renable the scan button
                    btnRFIDAutoScan.Enabled = true;

                    // display the data
                    if (e.IsError)
                    {
                        MetroMessageBox.Show(this, displayString, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    else
                    {
                        richTextBoxRFID.AppendText(displayString + Environment.NewLine);
                    }
                }
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, @"Error: " + ex.Message, @"Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void btnWriteBlnk_Click(object sender, EventArgs e)
        {
            StartWrite(writer => writer.WriteBlank());
        }

        #endregion
    }
}
