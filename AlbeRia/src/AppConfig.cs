using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Westwind.Utilities.Configuration;


/// <summary>
///  Static Member that holds Application configurations.
///  Instead of using AppConfiguration directly, implement XSingleton
///  that exposes a specific AppConfiguration Object with typed properties
/// </summary>

static public class AppConfigManager
{

   #region Declarations

   /// <summary>
   /// Stays null until Initialize runs, so any read of Configuration before startup calls
   /// Initialize gets null.
   /// </summary>
   public static AppConfig Configuration { get; private set; } = null;

   #endregion

   /// <summary>
   ///  Initializes the Configuration System by loading the
   ///  Configuration Object from the appropriate default
   ///  standard location.
   /// </summary>
   static public void Initialize()
   {
      // Each call builds a new AppConfig, which either loads the shared file or writes a default
      // one. Calling it again replaces the instance that earlier readers may still hold.
      Configuration = new AppConfig();
   }


}

/// <summary>
///  Configuration for Process Control FrameWork. Implements config
///  using Westwind Configuration Framework.
///
///  WS defaults to App Data folder, but AppConfig over-rides to
///  Program Data \ Company Name \ Product Name folder.
/// </summary>
public class AppConfig : Westwind.Utilities.Configuration.AppConfiguration
{


    // Default Values
    private const decimal Default_RFIDReaderAntennaPowerMinimumDbm = 5;
    /// <summary>
    /// Allowed range for RFIDReaderAntennaPowerDbm is 5 to 31.5 dBm. The default of 30 lies inside
    /// it.
    /// </summary>
    private const decimal Default_RFIDReaderAntennaPowerMaximumDbm = 31.5M;

    /// <summary>
    /// Allowed range for RFIDReaderConnectionAcquiredDebounceCount is 1 to 50. The default of 10
    /// lies inside it.
    /// </summary>
    private const decimal Default_RFIDReaderConnectionAcquiredDebounceCountMax = 50;
    private const decimal Default_RFIDReaderConnectionAcquiredDebounceCountMin = 1;

    /// <summary>
    /// 30 * 1000 = 30000 ms, or 30 seconds. This is the upper bound for
    /// RFIDReaderConnectionLostDebounceMS, whose default is 8000.
    /// </summary>
    private const decimal Default_RFIDReaderConnectionLostDebounceMaxMS = 30 * 1000;
    private const decimal Default_RFIDReaderConnectionLostDebounceMinMS = 0;


    #region General
    private const string CONFIG_NAME = "AlbeRia";
    #endregion

    #region Settings

    /// <summary>
    ///  Key used for Google Maps.  If not populated, we ask for it.
    /// </summary>
    public string APIMapsKey { get; set; }
    private const string Default_APIMapsKey = "YOUR_GOOGLE_MAPS_API_KEY";

    /// <summary>
    ///  Password maintenance mode. Also may be used in other places where
    ///  forklift operators need to be limited.
    /// </summary>
    public string EngineerPassword { get; set; }
    private const string Default_EngineerPassword = "<engineer-password>";

    /// <summary>
    ///  Check for username/password failures.
    /// </summary>
    public bool RequireCredentials { get; set; }
    private const bool Default_RequireCredentials = false;

    /// <summary>
    ///  Default Application Theme Name. We store as a string,
    ///  and lookup member with Enum.TryParse
    /// </summary>
    public string ApplicationTheme { get; set; }
    private const string Default_ApplicationTheme = "Dark";

    /// <summary>
    ///  Default Applciation Style Name. We store as a string,
    ///  and lookup member with Enum.TryParse 
    /// </summary>
    public string ApplicationStyle { get; set; }
    private const string Default_ApplicationStyle = "Red";


    /// <summary>
    ///  Default item separator, typically a comma
    /// </summary>
    public string ItemSeparator { get; set; }
    private const string Default_ItemSeparator = ",";


