/*
 * Runs a stepping state machine from a WinForms panel, either for a set number of cycles through
 * the chosen state or step by step. Init must be called first: it stores the machine and fills the
 * combo box with its state names. Start resets the count and calls StartCycle, which subscribes to
 * the machine's events and runs one cycle. The completion handler unsubscribes, counts the cycle,
 * then on the UI thread logs the result and starts the next cycle until the Cycles value is
 * reached. Every list and text update goes through BeginInvoke, so events raised on another thread
 * still update the UI correctly.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Controls;
using MetroFramework;
using LogixInterfaceDotNet;

namespace ZalraRex
{
    public partial class StateMachineManualControl : UserControl
    {
        /// <summary>
        /// Set only by Init, and every click handler uses it, so pressing a button before Init
        /// throws a NullReferenceException.
        /// </summary>
        private ISteppingStateMachine _sm;
        /// <summary>
        /// Only btnStart_Click resets this, so cycles that follow single stepping add to the
        /// previous total.
        /// </summary>
        private int _cycleCount;

        private GroupBox groupBoxState;
        private GroupBox groupBoxCycle;
        private Label label3;
        private TextBox txtCycleCount;
        private Label label2;
        private NumericUpDown numericUpDownCycles;
        private Button btnStart;
        private GroupBox groupBoxStep;
        private Button btnStartStep;
        private Button btnStep;
        private Label label1;
        private Label label4;
        private ComboBox comboBoxStates;
        private Panel panel1;
        private ListBox lstboxSteps;
        private CheckBox checkBoxClearSteps;
        private System.ComponentModel.IContainer components = null;

        public StateMachineManualControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// State Machine must be initialized first
        /// </summary>
        public void Init(ISteppingStateMachine SM)
        {
            _sm = SM;
            // With the DropDownList style, binding a non-empty array selects its first name, so
            // SelectedItem is set before any click.
            comboBoxStates.DataSource = _sm.GetStates();
        }

        /// <summary>
        /// Restarts the count and clears the list before the first cycle, so the count shown always
        /// reflects this run only.
        /// </summary>
        private void btnStart_Click(object sender, EventArgs e)
        {
            _cycleCount = 0;
            txtCycleCount.Text = _cycleCount.ToString();
            lstboxSteps.Items.Clear();
            StartCycle();
        }

        /// <summary>
        /// Subscribes to both events before starting, so a cycle that completes at once still gets
        /// its completion handled.
        /// </summary>
        private void StartCycle()
        {
            // The clear is queued to the UI thread, so when this runs off that thread it still
            // lands before later queued step lines.
            this.BeginInvoke(new MethodInvoker(() =>
            {
                if(checkBoxClearSteps.Checked)
                {
                    lstboxSteps.Items.Clear();
                }
            }));
            // Removing before adding leaves exactly one subscription of each handler, even if
            // btnStartStep already added them; removing a handler that was never added does
            // nothing.
            _sm.StateMachineCompleteEvent -= _sm_StateMachineCompleteEvent;
            _sm.StateMachineStatusEvent -= _sm_StateMachineStatusEvent;
            _sm.StateMachineCompleteEvent += new EnhancedEventHandler(_sm_StateMachineCompleteEvent);
            _sm.StateMachineStatusEvent += new EnhancedEventHandler(_sm_StateMachineStatusEvent);

            // SelectedItem is null when the combo box has no items, so Init must have supplied
            // states first.
            _sm.SingleCycle(comboBoxStates.SelectedItem.ToString());
        }

        /// <summary>
        /// Each cycle unsubscribes here and StartCycle subscribes again, so handlers never pile up
        /// across cycles.
        /// </summary>
        private void _sm_StateMachineCompleteEvent(IEventArgs e)
        {
            _sm.StateMachineCompleteEvent -= _sm_StateMachineCompleteEvent;
            _sm.StateMachineStatusEvent -= _sm_StateMachineStatusEvent;
            // Incremented before the UI update, so with Cycles = 3 the third completion shows 3
            // and stops the run.
            _cycleCount++;
            // The next cycle is started inside this posted delegate, so it runs on the UI thread,
            // where reading numericUpDownCycles and checkBoxClearSteps is allowed.
            this.BeginInvoke(new MethodInvoker(() =>
            {
                lstboxSteps.Items.Add(e.Description);
                txtCycleCount.Text = _cycleCount.ToString();
                // A failed cycle ends the run even if cycles remain.
                if (e.IsError)
                {
                    lstboxSteps.Items.Add("Cycling Stopped - Error");
                }
                else
                {
                    // numericUpDownCycles is limited to 1..1000000, so at least one cycle always
                    // runs.
                    if (_cycleCount < numericUpDownCycles.Value)
                    {
                        StartCycle();
                    }
                }
            }));
          }

        private void _sm_StateMachineStatusEvent(IEventArgs e)
        {
            this.BeginInvoke(new MethodInvoker(() =>
            {
                lstboxSteps.Items.Add(e.Description); 
            }));
        }

        private void btnStep_Click(object sender, EventArgs e)
        {
            // Stepping does not change the count; results show up only through the handlers that
            // btnStartStep subscribed.
            _sm.SingleStep();
        }

        private void btnStartStep_Click(object sender, EventArgs e)
        {
            // Subscribed here too, so the completion handler also counts and may start further
            // cycles after single stepping.
            _sm.StateMachineCompleteEvent += _sm_StateMachineCompleteEvent;
            _sm.StateMachineStatusEvent += _sm_StateMachineStatusEvent;
            lstboxSteps.Items.Clear();
            _sm.StartSingleStepping(comboBoxStates.SelectedItem.ToString());
        }


        #region Windows Form Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The designer hides btnStep and btnStartStep (Visible = false), so only the cycle
        /// controls are usable unless other code makes those buttons visible.
        /// </summary>
        private void InitializeComponent()
        {
            groupBoxState = new GroupBox();
            comboBoxStates = new ComboBox();
            label4 = new Label();
            groupBoxCycle = new GroupBox();
            label3 = new Label();
            txtCycleCount = new TextBox();
            label2 = new Label();
            numericUpDownCycles = new NumericUpDown();
            btnStart = new Button();
            groupBoxStep = new GroupBox();
            lstboxSteps = new ListBox();
            panel1 = new Panel();
            btnStep = new Button();
            label1 = new Label();
            btnStartStep = new Button();
            checkBoxClearSteps = new CheckBox();
            groupBoxState.SuspendLayout();
            groupBoxCycle.SuspendLayout();
            ((ISupportInitialize)(numericUpDownCycles)).BeginInit();
            groupBoxStep.SuspendLayout();
            panel1.SuspendLayout();
            SuspendLayout();
            // 
            // groupBoxState
            // 
            groupBoxState.Controls.Add(comboBoxStates);
            groupBoxState.Controls.Add(label4);
            groupBoxState.Dock = DockStyle.Top;
            groupBoxState.Location = new Point(0, 0);
            groupBoxState.Name = "groupBoxState";
            groupBoxState.Size = new Size(403, 60);
            groupBoxState.TabIndex = 2;
            groupBoxState.TabStop = false;
            groupBoxState.Text = "Select Function";
            // 
            // comboBoxStates
            // 
            comboBoxStates.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxStates.FormattingEnabled = true;
            comboBoxStates.Location = new Point(3, 33);
            comboBoxStates.Name = "comboBoxStates";
            comboBoxStates.Size = new Size(154, 21);
            comboBoxStates.TabIndex = 9;
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Dock = DockStyle.Top;
            label4.Location = new Point(3, 16);
            label4.Margin = new Padding(3);
            label4.Name = "label4";
            label4.Size = new Size(100, 13);
            label4.TabIndex = 1;
            label4.Text = "Function/Command";
            // 
            // groupBoxCycle
            // 
            groupBoxCycle.Controls.Add(checkBoxClearSteps);
            groupBoxCycle.Controls.Add(label3);
            groupBoxCycle.Controls.Add(txtCycleCount);
            groupBoxCycle.Controls.Add(label2);
            groupBoxCycle.Controls.Add(numericUpDownCycles);
            groupBoxCycle.Controls.Add(btnStart);
            groupBoxCycle.Dock = DockStyle.Top;
            groupBoxCycle.Location = new Point(0, 60);
            groupBoxCycle.Margin = new Padding(3, 3, 3, 6);
            groupBoxCycle.Name = "groupBoxCycle";
            groupBoxCycle.Size = new Size(403, 88);
            groupBoxCycle.TabIndex = 3;
            groupBoxCycle.TabStop = false;
            groupBoxCycle.Text = "Cycle Control";
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new Point(215, 18);
            label3.Name = "label3";
            label3.Size = new Size(64, 13);
            label3.TabIndex = 7;
            label3.Text = "Cycle Count";
            // 
            // txtCycleCount
            // 
            txtCycleCount.Location = new Point(218, 34);
            txtCycleCount.Name = "txtCycleCount";
            txtCycleCount.ReadOnly = true;
            txtCycleCount.Size = new Size(100, 20);
            txtCycleCount.TabIndex = 6;
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(111, 18);
            label2.Name = "label2";
            label2.Size = new Size(38, 13);
            label2.TabIndex = 5;
            label2.Text = "Cycles";
            // 
            // numericUpDownCycles
            // 
            numericUpDownCycles.Location = new Point(114, 34);
            numericUpDownCycles.Maximum = new decimal(new int[] { 1000000, 0, 0, 0 });
            numericUpDownCycles.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            numericUpDownCycles.Name = "numericUpDownCycles";
            numericUpDownCycles.Size = new Size(80, 20);
            numericUpDownCycles.TabIndex = 4;
            numericUpDownCycles.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // btnStart
            // 
            btnStart.Location = new Point(19, 31);
            btnStart.Name = "btnStart";
            btnStart.Size = new Size(75, 23);
            btnStart.TabIndex = 3;
            btnStart.Text = "Start";
            btnStart.UseVisualStyleBackColor = true;
            btnStart.Click += btnStart_Click;
            // 
            // groupBoxStep
            // 
            groupBoxStep.Controls.Add(lstboxSteps);
            groupBoxStep.Controls.Add(panel1);
            groupBoxStep.Dock = DockStyle.Fill;
            groupBoxStep.Location = new Point(0, 148);
            groupBoxStep.Name = "groupBoxStep";
            groupBoxStep.Size = new Size(403, 492);
            groupBoxStep.TabIndex = 4;
            groupBoxStep.TabStop = false;
            groupBoxStep.Text = "Step Status";
            // 
            // lstboxSteps
            // 
            lstboxSteps.Dock = DockStyle.Fill;
            lstboxSteps.FormattingEnabled = true;
            lstboxSteps.Location = new Point(3, 74);
            lstboxSteps.Name = "lstboxSteps";
            lstboxSteps.Size = new Size(397, 407);
            lstboxSteps.TabIndex = 6;
            // 
            // panel1
            // 
            panel1.Controls.Add(btnStep);
            panel1.Controls.Add(label1);
            panel1.Controls.Add(btnStartStep);
            panel1.Dock = DockStyle.Top;
            panel1.Location = new Point(3, 16);
            panel1.Name = "panel1";
            panel1.Size = new Size(397, 58);
            panel1.TabIndex = 5;
            // 
            // btnStep
            // 
            btnStep.Location = new Point(116, 14);
            btnStep.Name = "btnStep";
            btnStep.Size = new Size(75, 23);
            btnStep.TabIndex = 2;
            btnStep.Text = "Step";
            btnStep.UseVisualStyleBackColor = true;
            btnStep.Visible = false;
            btnStep.Click += btnStep_Click;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(3, 40);
            label1.Name = "label1";
            label1.Size = new Size(34, 13);
            label1.TabIndex = 1;
            label1.Text = "Steps";
            // 
            // btnStartStep
            // 
            btnStartStep.Location = new Point(16, 14);
            btnStartStep.Name = "btnStartStep";
            btnStartStep.Size = new Size(75, 23);
            btnStartStep.TabIndex = 4;
            btnStartStep.Text = "Start";
            btnStartStep.UseVisualStyleBackColor = true;
            btnStartStep.Visible = false;
            btnStartStep.Click += btnStartStep_Click;
            // 
            // checkBoxClearSteps
            // 
            checkBoxClearSteps.AutoSize = true;
            checkBoxClearSteps.Location = new Point(114, 65);
            checkBoxClearSteps.Name = "checkBoxClearSteps";
            checkBoxClearSteps.Size = new Size(139, 17);
            checkBoxClearSteps.TabIndex = 8;
            checkBoxClearSteps.Text = "Clear Steps Every Cycle";
            checkBoxClearSteps.UseVisualStyleBackColor = true;
            // 
            // StateMachineManualControl
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(groupBoxStep);
            Controls.Add(groupBoxCycle);
            Controls.Add(groupBoxState);
            Name = "StateMachineManualControl";
            Size = new Size(403, 640);
            groupBoxState.ResumeLayout(false);
            groupBoxState.PerformLayout();
            groupBoxCycle.ResumeLayout(false);
            groupBoxCycle.PerformLayout();
            ((ISupportInitialize)(numericUpDownCycles)).EndInit();
            groupBoxStep.ResumeLayout(false);
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            ResumeLayout(false);
        }

        #endregion
    }
}
