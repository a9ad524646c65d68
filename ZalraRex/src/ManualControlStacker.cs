#region Using Directives

using System;
using System.Windows.Forms;

#endregion

namespace ZalraRex
{
    public partial class ManualControlStacker : UserControl
    {
        /// <summary>
        /// Set by Init; every button handler dereferences it.
        /// </summary>
        private IStacker _stacker;   // stacker instance

        public ManualControlStacker()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Call once; each call adds another set of six indicators to groupBoxStatus.
        /// </summary>
        public void Init(IStacker Stacker)
        {
            //... Initialize the stacker
            _stacker = Stacker;
            // The group box takes the stacker's name as its caption.
            groupBoxStacker.Text = Stacker.Name;

            //... Populate the status boxes
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerEmptyInput));
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerOverTravelInput));
            // The false argument is passed for each output point but not for inputs.
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerMoveUpOutput, false));
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerMoveDownOutput, false));
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerMoveSlowOutput, false));
            groupBoxStatus.Controls.Add(new StatusIndicator(_stacker.StackerDirectionClockWiseOutput, false));
        }
        
        /// <summary>
        /// Adds an additional input to the stacker user control interface
        /// </summary>
        /// <param name="Input"></param>
        public void AddInput(InputPoint Input)
        {
            // Appended after the six standard indicators, in call order.
            groupBoxStatus.Controls.Add(new StatusIndicator(Input));
        }

        // STACKER: Move to next button is pressed
        private void btnMoveUpNext_Click(object sender, EventArgs e)
        {
            //... Register event handler for determining if the move is complete
            //    Only do this if the user interface should display complete status
            if (chkbxMotionComplete.Checked == true)
                _stacker.StateMachineCompleteEvent += new EnhancedEventHandler(_stacker_StateMachineCompleteEvent);

            // The handler must already be attached when the move starts, or a fast completion
            // could be missed.
            _stacker.MoveUpNext();
        }

        // STACKER: State machine is complete event handler
        private void _stacker_StateMachineCompleteEvent(IEventArgs e)
        {
            // Detaching makes the handler one-shot. Each click with the box ticked adds one more
            // subscription, and one event removes only one of them, so later events still show
            // dialogs.
            _stacker.StateMachineCompleteEvent -= _stacker_StateMachineCompleteEvent;

            try
            {
                // The completion can arrive off the UI thread; BeginInvoke throws if the control
                // has no handle, and that exception is caught here.
                this.BeginInvoke(new MethodInvoker(() =>
                {
                    //... Display the outcome of the state machine
                    MetroFramework.MetroMessageBox.Show(this, "Stacker " + e.Description, e.IsError ? "Error" : "Complete", MessageBoxButtons.OK, e.IsError ? MessageBoxIcon.Error : MessageBoxIcon.Exclamation);
                }));
            }
            catch (Exception ex)
            {
            }
        }

        private void btnMoveDownNext_Click(object sender, EventArgs e)
        {
            //... Register event handler for determining if the move is complete
            //    Only do this if the user interface should display complete status
            if (chkbxMotionComplete.Checked == true)
                _stacker.StateMachineCompleteEvent += new EnhancedEventHandler(_stacker_StateMachineCompleteEvent);

            _stacker.MoveDownNext();
        }

        private void btnOverTravel_Click(object sender, EventArgs e)
        {
            //... Register event handler for determining if the move is complete
            //    Only do this if the user interface should display complete status
            if (chkbxMotionComplete.Checked == true)
                _stacker.StateMachineCompleteEvent += new EnhancedEventHandler(_stacker_StateMachineCompleteEvent);

            _stacker.MoveToOverTravel();
        }

        private void btnEmpty_Click(object sender, EventArgs e)
        {
            //... Register event handler for determining if the move is complete
            //    Only do this if the user interface should display complete status
            if (chkbxMotionComplete.Checked == true)
                _stacker.StateMachineCompleteEvent += new EnhancedEventHandler(_stacker_StateMachineCompleteEvent);

            _stacker.MoveToEmpty();
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            //... Register event handler for determining if the move is complete
            //    Only do this if the user interface should display complete status
            if (chkbxMotionComplete.Checked == true)
                _stacker.StateMachineCompleteEvent += new EnhancedEventHandler(_stacker_StateMachineCompleteEvent);

            // Stop goes through the same completion path, so it can report its outcome too.
            _stacker.Stop();
        }

        /// <summary>
        /// Both radio buttons share this handler, so one switch fires it twice; each call sets the
        /// speed from radioButtonFast.
        /// </summary>
        private void radioButtonStackerSpeed_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                _stacker.MoveSpeed = radioButtonFast.Checked ? StateMachineStacker.Speeds.FAST : StateMachineStacker.Speeds.SLOW;
            }
            catch (Exception ex)
            {
                MetroFramework.MetroMessageBox.Show(this, "Error : " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
     }
}
