/*
 * A button that shows a floating keyboard form owned by a parent form, centres it horizontally
 * over that form, and then gives focus back to a chosen control so the typed keys land there.
 * SetParentForm and FocusControl should be set before the first click. With a null parent, the
 * form is shown without an owner and is not centred.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ZalraRex
{
    public partial class OnScreenKeyboardButton : MetroFramework.Controls.MetroUserControl
    {
        public OnScreenKeyboardButton()
        {
            InitializeComponent();
            oskf = new OnScreenKeyboardForm();
        }

        public void SetParentForm(Form parentForm)
        {
            _parentForm = parentForm;
        }

        private OnScreenKeyboardForm oskf;
        private Control _focusControl;
        private Form _parentForm;

        public Control FocusControl
        {
            get { return _focusControl; }
            set { _focusControl = value; }
        }

        public void PositionKeyboard(int X, int Y)
        {
            oskf.Location = new System.Drawing.Point(X, Y);
        }

        public void CloseKeyboard()
        {
            oskf.Close();
        }

        public void ShowKeyboard()
        {
            try
            {
                if (!oskf.Visible)
                {
                    oskf.Show(_parentForm);
                }
                if (_parentForm != null)
                {
                    // Centres the keyboard over the parent's client width, offset by the parent's
                    // screen X. For example, a client width of 1200 and a keyboard width of 1000
                    // give (1200-1000)/2 = 100, and a parent at X = 50 gives Left = 150.
                    oskf.Left = (_parentForm.ClientSize.Width - oskf.Width) / 2 + _parentForm.Location.X;
                }
            }
            catch (Exception)
            {
                // If showing fails, for example after Close has disposed the modeless form, a
                // fresh form is built and shown once more. The fresh form drops any position set
                // through PositionKeyboard, and a second failure is only traced.
                try
                {
                    oskf = new OnScreenKeyboardForm();
                    oskf.Show(_parentForm);
                    if (_parentForm != null)
                    {
                        oskf.Left = (_parentForm.ClientSize.Width - oskf.Width) / 2 + _parentForm.Location.X;
                    }
                }
                catch (Exception ex)
                {
                    new TraceEntry("OnScreenKeyboardButton Error: " + ex.Message, System.Diagnostics.TraceLevel.Info, "ZalraRex");
                }
            }

            // Focus goes back to the target control because the keyboard form sends keys to
            // whichever control has focus.
            if (_focusControl != null)
            {
                _focusControl.Focus();
            }
        }

        private void btnOnScreenKeyboard_Click(object sender, EventArgs e)
        {
            ShowKeyboard();
        }
    }
}
