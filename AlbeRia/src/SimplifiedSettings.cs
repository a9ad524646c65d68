/*
 * Settings page control that binds RFID reader and theme values from the shared application
 * configuration to on-screen editors. Init takes the hosting form: it sets each editor's range and
 * precision from configuration limits, then attaches and positions the on-screen keyboard.
 * ShowingPage loads the current configuration values into the editors. HidingPage writes them back
 * and closes the keyboard, so edits reach the configuration only when the page is hidden.
 */
using System;
using System.Windows.Forms;

using ZalraRex;

using MetroFramework.Controls;

using RenleTro;

namespace AlbeRia {
	public partial class SimplifiedSettings : MetroUserControl {
		private Form _parentForm = null;

		public SimplifiedSettings() {
			InitializeComponent();
		}

		public void Init(Form parentForm) {
			// Power allows two decimal places and moves in 0.5 steps, so a value of 10.00 dBm
			// steps to 10.50.
			bigButtonNumericEditRFIDAntenna1Power.NumericUpDownControl.Maximum = AppConfigManager.Configuration.RFIDReaderAntennaPowerMaximumDbm;
			bigButtonNumericEditRFIDAntenna1Power.NumericUpDownControl.Minimum = AppConfigManager.Configuration.RFIDReaderAntennaPowerMinimumDbm;
			bigButtonNumericEditRFIDAntenna1Power.NumericUpDownControl.DecimalPlaces = 2;
			bigButtonNumericEditRFIDAntenna1Power.NumericUpDownControl.Increment = 0.5m;

			// Antenna limits are cast to decimal for the editor range; zero decimal places keeps
			// the number whole, as do the two debounce editors below.
			bigButtonNumericEditRFIDAntennaNumber.NumericUpDownControl.Maximum = (decimal)AppConfigManager.Configuration.RFIDReaderAntennaNumberMaximum;
			bigButtonNumericEditRFIDAntennaNumber.NumericUpDownControl.Minimum = (decimal)AppConfigManager.Configuration.RFIDReaderAntennaNumberMinimum;
			bigButtonNumericEditRFIDAntennaNumber.NumericUpDownControl.DecimalPlaces = 0;

			bigButtonNumericEditAcquireDebounceCount.NumericUpDownControl.Maximum = AppConfigManager.Configuration.RFIDReaderConnectionAcquiredDebounceCountMax;
			bigButtonNumericEditAcquireDebounceCount.NumericUpDownControl.Minimum = AppConfigManager.Configuration.RFIDReaderConnectionAcquiredDebounceCountMin;
			bigButtonNumericEditAcquireDebounceCount.NumericUpDownControl.DecimalPlaces = 0;

			bigButtonNumericEditLostTime.NumericUpDownControl.Maximum = AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMaxMS;
			bigButtonNumericEditLostTime.NumericUpDownControl.Minimum = AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMinMS;
			bigButtonNumericEditLostTime.NumericUpDownControl.DecimalPlaces = 0;

			// The box is checked when the theme name starts with "dark" in any letter case, so
			// "Dark" and "DARK" both match.
			bigButtonCheckBoxDarkMode.Checked = AppConfigManager.Configuration.ApplicationTheme.ToLower().StartsWith("Dark".ToLower());

			_parentForm = parentForm;

			onScreenKeyboardButton.SetParentForm(_parentForm);
			// The keyboard types into the editor that had the focus last.
			foreach (BigButtonNumericEdit edit in new[] { bigButtonNumericEditRFIDAntennaNumber, bigButtonNumericEditRFIDAntenna1Power, bigButtonNumericEditAcquireDebounceCount, bigButtonNumericEditLostTime })
				edit.NumericUpDownControl.Enter += (s, e) => onScreenKeyboardButton.FocusControl = (Control)s;
			// Places the keyboard at the form's left edge, 200 pixels above its bottom; a form at
			// (100, 50) with height 600 gives (100, 450).
			onScreenKeyboardButton.PositionKeyboard(_parentForm.Location.X, _parentForm.Location.Y + _parentForm.Height - 200);
		}

		public void ShowingPage() {
			this.bigButtonNumericEditRFIDAntennaNumber.SetValue(AppConfigManager.Configuration.RFIDReaderAntennaNumber);
			this.bigButtonNumericEditRFIDAntenna1Power.SetValue(AppConfigManager.Configuration.RFIDReaderAntennaPowerDbm);
			this.bigButtonNumericEditAcquireDebounceCount.SetValue(AppConfigManager.Configuration.RFIDReaderConnectionAcquiredDebounceCount);
			this.bigButtonNumericEditLostTime.SetValue(AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMS);
			this.bigButtonCheckBoxDarkMode.Checked = AppConfigManager.Configuration.ApplicationTheme.ToLower().StartsWith("Dark".ToLower());
		}

		public void HidingPage() {
			AppConfigManager.Configuration.RFIDReaderAntennaNumber = bigButtonNumericEditRFIDAntennaNumber.GetIntValue();
			AppConfigManager.Configuration.RFIDReaderAntennaPowerDbm = bigButtonNumericEditRFIDAntenna1Power.GetDoubleValue();
			AppConfigManager.Configuration.RFIDReaderConnectionAcquiredDebounceCount = bigButtonNumericEditAcquireDebounceCount.GetIntValue();
			AppConfigManager.Configuration.RFIDReaderConnectionLostDebounceMS = bigButtonNumericEditLostTime.GetIntValue();
			// Any theme other than a checked dark mode is stored as "Light", so a custom theme
			// name is replaced on the first hide.
			AppConfigManager.Configuration.ApplicationTheme = this.bigButtonCheckBoxDarkMode.Checked ? "Dark": "Light";
			// Closes the on-screen keyboard once the values are saved.
			this.onScreenKeyboardButton.CloseKeyboard();
		}

		private void onScreenKeyboardButton_Load(object sender, EventArgs e) {

		}

		private void lblTagAcquireDebounceTimeMS_Click(object sender, EventArgs e) {

		}
	}
}
