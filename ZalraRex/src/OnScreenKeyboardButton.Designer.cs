namespace ZalraRex
{
    partial class OnScreenKeyboardButton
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
            this.btnOnScreenKeyboard = new MetroFramework.Controls.MetroButton();
            this.SuspendLayout();
            // 
            // btnOnScreenKeyboard
            // 
            this.btnOnScreenKeyboard.BackgroundImage = global::ZalraRex.Properties.Resources.KeyboardKey;
            this.btnOnScreenKeyboard.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnOnScreenKeyboard.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnOnScreenKeyboard.Location = new System.Drawing.Point(0, 0);
            this.btnOnScreenKeyboard.Name = "btnOnScreenKeyboard";
            this.btnOnScreenKeyboard.Size = new System.Drawing.Size(36, 36);
            this.btnOnScreenKeyboard.TabIndex = 0;
            this.btnOnScreenKeyboard.UseSelectable = true;
            this.btnOnScreenKeyboard.Click += new System.EventHandler(this.btnOnScreenKeyboard_Click);
            // 
            // OnScreenKeyboardButton
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnOnScreenKeyboard);
            this.Name = "OnScreenKeyboardButton";
            this.Size = new System.Drawing.Size(36, 36);
            this.ResumeLayout(false);

        }

        #endregion

        private MetroFramework.Controls.MetroButton btnOnScreenKeyboard;
    }
}
