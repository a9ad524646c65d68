/*
 * A topmost keyboard window that turns each key pressed on its keyboard control into SendKeys
 * input for the focused control, while refusing activation itself so that focus stays in the
 * target.
 */
using System;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class OnScreenKeyboardForm : MetroFramework.Forms.MetroForm
    {
        private const int WS_EX_NOACTIVATE = 0x08000000;
        private const int WM_MOUSEACTIVATE = 0x0021;
        private const int MA_NOACTIVATE = 3;

        public OnScreenKeyboardForm()
        {
            InitializeComponent();
        }

        private void OnScreenKeyboardForm_Load(object sender, EventArgs e)
        {
            // Subscribed in Load, so each form instance attaches the handler once.
            onScreenKeyboardcontrol1.UserKeyPressed += onScreenKeyboardcontrol1_UserKeyPressed;
        }

        void onScreenKeyboardcontrol1_UserKeyPressed(object sender, KeyboardEventArgs e)
        {
            // The string is read with SendKeys syntax, so characters such as + ^ % ~ and braces
            // carry special meanings.
            SendKeys.Send(e.KeyboardKeyPressed);
        }

        /// <summary>
        /// The WS_EX_NOACTIVATE extended style keeps the window from becoming the active window
        /// when it is clicked.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams cp = base.CreateParams;
                cp.ExStyle |= WS_EX_NOACTIVATE;
                return cp;
            }
        }

        /// <summary>
        /// Answering WM_MOUSEACTIVATE with MA_NOACTIVATE stops a click from activating the form;
        /// all other messages go to the base handler.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_MOUSEACTIVATE)
                m.Result = (IntPtr)MA_NOACTIVATE;
            else
                base.WndProc(ref m);
        }

        private void lblClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