    /// <summary>
    ///  Application State FileName to Load at Startup
    /// </summary>
    public string ApplicationStateFileName { get; set; }
    private const string Default_ApplicationStateFileName = "ApplicationState.xml";


    /// <summary>
    ///  Admin Password for screens that require login
    /// </summary>
    public string AdminPassword { get; set; }
    private const string Default_AdminPassword = "<admin-password>";


    /// <summary>
    ///  Powerlevel in dBm (Decibels per Milliwatt) for RFID Reader
    /// </summary>
    public double RFIDReaderAntennaPowerDbm { get; set; }
    private const double Default_RFIDReaderAntennaPowerDbm = 30;

    /// <summary>
    ///  RFID Sensitivity, expressed as an integer value. Application stores
    ///  this value as dB above 100 (base sensitivity)
    /// </summary>
    public int RFIDReaderAntennaSensitivity { get; set; }
    /// <summary>
    /// The default of -70 lies inside the sensitivity range of -100 to 0 set by the Min and Max
    /// defaults below.
    /// </summary>
    private const int Default_RFIDReaderAntennaSensitivity = -70;
    

    /// <summary>
    ///  Sets the RFIDReader Connection debounce acquired. Every "100 ms" the
    ///  application will send a validation ping to the reader. If this number
    ///  is exceeded, we consider the reader connected.
    /// </summary>
    public int RFIDReaderConnectionAcquiredDebounceCount { get; set; }
    private const int Default_RFIDReaderConnectionAcquiredDebounceCount = 10;

    /// <summary>
    ///  Sets the RFIDReader Connection debounce lost debounce. Every "100 ms" the
    ///  application will send a validation ping to the reader. If this number
    ///  is exceeded, we consider the reader protentially disconnected, and we
    ///  assert an extended ping to ensure it actually is still there.
    /// </summary>
    public int RFIDReaderConnectionLostDebounceMS { get; set; }
    private const int Default_RFIDReaderConnectionLostDebounceMS = 8000;


    /// <summary>
    ///  Minimum Possible power setting, in dBm, for the RFID Control
    /// </summary>
    public decimal RFIDReaderAntennaPowerMinimumDbm { get; set; }

    /// <summary>
    ///  Maximum possible power setting, in dBm, for the RFID Control
    /// </summary>
    public decimal RFIDReaderAntennaPowerMaximumDbm { get; set; }


    /// <summary>
    ///  Maximum amount of Connection Acquired Debounce Count Value
    /// </summary>
    public decimal RFIDReaderConnectionAcquiredDebounceCountMax { get; set; }

    //  Minimum amount of Connection Acquired Debounce Count Value
    public decimal RFIDReaderConnectionAcquiredDebounceCountMin { get; set; }

    /// <summary>
    ///  Sets the debounce max count value in milliseconds
    /// </summary>
    public decimal RFIDReaderConnectionLostDebounceMaxMS { get; set; }
    public decimal RFIDReaderConnectionLostDebounceMinMS { get; set; }


    /// <summary>
    ///  IP Address for RFID Reader unit - This can be retrieved from the COMMTEST.ini
    ///  file if DLL is installed at time of retrieval
    /// </summary>
    public string RFIDReaderIPAddress { get; set; }
    private const string Default_RFIDReaderIPAddress = "10.0.2.30";


    /// <summary>
    ///  Debug File Name to Auto Load
    /// </summary>
    public string DebugFileNameToAutoLoad { get; set; }
    private const string Default_DebugFileNameToAutoLoad = "debuglist.xml";


    /// <summary>
    ///  Antenna Number used by the RFID
    /// </summary>
    public int RFIDReaderAntennaNumber { get; set; }
    private const int Default_RFIDReaderAntennaNumber = 1;


    /// <summary>
    ///  Location Server Serial Port - Serial Port for Location Updates from
    ///  board level engineering location structure
    /// </summary>
    public string LocationServerSerialPort { get; set; }
    private const string Default_LocationServerSerialPort = "COM3";

