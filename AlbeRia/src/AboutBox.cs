using System;
using System.Reflection;
using System.Windows.Forms;
using MetroFramework.Controls;
using MetroFramework.Forms;

namespace AlbeRia
{
    /// <summary>
    /// Shows the program's name and version and a description set by the caller (the station name).
    /// </summary>
    public class AboutBox : MetroForm
    {
        private readonly MetroLabel _lblProduct = new MetroLabel { Dock = DockStyle.Top, Height = 30 };
        private readonly MetroLabel _lblVersion = new MetroLabel { Dock = DockStyle.Top, Height = 30 };
        private readonly MetroLabel _lblDescription = new MetroLabel { Dock = DockStyle.Top, Height = 60 };
        private readonly MetroButton _btnOK = new MetroButton { Text = "OK", Dock = DockStyle.Bottom, Height = 40 };

        public AboutBox()
        {
            Assembly assembly = Assembly.GetExecutingAssembly();
            Text = "About " + Application.ProductName;
            Width = 420;
            Height = 260;
            StartPosition = FormStartPosition.CenterParent;
            _lblProduct.Text = Application.ProductName;
            _lblVersion.Text = "Version " + assembly.GetName().Version;
            _btnOK.Click += (sender, e) => Close();
            AcceptButton = _btnOK;
            Controls.Add(_lblDescription);
            Controls.Add(_lblVersion);
            Controls.Add(_lblProduct);
            Controls.Add(_btnOK);
        }

        public string Description
        {
            get { return _lblDescription.Text; }
            set { _lblDescription.Text = value; }
        }
    }
}
