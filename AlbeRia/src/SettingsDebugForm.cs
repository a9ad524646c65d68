using System;
using System.Windows.Forms;
using MetroFramework;
using MetroFramework.Forms;

using ZalraRex;

using LocationControllerDriver;

namespace AlbeRia
{
    /// <summary>
    /// Class SettingsDebugForm.
    /// </summary>
    /// <seealso cref="MetroFramework.Forms.MetroForm" />
    public partial class SettingsDebugForm : MetroForm
    {
    #region Public Events

        /// <summary>
        /// Occurs when [logout event].
        /// </summary>
        public event EnhancedEventHandler LogoutEvent;
        /// <summary>
        /// Occurs when [settings saved event].
        /// </summary>
        public event EnhancedEventHandler SettingsSavedEvent;

    #endregion

    #region Public Methods

        /// <summary>
        /// Designer-built layout, with a fixed single border and an Aero shadow set after
        /// InitializeComponent.
        /// </summary>
        public SettingsDebugForm()
        {
            InitializeComponent();

            this.BorderStyle = MetroFramework.Forms.MetroFormBorderStyle.FixedSingle;
            this.ShadowType = MetroFormShadowType.AeroShadow;
        }

        /// <summary>
        /// Initializes the specified io container.
        /// </summary>
        /// <param name="ioContainer">The io container.</param>
        public void Init( IOContainer ioContainer )
        {
            try
            {
                // Initialize the system debug window with the configured debug file.  Note that it may have been disabled, in which case the filename will be empty.
                systemDebug.Init( AppConfigManager.Configuration.DebugFileNameToAutoLoad );

                // Init the serialLocationController device debug widget.
                // Both the serial device and the loopback (TCP) source are TAIP controllers, so the
                // widget shows the TAIP traffic of either.
                if (ioContainer.LocationController is TAIPLocationController)
                {
                    locationServerSerialDebug.Init( (TAIPLocationController)ioContainer.LocationController );
                }
                
                // Let the SettingsManager itialize.
                settingsManager.Init();
                simplifiedSettings.Init(this);

                // Attach a handler to the SettingsManager saved event.
                settingsManager.SettingsSavedEvent += settingsManager_SettingsSavedEvent;

                // Remember the initial tab page and show the settings page.
                tabControl.Tag = tabControl.SelectedTab;
                // The settings page is shown on open, so its ShowingPage hook is called here
                // because no tab change event fires for it.
                simplifiedSettings.BringToFront();
                simplifiedSettings.ShowingPage();
            }
            catch (Exception ex)
            {
                // Any failure here is only traced and swallowed, so steps after the failing one
                // are skipped and the form can still be shown part-initialised.
                TraceException trapException = new TraceException("Manual Control", "Error Loading Manual Control: {0}", ex.Message);
            }
        }

    #endregion

    #region Private Methods

        /// <summary>
        /// Handles the SettingsSavedEvent event of the settingsManager control.
        /// </summary>
        /// <param name="e">The <see cref="IEventArgs">SettingsSavedEvent EventArgs</see> instance containing the event data.</param>
        private void settingsManager_SettingsSavedEvent( IEventArgs e )
        {
            // Relays the manager's save as a fresh EventParams, so listeners do not receive the
            // manager's own event data.
            SettingsSavedEvent?.Invoke( new EventParams() );
        }

        /// <summary>
        /// Handles the Click event of the btnLogout control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void btnLogout_Click( object sender, EventArgs e )
        {
            LogoutEvent?.Invoke( new EventParams() );
        }
                
        
        /// <summary>
        /// Handles the Click event of the btnBack control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void btnBack_Click( object sender, EventArgs e )
        {
            // Set the theme back to the normal theme, in case we've changed it.
            if( tabControl.SelectedTab == tabPageSettings )
            {
                simplifiedSettings.HidingPage();
                SettingsManager.SaveSettings();
                SettingsSavedEvent?.Invoke( new EventParams() );
                // Restores the configured theme only when leaving from the settings page, after
                // the settings are saved, so the saved theme value is what gets applied.
                this.Theme = (MetroThemeStyle)Enum.Parse( typeof( MetroThemeStyle ), AppConfigManager.Configuration.ApplicationTheme );   // We should re-set the theme to the settings theme because the settings screen will change the global theme in order to view different themes.
                ApplicationData.Theme = this.Theme;
            }
            // The form is hidden rather than closed, so its controls, handlers and tab state stay
            // alive for the next time it is shown.
            this.Hide();
        }

        /// <summary>
        /// Handles the SelectedIndexChanged event of the tabControl control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void tabControl_SelectedIndexChanged( object sender, EventArgs e )
        {
            // Are we now showing the settings page?
            if (this.tabControl.SelectedTab == tabPageSettings)
            {
                simplifiedSettings.ShowingPage();
            }
            else
            {         // We're leaving the settings page - restore the configured theme
                // Tag holds the tab that was selected before this change; Init seeds it and the
                // end of this handler updates it. Without it a leave from the settings page could
                // not be told apart from a move between other tabs.
                TabPage prevTab = ( TabPage )this.tabControl.Tag;
                if( prevTab == tabPageSettings )
                {
                    simplifiedSettings.HidingPage();  
                    SettingsManager.SaveSettings();
                    SettingsSavedEvent?.Invoke( new EventParams() );
                    // Enum.Parse throws if the configured theme name is not a MetroThemeStyle
                    // member; this handler has no catch.
                    this.Theme = (MetroThemeStyle)Enum.Parse( typeof( MetroThemeStyle ), AppConfigManager.Configuration.ApplicationTheme );   // We should re-set the theme to the settings theme because the settings screen will change the global theme in order to view different themes.
                    ApplicationData.Theme = this.Theme;
                }                
            }
            // The all-settings page shows the values as they are now, edits of the settings page included.
            if (this.tabControl.SelectedTab == tabPageAllSettings)
                settingsManager.Init();
            // Remember the settings page we're now on.
            this.tabControl.Tag = this.tabControl.SelectedTab;
        }

    #endregion
    }
}