    /// <summary>
    ///  Serial Port BaudRate for Location Updates
    /// </summary>
    public int LocationServerBaudRate { get; set; }
    private const int Default_LocationServerBaudRate = 115200;


    /// <summary>
    ///  Write Timeout for RFID Reader
    /// </summary>
    public int RFIDReaderAntennaWriteTimeoutMS { get; set; }
    private const int Default_RFIDReaderAntennaWriteTimeoutMS = 1000;

    /// <summary>
    ///  Read Timeout for RFID Reader (Used for ping test)
    /// </summary>
    public int RFIDReaderAntennaReadTimeoutMS { get; set; }
    private const int Default_RFIDReaderAntennaReadTimeoutMS = 1000;

    /// <summary>
    ///  Latitude Decimal Places (Decimal Places to Round off for GPS Positions
    /// </summary>
    public string GPSLatitudeDecimalPlaces { get; set; }
    /// <summary>
    /// These are stored as strings and not as numbers, so callers must parse them before rounding.
    /// </summary>
    private const string Default_GPSLatitudeDecimalPlaces = "2";

    /// <summary>
    ///  Longitude Decimal Places (Decimal Places to Round off for GPS Positions
    /// </summary>
    public string GPSLongitudeDecimalPlaces { get; set; }
    private const string Default_GPSLongitudeDecimalPlaces = "3";

    /// <summary>
    ///  TASEventHandler Trace File Name for the Database Debugging
    /// </summary>
    public string DatabaseTraceName { get; set; }
    private const string Default_DatabaseTraceName = "Database";

    /// <summary>
    /// Last Location Buffer Size
    /// </summary>
    public int LocationBufferSize { get; set; }
    private const int Default_LocationBufferSize = 1000;

    /// <summary>
    ///  Defines how long we will wait for an RFID Scan to complete before resolving the RFID Scan
    /// </summary>
    public int RFIDScanTimeMS { get; set; }
    private const int Default_RFIDScanTimeMS = 500;

    /// <summary>
    ///  Defines how long we will wait for a Map to download 
    /// </summary>
    public int MapDownloadTimeoutMS { get; set; }
    private const int Default_MapDownloadTimeoutMS = 8000;

    /// <summary>
    ///  Defines how long we will wait for a Write to happen for DB (Milliseconds)
    /// </summary>
    public int DatabaseWriteTimeoutMS { get; set; }
    private const int Default_DatabaseWriteTimeoutMS = 8000;

    /// <summary>
    ///  Center Latitude for the Boat Image.
    /// </summary>
    public double ZalreRoImageCenterLatitude { get; set; }
    private const double Default_ZalreRoImageCenterLatitude = 41.5080538512196;

    /// <summary>
    ///  Center Longitude for the Boat Image.
    /// </summary>
    public double ZalreRoImageCenterLongitude { get; set; }
    private const double Default_ZalreRoImageCenterLongitude = -85.829134757589;

    /// <summary>
    ///  Zoom Level for the Boat Image.
    /// </summary>
    public int ZalreRoImageZoomLevel { get; set; }
    private const int Default_ZalreRoImageZoomLevel = 17;

    /// <summary>
    ///  Whether to Use Loopback
    /// </summary>
    public bool LocationLoopbackEnabled { get; set; }
    private const bool Default_LocationLoopbackEnabled = false;

    /// <summary>
    ///  IP Address of the Loopback Device (LocationController)
    /// </summary>
    public string LocationLoopbackIPAddress { get; set; }
    private const string Default_LocationLoopbackIPAddress = "127.0.0.1";

    /// <summary>
    ///  Port to connect to the Loopback Device (LocationController)
    /// </summary>
    public int LocationLoopbackPort { get; set; }
    private const int Default_LocationLoopbackPort = 8123;

    /// <summary>
    ///  LocationController Update Frequency (as set) in Milliseconds. Controller won't
    ///  produce a location more often than this.
    /// </summary>
    public int LocationLoopbackUpdateFrequencyMS { get; set; }
    private const int Default_LocationLoopbackUpdateFrequencyMS = 1000;

