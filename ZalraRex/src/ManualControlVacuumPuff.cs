/*
 * Provides a panel for manually driving one vacuum-and-puff unit. Init binds the panel to an
 * IVacuumAndPuff and adds status indicators. The button handlers then start a vacuum, a puff, or a
 * vacuum followed by a puff, according to the radio buttons, check boxes and millisecond boxes. A
 * completion handler is subscribed for a start only when its matching "Display ... Complete" box
 * is ticked, and each handler unsubscribes itself after it fires. Exceptions from the unit are
 * shown in a message box instead of propagating. Init must run before any click, because every
 * handler dereferences _vacAndPuff.
 */
using MetroFramework;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class ManualControlVacuumPuff : UserControl
    {

        private IVacuumAndPuff _vacAndPuff;

        public ManualControlVacuumPuff()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Stores the unit for the click handlers, titles the outer group box with the unit's name,
        /// and adds one StatusIndicator each for the vacuum input, the vacuum output and the puffer
        /// output.
        /// </summary>
        public void Init(IVacuumAndPuff VacuumAndPuff)
        {
            _vacAndPuff = VacuumAndPuff;
            gpBoxVacuumAndPuff.Text = VacuumAndPuff.Name;

            gpBoxStatus.Controls.Add(new StatusIndicator(VacuumAndPuff.VacuumInput));
            gpBoxStatus.Controls.Add(new StatusIndicator(VacuumAndPuff.VacuumOutput));
            gpBoxStatus.Controls.Add(new StatusIndicator(VacuumAndPuff.Puffer.PuffOutput));
        }

        private void btnStartVacuum_Click(object sender, EventArgs e)
        {
            // Both handlers are removed before any are added, so repeated starts never stack
            // duplicate subscriptions that would show the message more than once; removing a
            // delegate that is not subscribed has no effect.
            _vacAndPuff.VacuumCompleteEvent -= _vacAndPuff_VacuumCompleteEvent;
            _vacAndPuff.Puffer.PufferEvent -= Puffer_PufferEvent;

            try
            {
                //add event handler for vacuum only complete
                if (chkbxVacuumComplete.Checked)
                {
                    _vacAndPuff.VacuumCompleteEvent += _vacAndPuff_VacuumCompleteEvent;
                }

                if (checkBoxPuffAfterVacuum.Checked)
                {
                    //add event handler for puff
                    if (chkbxPuffComplete.Checked)
                    {
                        _vacAndPuff.Puffer.PufferEvent += Puffer_PufferEvent;
                    }

                    // A timed vacuum passes the vacuum time and then the puff time, while "until
                    // shut off" passes only the puff time. Both boxes are bounded 10 to 120000, so
                    // the int cast cannot overflow; with the default values, 300 and 300 are sent.
                    if (radioButtonTimedVac.Checked)
                    {
                        _vacAndPuff.StartVacuumThenPuff((int)numericUpDownVacuumTime.Value, (int)numericUpDownPuffTime.Value);
                    }
                    else
                    {
                        _vacAndPuff.StartVacuumThenPuff((int)numericUpDownPuffTime.Value);
                    }
                }
                else
                {
                    if (radioButtonTimedVac.Checked)
                    {
                        _vacAndPuff.StartVacuum((int)numericUpDownVacuumTime.Value);
                    }
                    else
                    {
                        _vacAndPuff.StartVacuum();
                    }
                }
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Unsubscribes first so that one start gives one message. BeginInvoke posts the modal box
        /// to the control's UI thread and returns at once, so the code raising the event is not
        /// held up by the dialog.
        /// </summary>
        private void Puffer_PufferEvent(IEventArgs e)
        {
            _vacAndPuff.Puffer.PufferEvent -= Puffer_PufferEvent;
            this.BeginInvoke((MethodInvoker)delegate {
                MetroMessageBox.Show(this, e.Description + (e.IsError ? " Failed" : " Completed") + " for " + e.Sender, (e.IsError ? "Error" : "Success"), MessageBoxButtons.OK, e.IsError ? MessageBoxIcon.Error : MessageBoxIcon.Warning);
            });
        }

        private void _vacAndPuff_VacuumCompleteEvent(IEventArgs e)
        {
            _vacAndPuff.VacuumCompleteEvent -= _vacAndPuff_VacuumCompleteEvent;
            this.BeginInvoke((MethodInvoker)delegate {
                MetroMessageBox.Show(this, e.Description + (e.IsError ? " Failed" : " Completed") + " for " + e.Sender, (e.IsError ? "Error" : "Success"), MessageBoxButtons.OK, e.IsError ? MessageBoxIcon.Error : MessageBoxIcon.Warning);
            });
        }

        /// <summary>
        /// Only the vacuum-complete handler is dropped here; a puff handler subscribed by an
        /// earlier start stays attached.
        /// </summary>
        private void btnStopVacuum_Click(object sender, EventArgs e)
        {
            try
            {
                _vacAndPuff.VacuumCompleteEvent -= _vacAndPuff_VacuumCompleteEvent;
                _vacAndPuff.StopVacuum();
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Clears both handlers, as a start does, then reattaches only the puff handler, so a
        /// standalone puff never reports a vacuum completion.
        /// </summary>
        private void btnPuff_Click(object sender, EventArgs e)
        {
            _vacAndPuff.VacuumCompleteEvent -= _vacAndPuff_VacuumCompleteEvent;
            _vacAndPuff.Puffer.PufferEvent -= Puffer_PufferEvent;
            try
            {
                if (chkbxPuffComplete.Checked)
                {
                    _vacAndPuff.Puffer.PufferEvent += Puffer_PufferEvent;
                }

                _vacAndPuff.Puffer.StartPuff((int)numericUpDownPuffTime.Value);
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
