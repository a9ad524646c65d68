using System;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Controls;

namespace ZalraRex
{
    /// <summary>
    /// Draws the keys of the chosen keyboard type as buttons and raises UserKeyPressed once for each
    /// key pressed, in SendKeys syntax. Shift switches the letters to capitals for one key.
    /// </summary>
    public class OnScreenKeyboardcontrol : MetroUserControl
    {
        private static readonly string[][] Layouts =
        {
            new[] { "1234567890-", "qwertyuiop", "asdfghjkl", "zxcvbnm,." },
            new[] { "1234567890-", "abcdefghij", "klmnopqrs", "tuvwxyz,." },
            new[] { "abcdefg", "hijklmn", "opqrstu", "vwxyz" },
        };
        // Bottom row: label, what it sends, width in keys.
        private static readonly Tuple<string, string, int>[] BottomRow =
        {
            Tuple.Create("Shift", "", 2), Tuple.Create("Space", " ", 4),
            Tuple.Create("Back", "{BACKSPACE}", 2), Tuple.Create("Enter", "{ENTER}", 2),
        };

        private BoW _keyboardType = BoW.Standard;
        private bool _shift;

        public event KeyboardDelegate UserKeyPressed;

        public OnScreenKeyboardcontrol()
        {
            DrawKeys();
        }

        public BoW KeyboardType
        {
            get { return _keyboardType; }
            set { _keyboardType = value; DrawKeys(); }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            DrawKeys();
        }

        private void DrawKeys()
        {
            SuspendLayout();
            foreach (Control old in Controls)
                old.Dispose();
            Controls.Clear();
            string[] rows = Layouts[(int)_keyboardType];
            int unit = Math.Max(1, Width / 12), height = Math.Max(1, Height / (rows.Length + 1));
            for (int r = 0; r < rows.Length; r++)
                for (int c = 0; c < rows[r].Length; c++)
                    AddKey(rows[r][c].ToString(), null, new Rectangle(c * unit + r * unit / 3, r * height, unit, height));
            int x = 0;
            foreach (var key in BottomRow)
            {
                AddKey(key.Item1, key.Item2, new Rectangle(x, rows.Length * height, key.Item3 * unit, height));
                x += key.Item3 * unit;
            }
            ShowShift();
            ResumeLayout();
        }

        private void AddKey(string text, string sends, Rectangle bounds)
        {
            var button = new MetroButton { Text = text, Tag = sends, Bounds = bounds, Theme = Theme, Style = Style, TabStop = false };
            button.Click += (s, e) => KeyPressed((string)button.Tag ?? button.Text);
            Controls.Add(button);
        }

        /// <summary>
        /// Letter keys show capitals while Shift is on.
        /// </summary>
        private void ShowShift()
        {
            foreach (Control key in Controls)
                if (key.Tag == null)
                    key.Text = _shift ? key.Text.ToUpper() : key.Text.ToLower();
        }

        private void KeyPressed(string sends)
        {
            _shift = sends.Length == 0 && !_shift;
            ShowShift();
            if (sends.Length > 0)
                UserKeyPressed?.Invoke(this, new KeyboardEventArgs(sends));
        }
    }
}