    /// <summary>
    ///  RFID Station Name
    /// </summary>
    public string RFIDStationName { get; set; }
    private const string Default_RFIDStationName = "Test Forklift Station";

    /// <summary>
    ///  Endpoint Naming used for Core endpoint
    /// </summary>
    public string CoreControlEndPoint { get; set; }
    private const string Default_CoreControlEndPoint = "netTcp_CoreMain";


    /// <summary>
    ///  Google Maps You Are Here Marker Icon Resource.
    /// </summary>
    public string GoogleMapsYouAreHereMarkerIcon { get; set; }
    private const string Default_GoogleMapsYouAreHereMarkerIcon = "red-dot.png";

    /// <summary>
    ///  Load Status - Picked Up
    /// </summary>
    public string LoadStatusPickedUp { get; set; }
    /// <summary>
    /// These load status strings are compared as text elsewhere, so editing them changes which
    /// status names match.
    /// </summary>
    private const string Default_LoadStatusPickedUp = "In Process";

    /// <summary>
    ///  You Are Here Marker Name (It's You)
    /// </summary>
    public string GoogleMapsYouAreHereMarkerName { get; set; }
    private const string Default_GoogleMapsYouAreHereMarkerName = "Me";

    /// <summary>
    ///  Minimum RFID Antenna Number permitted in RFID control system. This is not hardware
    /// specific.
    /// </summary>
    public int RFIDReaderAntennaNumberMinimum { get; set; }
    private const int Default_RFIDReaderAntennaNumberMinimum = 1;

    /// <summary>
    ///  Maximum RFID Antenna Number permitted in RFID control system. This is not hardware
    /// specific.
    /// </summary>
    public int RFIDReaderAntennaNumberMaximum { get; set; }
    private const int Default_RFIDReaderAntennaNumberMaximum = 2;


    /// <summary>
    ///  Minimum Sensitivity for dB setting. This will be different per hardware platform.
    /// </summary>
    public int RFIDReaderAntennaSensitivityMin { get; set; }
    private const int Default_RFIDReaderAntennaSensitivityMin = -100;

    /// <summary>
    ///  Maximum Sensitivity for dB setting. This will be different per hardware platform.
    /// </summary>
    public int RFIDReaderAntennaSensitivityMax { get; set; }
    private const int Default_RFIDReaderAntennaSensitivityMax = 0;


    /// <summary>
    ///  How many characters in the instruction text can we use the small font instead of
    /// the medium font
    /// </summary>
    public int ProcessLabelSmallFontSizeCharacterCount { get; set; }
    /// <summary>
    /// The small-font threshold (120) is larger than the medium one (100). Callers should not
    /// assume the two are in ascending order.
    /// </summary>
    private const int Default_ProcessLabelSmallFontSizeCharacterCount = 120;

    /// <summary>
    ///  How many characters in the instruction text can we use the medium font instead of the
    /// large font
    /// </summary>
    public int ProcessLabelMediumFontSizeCharacterCount { get; set; }
    private const int Default_ProcessLabelMediumFontSizeCharacterCount = 100;

    /// <summary>
    ///  Should the application start in fullscreen
    /// </summary>
    public bool ApplicationFullScreen { get; set; }
    private const bool Default_ApplicationFullScreen = false;

    /// <summary>
    ///  URL for the Google Maps Icon Images
    /// </summary>
    public string GoogleMapsIconURL { get; set; }
    private const string Default_GoogleMapsIconURL = "http://maps.google.com/mapfiles/ms/icons";

    /// <summary>
    ///  Question Mark Icon
    /// </summary>
    public string GoogleMapsQuestionMarkIcon { get; set; }
    private const string Default_GoogleMapsQuestionMarkIcon = "question.png";

    public string PDFPrefix { get; set; }
    private const string Default_PDFPrefix = "http://203.0.113.10/json_api/transpo_api/GetFile.ashx?file=";

