using MetroFramework;
namespace ZalraRex
{
    partial class TagDebugUI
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.btnWrite = new MetroFramework.Controls.MetroButton();
            this.txtTagNameHeader = new MetroFramework.Controls.MetroLabel();
            this.txtTagDataHeader = new MetroFramework.Controls.MetroLabel();
            this.txtTagData = new MetroFramework.Controls.MetroTextBox();
            this.txtTagName = new MetroFramework.Controls.MetroTextBox();
            this.dgvTags = new MetroFramework.Controls.MetroGrid();
            this.metroPanel1 = new MetroFramework.Controls.MetroPanel();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTags)).BeginInit();
            this.metroPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnWrite
            // 
            this.btnWrite.FontSize = MetroFramework.MetroButtonSize.Tall;
            this.btnWrite.Location = new System.Drawing.Point(584, 121);
            this.btnWrite.Name = "btnWrite";
            this.btnWrite.Size = new System.Drawing.Size(203, 36);
            this.btnWrite.TabIndex = 1;
            this.btnWrite.Text = "Write Tag";
            this.btnWrite.UseSelectable = true;
            this.btnWrite.Click += new System.EventHandler(this.btnWrite_Click);
            // 
            // txtTagNameHeader
            // 
            this.txtTagNameHeader.AutoSize = true;
            this.txtTagNameHeader.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.txtTagNameHeader.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.txtTagNameHeader.Location = new System.Drawing.Point(584, 0);
            this.txtTagNameHeader.Name = "txtTagNameHeader";
            this.txtTagNameHeader.Size = new System.Drawing.Size(97, 25);
            this.txtTagNameHeader.TabIndex = 3;
            this.txtTagNameHeader.Text = "Tag Name";
            // 
            // txtTagDataHeader
            // 
            this.txtTagDataHeader.AutoSize = true;
            this.txtTagDataHeader.FontSize = MetroFramework.MetroLabelSize.Tall;
            this.txtTagDataHeader.FontWeight = MetroFramework.MetroLabelWeight.Bold;
            this.txtTagDataHeader.Location = new System.Drawing.Point(584, 61);
            this.txtTagDataHeader.Name = "txtTagDataHeader";
            this.txtTagDataHeader.Size = new System.Drawing.Size(87, 25);
            this.txtTagDataHeader.TabIndex = 7;
            this.txtTagDataHeader.Text = "Tag Data";
            // 
            // txtTagData
            // 
            // 
            // 
            // 
            this.txtTagData.CustomButton.Image = null;
            this.txtTagData.CustomButton.Location = new System.Drawing.Point(175, 2);
            this.txtTagData.CustomButton.Name = "";
            this.txtTagData.CustomButton.Size = new System.Drawing.Size(25, 25);
            this.txtTagData.CustomButton.Style = MetroFramework.MetroColorStyle.Teal;
            this.txtTagData.CustomButton.TabIndex = 1;
            this.txtTagData.CustomButton.Theme = MetroFramework.MetroThemeStyle.Dark;
            this.txtTagData.CustomButton.UseSelectable = true;
            this.txtTagData.CustomButton.Visible = false;
            this.txtTagData.FontSize = MetroFramework.MetroTextBoxSize.Tall;
            this.txtTagData.Lines = new string[0];
            this.txtTagData.Location = new System.Drawing.Point(584, 89);
            this.txtTagData.MaxLength = 32767;
            this.txtTagData.Multiline = true;
            this.txtTagData.Name = "txtTagData";
            this.txtTagData.PasswordChar = '\0';
            this.txtTagData.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.txtTagData.SelectedText = "";
            this.txtTagData.SelectionLength = 0;
            this.txtTagData.SelectionStart = 0;
            this.txtTagData.ShortcutsEnabled = true;
            this.txtTagData.Size = new System.Drawing.Size(203, 26);
            this.txtTagData.TabIndex = 6;
            this.txtTagData.UseSelectable = true;
            this.txtTagData.WaterMarkColor = System.Drawing.Color.FromArgb(109, 109, 109);
            this.txtTagData.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.txtTagData.Click += new System.EventHandler(this.txtTagData_Click);
            this.txtTagData.DoubleClick += new System.EventHandler(this.txtTagData_DoubleClick);
            this.txtTagData.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTagData_KeyPress);
            // 
            // txtTagName
            // 
            // 
            // 
            // 
            this.txtTagName.CustomButton.Image = null;
            this.txtTagName.CustomButton.Location = new System.Drawing.Point(173, 2);
            this.txtTagName.CustomButton.Name = "";
            this.txtTagName.CustomButton.Size = new System.Drawing.Size(27, 27);
            this.txtTagName.CustomButton.Style = MetroFramework.MetroColorStyle.Teal;
            this.txtTagName.CustomButton.TabIndex = 1;
            this.txtTagName.CustomButton.Theme = MetroFramework.MetroThemeStyle.Dark;
            this.txtTagName.CustomButton.UseSelectable = true;
            this.txtTagName.CustomButton.Visible = false;
            this.txtTagName.FontSize = MetroFramework.MetroTextBoxSize.Tall;
            this.txtTagName.Lines = new string[0];
            this.txtTagName.Location = new System.Drawing.Point(584, 28);
            this.txtTagName.MaxLength = 32767;
            this.txtTagName.Multiline = true;
            this.txtTagName.Name = "txtTagName";
            this.txtTagName.PasswordChar = '\0';
            this.txtTagName.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.txtTagName.SelectedText = "";
            this.txtTagName.SelectionLength = 0;
            this.txtTagName.SelectionStart = 0;
            this.txtTagName.ShortcutsEnabled = true;
            this.txtTagName.Size = new System.Drawing.Size(203, 26);
            this.txtTagName.TabIndex = 2;
            this.txtTagName.UseSelectable = true;
            this.txtTagName.WaterMarkColor = System.Drawing.Color.FromArgb(109, 109, 109);
            this.txtTagName.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // dgvTags
            // 
            this.dgvTags.AllowUserToAddRows = false;
            this.dgvTags.AllowUserToDeleteRows = false;
            this.dgvTags.AllowUserToResizeRows = false;
            this.dgvTags.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvTags.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.dgvTags.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.dgvTags.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvTags.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.dgvTags.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvTags.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvTags.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Bold);
            dataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(136)))), ((int)(((byte)(136)))), ((int)(((byte)(136)))));
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvTags.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvTags.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvTags.EnableHeadersVisualStyles = false;
            this.dgvTags.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.dgvTags.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.dgvTags.Location = new System.Drawing.Point(0, 0);
            this.dgvTags.MultiSelect = false;
            this.dgvTags.Name = "dgvTags";
            this.dgvTags.ReadOnly = true;
            this.dgvTags.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(174)))), ((int)(((byte)(219)))));
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Segoe UI", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            dataGridViewCellStyle3.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(198)))), ((int)(((byte)(247)))));
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(17)))), ((int)(((byte)(17)))), ((int)(((byte)(17)))));
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvTags.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvTags.RowHeadersVisible = false;
            this.dgvTags.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dgvTags.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvTags.Size = new System.Drawing.Size(578, 566);
            this.dgvTags.TabIndex = 8;
            this.dgvTags.SelectionChanged += new System.EventHandler(this.dgvTags_SelectionChanged);
            // 
            // metroPanel1
            // 
            this.metroPanel1.Controls.Add(this.dgvTags);
            this.metroPanel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.metroPanel1.HorizontalScrollbarBarColor = true;
            this.metroPanel1.HorizontalScrollbarHighlightOnWheel = false;
            this.metroPanel1.HorizontalScrollbarSize = 10;
            this.metroPanel1.Location = new System.Drawing.Point(0, 0);
            this.metroPanel1.Name = "metroPanel1";
            this.metroPanel1.Size = new System.Drawing.Size(578, 566);
            this.metroPanel1.TabIndex = 9;
            this.metroPanel1.VerticalScrollbarBarColor = true;
            this.metroPanel1.VerticalScrollbarHighlightOnWheel = false;
            this.metroPanel1.VerticalScrollbarSize = 10;
            // 
            // TagDebugUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.metroPanel1);
            this.Controls.Add(this.txtTagDataHeader);
            this.Controls.Add(this.txtTagData);
            this.Controls.Add(this.txtTagNameHeader);
            this.Controls.Add(this.txtTagName);
            this.Controls.Add(this.btnWrite);
            this.Name = "TagDebugUI";
            this.Size = new System.Drawing.Size(790, 566);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTags)).EndInit();
            this.metroPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
