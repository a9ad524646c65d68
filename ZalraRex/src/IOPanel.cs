namespace ZalraRex
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// A UserControl for indicating the status of input and output points read from a Logix PLC.
    /// </summary>
    public class IOPanel : UserControl
    {
        public IOPanel()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Initializes the IOPanel with the supplied inputs and outputs. 
        /// </summary>
        /// <param name="ioPoints"></param>
        /// <param name="IndicatorHeight"></param>
        /// <param name="AddressWidth"></param>
        public void Init(IOPoints ioPoints, int IndicatorHeight, int AddressWidth)
        {  

            // Add inputs and outputs.
            foreach (InputPoint p in ioPoints.InputPoints)
            {
                // Inputs go in the left panel and outputs in the right, one indicator per point.
                this.splitContainer1.Panel1.Controls.Add(new StatusIndicator(p));
            }
            foreach (OutputPoint p in ioPoints.OutputPoints)
            {
                this.splitContainer1.Panel2.Controls.Add(new StatusIndicator(p));
            }

            // Add input and output labels.
            // They are added last so that they will appear first.
            // They are sized based on AddressWidth.
            this.splitContainer1.Panel1.Controls.Add(new StatusIndicator(-1, "Address", "Inputs", StatusIndicator.Colors.None, false, AddressWidth + 10, DockStyle.Top, 25));
            this.splitContainer1.Panel2.Controls.Add(new StatusIndicator(-1, "Address", "Outputs", StatusIndicator.Colors.None, false, AddressWidth + 10, DockStyle.Top, 25));
            #region Turn off display if inputs or outputs aren't used.
            // A count of 1 means only the header is present, so a panel with no points is hidden.
            if (this.splitContainer1.Panel1.Controls.Count <= 1)
            {
                this.splitContainer1.Panel1.Visible = false;
            }
            if (this.splitContainer1.Panel2.Controls.Count <= 1)
            {
                this.splitContainer1.Panel2.Visible = false;
            }
            #endregion
        }

        /// <summary>
        /// Initializes the IOPanel with the supplied inputs and outputs. 
        /// </summary>
        /// <param name="ioPoints"></param>
        /// <param name="IndicatorHeight"></param>
        public void Init(IOPoints ioPoints, int IndicatorHeight)
        {
            // Uses 50 as the default address column width.
            this.Init(ioPoints, IndicatorHeight, 50);
        }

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
            splitContainer1 = new System.Windows.Forms.SplitContainer();
            splitContainer1.SuspendLayout();
            SuspendLayout();
            // 
            // splitContainer1
            // 
            splitContainer1.Dock = DockStyle.Fill;
            splitContainer1.Location = new System.Drawing.Point(0, 0);
            splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            splitContainer1.Panel1.AutoScroll = true;
            // 
            // splitContainer1.Panel2
            // 
            splitContainer1.Panel2.AutoScroll = true;
            splitContainer1.Size = new System.Drawing.Size(402, 399);
            splitContainer1.SplitterDistance = 191;
            splitContainer1.TabIndex = 0;
            // 
            // IOPanel
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(splitContainer1);
            Name = "IOPanel";
            Size = new System.Drawing.Size(402, 399);
            splitContainer1.ResumeLayout(false);
            ResumeLayout(false);
        }

        #endregion
        private global::System.Windows.Forms.SplitContainer splitContainer1;
        private System.ComponentModel.IContainer components = null;
    }
}