    /// <summary>
    /// The IP address for the server that contains the public facing IP we're using
    /// </summary>
    public string ExternalIPAddressServer { get; set; }
    private const string Default_ExternalIPAddressServer = "http://ifconfig.me";

    /// <summary>
    ///  Geofence for the site area
    /// </summary>
    public float ZalreroGeofenceTopLeftLatitude { get; set; }
    /// <summary>
    /// The top-left corner has the larger latitude and the smaller longitude (41.510128,
    /// -85.827370). The bottom-right corner is (41.505978, -85.821420). Swapping the corners
    /// inverts any containment test.
    /// </summary>
    private const float Default_ZalreroGeofenceTopLeftLatitude = 41.510128f;

    /// <summary>
    ///  Geofence for the site area
    /// </summary>
    public float ZalreroGeofenceTopLeftLongitude { get; set; }
    private const float Default_ZalreroGeofenceTopLeftLongitude = -85.827370f;

    public float ZalreroGeofenceBottomRightLatitude { get; set; }
    private const float Default_ZalreroGeofenceBottomRightLatitude = 41.505978f;

    public float ZalreroGeofenceBottomRightLongitude { get; set; }
    private const float Default_ZalreroGeofenceBottomRightLongitude = -85.821420f;

    public string LoadStatusReady { get; set; }
    private const string Default_LoadStatusReady = "Ready";

    public string LoadStatusLoaded { get; set; }
    private const string Default_LoadStatusLoaded = "Loaded";

    public int AssetListHeight { get; set; }
    private const int Default_AssetListHeight = 4;

    #endregion  // Settings

