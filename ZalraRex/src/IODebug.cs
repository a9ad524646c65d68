/*
 * A user control that shows I/O points as StatusIndicator rows: digital inputs and outputs in the
 * left split container, analog ones in the right. Init adds one indicator per point to the
 * matching panel and then a header indicator. It hides any panel that holds only its header.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LogixInterfaceDotNet;

namespace ZalraRex
{
    public class IODebug : UserControl
    {
        private SplitContainer splitContainer1;
        private SplitContainer splitContainerAnalog;
        private System.ComponentModel.IContainer components = null;

        public IODebug()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Controls are added on every call, so calling Init twice duplicates every indicator.
        /// </summary>
        public void Init(IOPoints ioPoints, int IndicatorHeight, int AddressWidth)
        {
            foreach (InputPoint input in ioPoints.InputPoints)
            {
                splitContainer1.Panel1.Controls.Add(new StatusIndicator(input));
            }

            foreach (OutputPoint output in ioPoints.OutputPoints)
            {
                splitContainer1.Panel2.Controls.Add(new StatusIndicator(output));
            }

            // The digital headers are AddressWidth + 10 wide, while the analog headers use
            // AddressWidth unchanged.
            splitContainer1.Panel1.Controls.Add(new StatusIndicator(-1, "Address", "Inputs",
                    StatusIndicator.Colors.None, false, (AddressWidth + 10), DockStyle.Top, 25));
            splitContainer1.Panel2.Controls.Add(new StatusIndicator(-1, "Address", "Outputs",
                    StatusIndicator.Colors.None, false, (AddressWidth + 10), DockStyle.Top, 25));

            // The count includes the header, so 1 means no points. For example, with zero inputs
            // Count is 1 and the panel is hidden.
            if (splitContainer1.Panel1.Controls.Count <= 1)
            {
                splitContainer1.Panel1.Visible = false;
            }

            if (splitContainer1.Panel2.Controls.Count <= 1)
            {
                splitContainer1.Panel2.Visible = false;
            }

            

            foreach (AnalogInput input in ioPoints.AnalogInputs)
            {
                splitContainerAnalog.Panel1.Controls.Add(new StatusIndicator(input));
            }

            foreach (AnalogOutput output in ioPoints.AnalogOutputs)
            {
                splitContainerAnalog.Panel2.Controls.Add(new StatusIndicator(output));
            }

            splitContainerAnalog.Panel1.Controls.Add(new StatusIndicator(-1, "Analog Inputs", "",
                    StatusIndicator.Colors.None, false, AddressWidth, DockStyle.Top, 25));

            splitContainerAnalog.Panel2.Controls.Add(new StatusIndicator(-1, "Analog Outputs", "",
                 StatusIndicator.Colors.None, false,  AddressWidth, DockStyle.Top, 25));

            if (splitContainerAnalog.Panel1.Controls.Count <= 1)
            {
                splitContainerAnalog.Panel1.Visible = false;
            }

            if (splitContainerAnalog.Panel2.Controls.Count <= 1)
            {
                splitContainerAnalog.Panel2.Visible = false;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Two 572-pixel containers docked left fill the 1144-pixel control side by side, with the
        /// analog container at x = 572.
        /// </summary>
        private void InitializeComponent()
        {
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainerAnalog = new System.Windows.Forms.SplitContainer();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAnalog)).BeginInit();
            this.splitContainerAnalog.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.BackColor = System.Drawing.SystemColors.Control;
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Left;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.AutoScroll = true;
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.AutoScroll = true;
            this.splitContainer1.Size = new System.Drawing.Size(572, 526);
            this.splitContainer1.SplitterDistance = 281;
            this.splitContainer1.TabIndex = 1;
            this.splitContainer1.Text = "splitContainer1";
            // 
            // splitContainerAnalog
            // 
            this.splitContainerAnalog.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainerAnalog.Dock = System.Windows.Forms.DockStyle.Left;
            this.splitContainerAnalog.Location = new System.Drawing.Point(572, 0);
            this.splitContainerAnalog.Name = "splitContainerAnalog";
            // 
            // splitContainerAnalog.Panel1
            // 
            this.splitContainerAnalog.Panel1.AutoScroll = true;
            // 
            // splitContainerAnalog.Panel2
            // 
            this.splitContainerAnalog.Panel2.AutoScroll = true;
            this.splitContainerAnalog.Size = new System.Drawing.Size(572, 526);
            this.splitContainerAnalog.SplitterDistance = 281;
            this.splitContainerAnalog.TabIndex = 2;
            // 
            // IODebug
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerAnalog);
            this.Controls.Add(this.splitContainer1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,((byte)(0)));
            this.Name = "IODebug";
            this.Size = new System.Drawing.Size(1144, 526);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAnalog)).EndInit();
            this.splitContainerAnalog.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
