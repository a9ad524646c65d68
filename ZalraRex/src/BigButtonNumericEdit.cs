using System;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Controls;

namespace ZalraRex
{
    /// <summary>
    /// A numeric field between large minus and plus buttons, for touch screens. The buttons step the
    /// value by the field's Increment within its Minimum and Maximum.
    /// </summary>
    public class BigButtonNumericEdit : MetroUserControl
    {
        private readonly MetroButton _minus = new MetroButton { Text = "-", Dock = DockStyle.Left, Width = 40 };
        private readonly MetroButton _plus = new MetroButton { Text = "+", Dock = DockStyle.Right, Width = 40 };

        public BigButtonNumericEdit()
        {
            NumericUpDownControl = new NumericUpDown { Dock = DockStyle.Fill, Font = new Font("Segoe UI", 14f, GraphicsUnit.Pixel), TextAlign = HorizontalAlignment.Center };
            _minus.Click += (s, e) => Step(-1);
            _plus.Click += (s, e) => Step(1);
            Controls.Add(NumericUpDownControl);
            Controls.Add(_minus);
            Controls.Add(_plus);
        }

        public NumericUpDown NumericUpDownControl { get; private set; }

        public void SetValue(double value)
        {
            NumericUpDownControl.Value = (decimal)value;
        }

        public double GetDoubleValue()
        {
            return (double)NumericUpDownControl.Value;
        }

        public int GetIntValue()
        {
            return (int)NumericUpDownControl.Value;
        }

        private void Step(int direction)
        {
            NumericUpDown field = NumericUpDownControl;
            field.Value = Math.Min(field.Maximum, Math.Max(field.Minimum, field.Value + direction * field.Increment));
        }
    }
}