    /// <summary>
    ///  Sets the default in the event of a configuration loss
    /// </summary>
    public void SetDefaults()
    {

      APIMapsKey = Default_APIMapsKey;
      EngineerPassword = Default_EngineerPassword;
      RequireCredentials = Default_RequireCredentials;
      ApplicationTheme = Default_ApplicationTheme;
      ApplicationStyle = Default_ApplicationStyle;
      ItemSeparator = Default_ItemSeparator;
      ApplicationStateFileName = Default_ApplicationStateFileName;
      AdminPassword = Default_AdminPassword;
      RFIDReaderAntennaPowerDbm = Default_RFIDReaderAntennaPowerDbm;
      RFIDReaderAntennaSensitivity = Default_RFIDReaderAntennaSensitivity;
      RFIDReaderConnectionAcquiredDebounceCount = Default_RFIDReaderConnectionAcquiredDebounceCount;
      RFIDReaderConnectionLostDebounceMS = Default_RFIDReaderConnectionLostDebounceMS;
      RFIDReaderIPAddress = Default_RFIDReaderIPAddress;
      DebugFileNameToAutoLoad = Default_DebugFileNameToAutoLoad;
      RFIDReaderAntennaNumber = Default_RFIDReaderAntennaNumber;
      LocationServerSerialPort = Default_LocationServerSerialPort;
      LocationServerBaudRate = Default_LocationServerBaudRate;
      RFIDReaderAntennaWriteTimeoutMS = Default_RFIDReaderAntennaWriteTimeoutMS;
      RFIDReaderAntennaReadTimeoutMS = Default_RFIDReaderAntennaReadTimeoutMS;
      GPSLatitudeDecimalPlaces = Default_GPSLatitudeDecimalPlaces;
      GPSLongitudeDecimalPlaces = Default_GPSLongitudeDecimalPlaces;
      DatabaseTraceName = Default_DatabaseTraceName;
      LocationBufferSize = Default_LocationBufferSize;
      RFIDScanTimeMS = Default_RFIDScanTimeMS;
      MapDownloadTimeoutMS = Default_MapDownloadTimeoutMS;
      DatabaseWriteTimeoutMS = Default_DatabaseWriteTimeoutMS;

      LocationLoopbackEnabled = Default_LocationLoopbackEnabled;
      LocationLoopbackIPAddress = Default_LocationLoopbackIPAddress;
      LocationLoopbackPort = Default_LocationLoopbackPort;
      LocationLoopbackUpdateFrequencyMS = Default_LocationLoopbackUpdateFrequencyMS;
      RFIDStationName = Default_RFIDStationName;
      CoreControlEndPoint = Default_CoreControlEndPoint;
      GoogleMapsYouAreHereMarkerIcon = Default_GoogleMapsYouAreHereMarkerIcon;

      // The power and debounce bounds have decimal defaults so they can take fractional values,
      // such as the maximum of 31.5 dBm.
      RFIDReaderAntennaPowerMinimumDbm = Default_RFIDReaderAntennaPowerMinimumDbm;
      RFIDReaderAntennaPowerMaximumDbm = Default_RFIDReaderAntennaPowerMaximumDbm;

      RFIDReaderConnectionAcquiredDebounceCountMax = Default_RFIDReaderConnectionAcquiredDebounceCountMax;
      RFIDReaderConnectionAcquiredDebounceCountMin = Default_RFIDReaderConnectionAcquiredDebounceCountMin;

      RFIDReaderConnectionLostDebounceMaxMS = Default_RFIDReaderConnectionLostDebounceMaxMS;
      RFIDReaderConnectionLostDebounceMinMS = Default_RFIDReaderConnectionLostDebounceMinMS;
      LoadStatusPickedUp = Default_LoadStatusPickedUp;
      GoogleMapsYouAreHereMarkerName = Default_GoogleMapsYouAreHereMarkerName;

      RFIDReaderAntennaNumberMinimum = Default_RFIDReaderAntennaNumberMinimum;
      RFIDReaderAntennaNumberMaximum = Default_RFIDReaderAntennaNumberMaximum;

      RFIDReaderAntennaSensitivityMin = Default_RFIDReaderAntennaSensitivityMin;
      RFIDReaderAntennaSensitivityMax = Default_RFIDReaderAntennaSensitivityMax;

      ProcessLabelSmallFontSizeCharacterCount= Default_ProcessLabelSmallFontSizeCharacterCount;
      ProcessLabelMediumFontSizeCharacterCount= Default_ProcessLabelMediumFontSizeCharacterCount;

      ApplicationFullScreen = Default_ApplicationFullScreen;

      ZalreRoImageCenterLatitude = Default_ZalreRoImageCenterLatitude;
      ZalreRoImageCenterLongitude = Default_ZalreRoImageCenterLongitude;
      ZalreRoImageZoomLevel = Default_ZalreRoImageZoomLevel;

      GoogleMapsIconURL = Default_GoogleMapsIconURL;
      GoogleMapsQuestionMarkIcon = Default_GoogleMapsQuestionMarkIcon;
      PDFPrefix = Default_PDFPrefix;

      ExternalIPAddressServer = Default_ExternalIPAddressServer;
      ZalreroGeofenceTopLeftLatitude = Default_ZalreroGeofenceTopLeftLatitude;
      ZalreroGeofenceTopLeftLongitude = Default_ZalreroGeofenceTopLeftLongitude;
      ZalreroGeofenceBottomRightLatitude = Default_ZalreroGeofenceBottomRightLatitude;
      ZalreroGeofenceBottomRightLongitude = Default_ZalreroGeofenceBottomRightLongitude;

      LoadStatusReady = Default_LoadStatusReady;
      LoadStatusLoaded = Default_LoadStatusLoaded;
      AssetListHeight = Default_AssetListHeight;

      // Persists the defaults at once, which creates the config file through the overridden
      // provider. Because of this, calling SetDefaults also overwrites any settings already saved.
      Write();

    }

