using System;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace ZalraRex
{
    public partial class MetroPasswordDialog : MetroFramework.Forms.MetroForm
    {
        private bool _passStrengthInfo = false;
        private bool _requireConfirm = false;
        public MetroPasswordDialog() : this(false, false) { }

        public MetroPasswordDialog(bool passwordStrengthInfo, bool requireConfirm)
        {
            this.InitializeComponent();
            this._passStrengthInfo = passwordStrengthInfo;
            // With the rating off, the label is blank and stays blank.
            if (!this._passStrengthInfo)
            {
                this.lblEntropyStatus.Text = "";
            }
            this._requireConfirm = requireConfirm;
            if (requireConfirm)
            {
                this.lblConfirmPassword.Visible = true;
                this.lblConfirmPasswordPrompt.Visible = true;
            }
        }

        /// <summary>
        /// Chains to the (false, false) constructor, so this form never shows the confirmation
        /// field or the strength rating.
        /// </summary>
        public MetroPasswordDialog(string FormText, string InstructionText, string PromptText, bool HideTextEntered) : this(false, false)
        {
            this.Text = FormText;
            this.lblInstructions.Text = InstructionText;
            this.lblPasswordPrompt.Text = PromptText;
            if (HideTextEntered)
            {
                this.lblPassword.PasswordChar = '*';
            }
            else
            {
                // A PasswordChar of '\0' shows the typed text as it is.
                this.lblPassword.PasswordChar = Convert.ToChar(0);
            }
        }

        private void okBtn_Click(object sender, System.EventArgs e)
        {
            // These checks run in order, and the first failure shows a message and keeps the
            // dialog open. The empty check must come first, because IsAlphaNumeric returns true
            // for an empty string. Once the match check passes, testing the first field covers
            // both.
            if (this.lblPassword.Text.Length == 0)
            {
                MetroFramework.MetroMessageBox.Show(this, "Please enter a valid password.", "Input Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else if (this._requireConfirm && this.lblConfirmPassword.Text.Length == 0)
            {
                MetroFramework.MetroMessageBox.Show(this, "Please re-enter the password to confirm it.", "Input Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else if (this._requireConfirm && !this.lblPassword.Text.Equals(this.lblConfirmPassword.Text))
            {
                MetroFramework.MetroMessageBox.Show(this, "The passwords do not match. Please try again.", "Password Matching Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else if (!this.IsAlphaNumeric(this.lblPassword.Text))
            {
                MetroFramework.MetroMessageBox.Show(this, "Please enter an alphanumeric password. Please try again.", "Input Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void passField_TextChanged(object sender, System.EventArgs e)
        {
            if (this._passStrengthInfo)
            {
                this.checkEffectiveBitSize(this.lblPassword.Text.Length);
            }
        }

        /// <summary>
        /// Returns the text whatever the dialog result was, so callers check DialogResult first.
        /// </summary>
        public string GetPassword()
        {
            return this.lblPassword.Text;
        }

        private void checkEffectiveBitSize(int passSize)
        {
            int charSetSize = 0;
            string comment = "";
            charSetSize = this.getCharSetUsed(this.lblPassword.Text);
            // The rating equals passSize × log2(charSetSize). For example, 8 characters of lower
            // case letters and digits use a set of 36, giving about 8 × 5.17 = 41 bits, which is
            // rated mediocre. An empty password gives Pow(0, 0) = 1 and so 0 bits. A very long
            // password makes Math.Pow overflow to infinity, which falls in the top band.
            double effLen = Math.Log(Math.Pow(charSetSize, (double)passSize)) / Math.Log(2);
            if (effLen <= 32)
            {
                comment = "weak;";
            }
            else if (effLen > 32 && effLen <= 64)
            {
                comment = "mediocre;";
            }
            else if (effLen > 64 && effLen <= 128)
            {
                comment = "OK;";
            }
            else if (effLen > 128)
            {
                comment = "great;";
            }
            this.lblEntropyStatus.Text = "Your password is " + comment + " it is equivalent to a " + Math.Round(effLen, 0).ToString() + "-bit key.";
        }

        /// <summary>
        /// Adds up the sizes of the character classes present, from 0 up to 93 when all four
        /// appear. Presence alone counts, so a single digit adds all 10.
        /// </summary>
        private int getCharSetUsed(string pass)
        {
            int charSize = 0;
            if (containsNumbers(pass))
            {
                charSize += 10;
            }
            if (containsLowerCaseChars(pass))
            {
                charSize += 26;
            }
            if (containsUpperCaseChars(pass))
            {
                charSize += 26;
            }
            if (containsPunctuation(pass))
            {
                charSize += 31;
            }
            return charSize;
        }

        private bool containsNumbers(string str)
        {
            Regex r = new Regex("[\\d]");
            return r.IsMatch(str);
        }

        private bool containsLowerCaseChars(string str)
        {
            Regex r = new Regex("[a-z]");
            return r.IsMatch(str);
        }

        private bool containsUpperCaseChars(string str)
        {
            Regex r = new Regex("[A-Z]");
            return r.IsMatch(str);
        }

        private bool containsPunctuation(string str)
        {
            // Matches any non-word character or an underscore, so spaces and symbols also add 31.
            Regex r = new Regex("[\\W|_]");
            return r.IsMatch(str);
        }

        private bool IsAlphaNumeric(string str)
        {
            // Any character outside ASCII letters and digits fails, including spaces and accented
            // letters. An empty string passes.
            Regex r = new Regex("[^a-zA-Z0-9]");
            return !r.IsMatch(str);
        }

        private void passField_KeyPress(object sender, KeyPressEventArgs e)
        {
            // '\r' is Enter. PerformClick raises the matching button's
            // Click.
            if (e.KeyChar == '\r')
            {
                this.btnOk.PerformClick();
            }
            else if (e.KeyChar == (char)Keys.Escape)
            {
                this.btnCancel.PerformClick();
            }
        }

        private void confirmField_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Uses the same key handling as the password field, so Enter and Escape work from
            // either box.
            if (e.KeyChar == '\r')
            {
                this.btnOk.PerformClick();
            }
            else if (e.KeyChar == (char)Keys.Escape)
            {
                this.btnCancel.PerformClick();
            }
        }
    }
}
