using System.ComponentModel;

namespace ZalraRex
{
    partial class StatusIndicator
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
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
            this.checkBoxIndicator = new MetroFramework.Controls.MetroCheckBox();
            this.lblIndicator = new MetroFramework.Controls.MetroLabel();
            this.lblAddress = new MetroFramework.Controls.MetroLabel();
            this.panel = new MetroFramework.Controls.MetroPanel();
            this.panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // checkBoxIndicator
            // 
            this.checkBoxIndicator.Appearance = System.Windows.Forms.Appearance.Button;
            this.checkBoxIndicator.BackgroundImage = (global::ZalraRex.Properties.Resources.bullet_ball_glass_green);
            this.checkBoxIndicator.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.checkBoxIndicator.Cursor = System.Windows.Forms.Cursors.Default;
            this.checkBoxIndicator.Dock = System.Windows.Forms.DockStyle.Right;
            this.checkBoxIndicator.FontSize = MetroFramework.MetroCheckBoxSize.Tall;
            this.checkBoxIndicator.FontWeight = MetroFramework.MetroCheckBoxWeight.Bold;
            this.checkBoxIndicator.Location = new System.Drawing.Point(104, 0);
            this.checkBoxIndicator.Name = "checkBoxIndicator";
            this.checkBoxIndicator.Size = new System.Drawing.Size(111, 73);
            this.checkBoxIndicator.TabIndex = 4;
            this.checkBoxIndicator.Text = "Name";
            this.checkBoxIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.checkBoxIndicator.UseSelectable = true;
            this.checkBoxIndicator.MouseUp += new System.Windows.Forms.MouseEventHandler(this.checkBoxIndicator_MouseUp);
            // 
            // lblIndicator
            // 
            this.lblIndicator.BackColor = System.Drawing.SystemColors.Control;
            this.lblIndicator.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.lblIndicator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lblIndicator.Dock = System.Windows.Forms.DockStyle.Right;
            this.lblIndicator.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblIndicator.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblIndicator.Location = new System.Drawing.Point(-7, 0);
            this.lblIndicator.Name = "lblIndicator";
            this.lblIndicator.Size = new System.Drawing.Size(111, 73);
            this.lblIndicator.TabIndex = 3;
            this.lblIndicator.Text = "Name";
            this.lblIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblIndicator.Visible = false;
            this.lblIndicator.MouseClick += new System.Windows.Forms.MouseEventHandler(this.labelIndicator_MouseClick);
            // 
            // lblAddress
            // 
            this.lblAddress.Dock = System.Windows.Forms.DockStyle.Left;
            this.lblAddress.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.lblAddress.Location = new System.Drawing.Point(0, 0);
            this.lblAddress.Name = "lblAddress";
            this.lblAddress.Size = new System.Drawing.Size(98, 73);
            this.lblAddress.TabIndex = 2;
            this.lblAddress.Text = "Address";
            this.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lblAddress.WrapToLine = true;
            this.lblAddress.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lblAddress_MouseClick);
            // 
            // panel
            // 
            this.panel.Controls.Add(this.lblAddress);
            this.panel.Controls.Add(this.lblIndicator);
            this.panel.Controls.Add(this.checkBoxIndicator);
            this.panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel.HorizontalScrollbarBarColor = true;
            this.panel.HorizontalScrollbarHighlightOnWheel = false;
            this.panel.HorizontalScrollbarSize = 10;
            this.panel.Location = new System.Drawing.Point(0, 0);
            this.panel.Name = "panel";
            this.panel.Size = new System.Drawing.Size(215, 73);
            this.panel.TabIndex = 5;
            this.panel.VerticalScrollbarBarColor = true;
            this.panel.VerticalScrollbarHighlightOnWheel = false;
            this.panel.VerticalScrollbarSize = 10;
            // 
            // StatusIndicator
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel);
            this.Name = "StatusIndicator";
            this.Size = new System.Drawing.Size(215, 73);
            this.panel.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private MetroFramework.Controls.MetroCheckBox checkBoxIndicator;
        private MetroFramework.Controls.MetroLabel lblAddress;
        private MetroFramework.Controls.MetroLabel lblIndicator;
        private MetroFramework.Controls.MetroPanel panel;
    }
}
