namespace ZalraRex
{
    partial class MetroPasswordDialog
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblInstructions = new MetroFramework.Controls.MetroLabel();
            this.lblConfirmPasswordPrompt = new MetroFramework.Controls.MetroLabel();
            this.lblPasswordPrompt = new MetroFramework.Controls.MetroLabel();
            this.lblPassword = new MetroFramework.Controls.MetroTextBox();
            this.lblConfirmPassword = new MetroFramework.Controls.MetroTextBox();
            this.btnCancel = new MetroFramework.Controls.MetroButton();
            this.btnOk = new MetroFramework.Controls.MetroButton();
            this.lblEntropyStatus = new MetroFramework.Controls.MetroLabel();
            this.SuspendLayout();
            // lblInstructions
            this.lblInstructions.AutoSize = true;
            this.lblInstructions.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblInstructions.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblInstructions.Location = new System.Drawing.Point(20, 60);
            this.lblInstructions.Name = "lblInstructions";
            this.lblInstructions.Size = new System.Drawing.Size(597, 25);
            this.lblInstructions.TabIndex = 0;
            this.lblInstructions.Text = "Enter an alphanumeric password by using a combination of A-Z, a-z, and 0-9";
            // lblConfirmPasswordPrompt
            this.lblConfirmPasswordPrompt.AutoSize = true;
            this.lblConfirmPasswordPrompt.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblConfirmPasswordPrompt.Location = new System.Drawing.Point(20, 160);
            this.lblConfirmPasswordPrompt.Name = "lblConfirmPasswordPrompt";
            this.lblConfirmPasswordPrompt.Size = new System.Drawing.Size(87, 25);
            this.lblConfirmPasswordPrompt.TabIndex = 6;
            this.lblConfirmPasswordPrompt.Text = " Confirm: ";
            this.lblConfirmPasswordPrompt.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lblConfirmPasswordPrompt.Visible = false;
            // lblPasswordPrompt
            this.lblPasswordPrompt.AutoSize = true;
            this.lblPasswordPrompt.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.lblPasswordPrompt.Location = new System.Drawing.Point(20, 118);
            this.lblPasswordPrompt.Name = "lblPasswordPrompt";
            this.lblPasswordPrompt.Size = new System.Drawing.Size(87, 25);
            this.lblPasswordPrompt.TabIndex = 5;
            this.lblPasswordPrompt.Text = "Password:";
            this.lblPasswordPrompt.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // lblPassword
            this.lblPassword.CustomButton.Image = null;
            this.lblPassword.CustomButton.Location = new System.Drawing.Point(472, 2);
            this.lblPassword.CustomButton.Name = "";
            this.lblPassword.CustomButton.Size = new System.Drawing.Size(29, 29);
            this.lblPassword.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.lblPassword.CustomButton.TabIndex = 1;
            this.lblPassword.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.lblPassword.CustomButton.UseSelectable = true;
            this.lblPassword.CustomButton.Visible = false;
            this.lblPassword.Lines = new string[0];
            this.lblPassword.Location = new System.Drawing.Point(113, 118);
            this.lblPassword.MaxLength = 32767;
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.PasswordChar = '*';
            this.lblPassword.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.lblPassword.SelectedText = "";
            this.lblPassword.SelectionLength = 0;
            this.lblPassword.SelectionStart = 0;
            this.lblPassword.ShortcutsEnabled = true;
            this.lblPassword.Size = new System.Drawing.Size(504, 34);
            this.lblPassword.TabIndex = 1;
            this.lblPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.lblPassword.UseSelectable = true;
            this.lblPassword.WaterMarkColor = System.Drawing.Color.FromArgb(109, 109, 109);
            this.lblPassword.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.lblPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.passField_KeyPress);
            this.lblPassword.TextChanged += new System.EventHandler(this.passField_TextChanged);
            // lblConfirmPassword
            this.lblConfirmPassword.CustomButton.Image = null;
            this.lblConfirmPassword.CustomButton.Location = new System.Drawing.Point(472, 2);
            this.lblConfirmPassword.CustomButton.Name = "";
            this.lblConfirmPassword.CustomButton.Size = new System.Drawing.Size(29, 29);
            this.lblConfirmPassword.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.lblConfirmPassword.CustomButton.TabIndex = 1;
            this.lblConfirmPassword.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.lblConfirmPassword.CustomButton.UseSelectable = true;
            this.lblConfirmPassword.CustomButton.Visible = false;
            this.lblConfirmPassword.Lines = new string[0];
            this.lblConfirmPassword.Location = new System.Drawing.Point(113, 160);
            this.lblConfirmPassword.MaxLength = 32767;
            this.lblConfirmPassword.Name = "lblConfirmPassword";
            this.lblConfirmPassword.PasswordChar = '*';
            this.lblConfirmPassword.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.lblConfirmPassword.SelectedText = "";
            this.lblConfirmPassword.SelectionLength = 0;
            this.lblConfirmPassword.SelectionStart = 0;
            this.lblConfirmPassword.ShortcutsEnabled = true;
            this.lblConfirmPassword.Size = new System.Drawing.Size(504, 34);
            this.lblConfirmPassword.TabIndex = 7;
            this.lblConfirmPassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.lblConfirmPassword.UseSelectable = true;
            this.lblConfirmPassword.Visible = false;
            this.lblConfirmPassword.WaterMarkColor = System.Drawing.Color.FromArgb(109, 109, 109);
            this.lblConfirmPassword.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.lblConfirmPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.confirmField_KeyPress);
            // btnCancel
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnCancel.Location = new System.Drawing.Point(498, 211);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(119, 44);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseSelectable = true;
            // btnOk
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.Click += new System.EventHandler(this.okBtn_Click);
            this.btnOk.DisplayFocus = true;
            this.btnOk.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnOk.Location = new System.Drawing.Point(373, 211);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(119, 44);
            this.btnOk.TabIndex = 2;
            this.btnOk.Text = "Ok";
            this.btnOk.UseSelectable = true;
            // lblEntropyStatus
            this.lblEntropyStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblEntropyStatus.AutoSize = true;
            this.lblEntropyStatus.Location = new System.Drawing.Point(20, 211);
            this.lblEntropyStatus.Name = "lblEntropyStatus";
            this.lblEntropyStatus.Size = new System.Drawing.Size(0, 0);
            this.lblEntropyStatus.TabIndex = 9;
            // MetroPasswordDialog
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(636, 267);
            this.Controls.Add(this.lblEntropyStatus);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblConfirmPassword);
            this.Controls.Add(this.lblPassword);
            this.Controls.Add(this.lblPasswordPrompt);
            this.Controls.Add(this.lblConfirmPasswordPrompt);
            this.Controls.Add(this.lblInstructions);
            this.ForeColor = System.Drawing.SystemColors.ActiveBorder;
            this.Name = "MetroPasswordDialog";
            this.Style = MetroFramework.MetroColorStyle.Default;
            this.Text = "Enter Password";
            this.Theme = MetroFramework.MetroThemeStyle.Default;
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private MetroFramework.Controls.MetroLabel lblInstructions;
        private MetroFramework.Controls.MetroLabel lblConfirmPasswordPrompt;
        private MetroFramework.Controls.MetroLabel lblPasswordPrompt;
        private MetroFramework.Controls.MetroTextBox lblPassword;
        private MetroFramework.Controls.MetroTextBox lblConfirmPassword;
        private MetroFramework.Controls.MetroButton btnCancel;
        private MetroFramework.Controls.MetroButton btnOk;
        private MetroFramework.Controls.MetroLabel lblEntropyStatus;
    }
}
