using System.Windows.Forms;
using MetroFramework.Controls;

namespace ZalraRex
{
    /// <summary>
    /// A check box drawn as one large toggle button, for touch screens.
    /// </summary>
    public class BigButtonCheckBox : MetroUserControl
    {
        private readonly MetroCheckBox _box = new MetroCheckBox { Appearance = Appearance.Button, Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter };

        public BigButtonCheckBox()
        {
            _box.CheckedChanged += (s, e) => _box.Text = _box.Checked ? "\u2714" : "";
            Controls.Add(_box);
        }

        public bool Checked
        {
            get { return _box.Checked; }
            set { _box.Checked = value; }
        }
    }
}