    /// <summary>
    /// Default constructor with no config file sets defaults, if config file initialize using app settings and config file
    /// </summary>
    public AppConfig()
    {
      // The existence check must look at the same path OnCreateDefaultProvider writes to. If the
      // name or folder changes in one place only, every start sees no file and resets all settings
      // to defaults.
      string ConfigFile = GetCommonAppDataPath();
      ConfigFile = Path.Combine(ConfigFile, $"{CONFIG_NAME}.config");
      if (!File.Exists(ConfigFile))
      {
        // First run, or the file was deleted. SetDefaults also writes the file, so the next start
        // takes the Initialize branch.
        SetDefaults();
      }
      else
      {
        // This goes through OnCreateDefaultProvider, so the values are read from the ProgramData
        // file and not from the per-user location.
        Initialize();
      }
    }

    // This seems to be used when calling Westwind.Utilities.Configuration.AppConfiguration.Write()
    // This is keeping the config file in the user's AppData, and we want it in the shared ProgramData folder so all users have
    // the same config.
    protected override IConfigurationProvider OnCreateDefaultProvider(string sectionName, object configData)
    {
      // The section name comes from the base class, while the file path is fixed to the shared
      // folder. Every user and every instance on the machine reads and writes one file.
      var config = new ConfigurationFileConfigurationProvider<AppConfig>()
      {
        ConfigurationSection = sectionName,
        ConfigurationFile = Path.Combine(GetCommonAppDataPath(), CONFIG_NAME + ".config"),
        EncryptionKey = "<encryption-key>",
        PropertiesToEncrypt = ""
      };

      // The provider writes into this folder. On a fresh machine the CompanyName/ProductName
      // subfolders do not exist yet, so they are created before the first write.
      if (!Directory.Exists(GetCommonAppDataPath()))
        Directory.CreateDirectory(GetCommonAppDataPath());
      return config;
    }

    /// <summary>  
    /// This will return the common program data folder in which  
    /// application settings shared by all users will be saved.  
    /// </summary>  
    private string GetCommonAppDataPath()
    {
      // Any character that is not allowed in a file name becomes '_'. For example, a company name
      // "A/B" becomes the folder "A_B".
      char replaceChar = '_';

      // CommonApplicationData resolves to the machine-wide data folder, not the roaming profile of
      // the current user.
      var programDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
      // The company and product names come from the assembly attributes. Changing either one moves
      // the config to a new folder, and the old settings are no longer found.
      programDataPath = Path.Combine(programDataPath, RemoveIllegalCharsInFileName(Application.CompanyName, replaceChar));
      programDataPath = Path.Combine(programDataPath, RemoveIllegalCharsInFileName(Application.ProductName, replaceChar));

      return programDataPath;
    }

    private string RemoveIllegalCharsInFileName(string fileName, char replacementChar)
    {
      // Path.GetInvalidFileNameChars includes the path separators, so a name cannot add extra
      // folder levels.
      foreach (var ch in Path.GetInvalidFileNameChars())
        fileName = fileName.Replace(ch.ToString(), replacementChar.ToString());
      return fileName;
    }



    /// <summary>
    ///  Returns the name of each public property of this data structure
    ///  together with its value, as a list.
    /// </summary>
    /// <returns>List of Property Names and Values</returns>
    public List<KeyValuePair<string, object>> GetPropertyNamesAndValues()
    {
      List<KeyValuePair<string, object>> Properties = new List<KeyValuePair<string, object>>();

      // Reflects over AppConfig, not this.GetType(), so only members visible on AppConfig are
      // listed. The list includes the public properties inherited from the Westwind base class.
      PropertyInfo[] properties = typeof(AppConfig).GetProperties(BindingFlags.Instance | BindingFlags.Public); // Specify instance and public

      foreach (PropertyInfo prop in properties)
      {
        // Get the property name
        string propertyName = prop.Name;

        // Get the property value
        object value = prop.GetValue(this); // Pass the object the property belongs to

        // Values are boxed as they are now. The list holds the password fields too, so whatever
        // displays it also exposes them.
        Properties.Add(new KeyValuePair<string, object>(propertyName, value));


      }

      return Properties;
    }


  }
