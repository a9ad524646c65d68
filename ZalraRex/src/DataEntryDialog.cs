/*
 * Modal dialog that asks the user for one number within a range. The caller supplies the caption,
 * instructions, starting value and limits, shows the dialog, and reads ResultData once it returns
 * OK. The value is held in a NumericUpDown that shows two decimal places.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;


namespace ZalraRex
{
    /// <summary>
    /// Summary description for DataEntryDialog.
    /// </summary>
    public class DataEntryDialog : System.Windows.Forms.Form
    {
        private Button btnOK;
        private Label lblDirections;
        private Button btnCancel;
        private NumericUpDown numericUpDownData;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public DataEntryDialog(string Caption,string Directions,double Data,double Max,double Min)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            lblDirections.Text = Directions;
            this.Text = Caption;
            // Maximum is set before Minimum. Both take the current value with them if it falls
            // outside; if Max is below the default minimum of 0, setting Maximum first lowers
            // Minimum too.
            numericUpDownData.Maximum = (decimal)Max;
            numericUpDownData.Minimum = (decimal)Min;
            // Clamps the starting value into the range so that setting Value cannot throw; with
            // Min 0, Max 10 and Data 12.5, the box opens at 10.
            numericUpDownData.Value = Math.Max(numericUpDownData.Minimum, Math.Min(numericUpDownData.Maximum, (decimal)Data));
        }
        public double ResultData
        {
            get { return (double)numericUpDownData.Value; }
        }

        /// <summary>
        /// Sets OK explicitly. Cancel needs no handler because the designer gives btnCancel a
        /// DialogResult, and Enter and Escape map to these buttons through AcceptButton and
        /// CancelButton.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only managed resources are released here; base.Dispose still runs on both paths and
            // disposes the child controls.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        private void InitializeComponent()
        {
            this.btnOK = new System.Windows.Forms.Button();
            this.lblDirections = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.numericUpDownData = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownData)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(40, 115);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(80, 45);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // lblDirections
            // 
            this.lblDirections.Location = new System.Drawing.Point(37, 22);
            this.lblDirections.Name = "lblDirections";
            this.lblDirections.Size = new System.Drawing.Size(228, 38);
            this.lblDirections.TabIndex = 2;
            this.lblDirections.Text = "label1";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(190, 115);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 45);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // numericUpDownData
            // 
            this.numericUpDownData.DecimalPlaces = 2;
            this.numericUpDownData.Location = new System.Drawing.Point(40, 76);
            this.numericUpDownData.Name = "numericUpDownData";
            this.numericUpDownData.Size = new System.Drawing.Size(225, 20);
            this.numericUpDownData.TabIndex = 4;
            this.numericUpDownData.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // DataEntryDialog
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(305, 180);
            this.Controls.Add(this.numericUpDownData);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblDirections);
            this.Controls.Add(this.btnOK);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DataEntryDialog";
            this.ShowIcon = false;
            this.Text = "DataEntryDialog";
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownData)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
