using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using MetroFramework;
using MetroFramework.Controls;
using ZalraRex;

namespace AlbeRia
{
    /// <summary>
    /// The All-settings page: lists every value of the configuration (AppConfig), lets each be edited and
    /// saves them to the configuration file.
    /// </summary>
    public class SettingsManager : MetroUserControl
    {
        private const string DEVICE = "Settings";

        private readonly MetroGrid _grid = new MetroGrid { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false };
        private readonly MetroButton _btnSave = new MetroButton { Text = "Save Settings", Dock = DockStyle.Bottom, Height = 40 };

        public event EnhancedEventHandler SettingsSavedEvent;

        public SettingsManager()
        {
            _grid.Columns.Add("Setting", "Setting");
            _grid.Columns.Add("Value", "Value");
            _grid.Columns[0].ReadOnly = true;
            _grid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            _grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            _btnSave.Click += btnSave_Click;
            Controls.Add(_grid);
            Controls.Add(_btnSave);
        }

        /// <summary>
        /// Reads the configuration file again; throws a TraceException when it can't be read.
        /// </summary>
        public static void LoadSettings()
        {
            if (AppConfigManager.Configuration == null)
                AppConfigManager.Initialize();
            if (!AppConfigManager.Configuration.Read())
                throw new TraceException(DEVICE, "Failed to load settings: {0}", AppConfigManager.Configuration.ErrorMessage);
        }

        /// <summary>
        /// Writes the configuration file; throws a TraceException when it can't be written.
        /// </summary>
        public static void SaveSettings()
        {
            if (!AppConfigManager.Configuration.Write())
                throw new TraceException(DEVICE, "Failed to save settings: {0}", AppConfigManager.Configuration.ErrorMessage);
        }

        /// <summary>
        /// Fills the page with each setting that can be edited as text.
        /// </summary>
        public void Init()
        {
            _grid.Rows.Clear();
            foreach (KeyValuePair<string, object> setting in AppConfigManager.Configuration.GetPropertyNamesAndValues())
            {
                if (Editable(typeof(AppConfig).GetProperty(setting.Key)))
                    _grid.Rows.Add(setting.Key, Convert.ToString(setting.Value, CultureInfo.InvariantCulture));
            }
        }

        private static bool Editable(PropertyInfo property)
        {
            Type type = property.PropertyType;
            return property.CanWrite && property.GetSetMethod() != null &&
                   (type == typeof(string) || type == typeof(decimal) || type.IsPrimitive || type.IsEnum);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            AppConfig config = AppConfigManager.Configuration;
            foreach (DataGridViewRow row in _grid.Rows)
            {
                PropertyInfo property = typeof(AppConfig).GetProperty((string)row.Cells[0].Value);
                string text = Convert.ToString(row.Cells[1].Value) ?? "";
                try
                {
                    Type type = property.PropertyType;
                    property.SetValue(config, type.IsEnum ? Enum.Parse(type, text) : Convert.ChangeType(text, type, CultureInfo.InvariantCulture));
                }
                catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is ArgumentException)
                {
                    MetroMessageBox.Show(this, $"\"{text}\" is not a valid value for {property.Name}.", "Invalid Setting", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }

            try
            {
                SaveSettings();
            }
            catch (TraceException ex)
            {
                MetroMessageBox.Show(this, ex.Message, "Save Failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            SettingsSavedEvent?.Invoke(new EventParams());
        }
    }
}
