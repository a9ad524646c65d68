/*
 * A user control showing a "Scanned Data" label and a text box inside a group box. When focus
 * enters the group box, its Enter handler moves focus into the text box so that keyboard input
 * lands there.
 */
using System.Windows.Forms;

namespace ZalraRex
{
    public class KeyboardWedgeControl : UserControl
    {
        private TextBox txtData;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox gpboxName;
        private System.ComponentModel.IContainer components = null;

        public KeyboardWedgeControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Set to the text box so that if we get a scan, the focus is always ready to go
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void gpboxName_Enter(object sender, System.EventArgs e)
        {
            // The group box has TabStop false and the label cannot hold focus, so the text box is
            // the one control here meant to receive typed input.
            this.txtData.Focus();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtData = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.gpboxName = new System.Windows.Forms.GroupBox();
            this.gpboxName.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtData
            // 
            this.txtData.Location = new System.Drawing.Point(110, 46);
            this.txtData.Name = "txtData";
            this.txtData.Size = new System.Drawing.Size(246, 22);
            this.txtData.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 49);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(98, 17);
            this.label1.TabIndex = 1;
            this.label1.Text = "Scanned Data";
            // 
            // gpboxName
            // 
            this.gpboxName.Controls.Add(this.label1);
            this.gpboxName.Controls.Add(this.txtData);
            this.gpboxName.Location = new System.Drawing.Point(3, 3);
            this.gpboxName.Name = "gpboxName";
            this.gpboxName.Size = new System.Drawing.Size(458, 238);
            this.gpboxName.TabIndex = 2;
            this.gpboxName.TabStop = false;
            this.gpboxName.Text = "Keyboard Wedge Manual Control";
            this.gpboxName.Enter += new System.EventHandler(this.gpboxName_Enter);
            // 
            // KeyboardWedgeControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gpboxName);
            this.Name = "KeyboardWedgeControl";
            this.Size = new System.Drawing.Size(464, 244);
            this.gpboxName.ResumeLayout(false);
            this.gpboxName.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
