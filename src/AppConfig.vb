' Holds the scan station's settings as one object and fills every property with a built-in default
' when it is constructed. It binds that object to a Settings.xml file in the machine-wide
' application data folder, through a provider it creates when the base class asks for one. The App
' class builds the single shared instance once and calls Initialize to load the file. If loading
' throws, App moves the bad file aside under a new name and starts again from defaults.
Imports RenleTro.CabineTrack.Syritec.Core

Public Class AppConfig
    Inherits Westwind.Utilities.Configuration.AppConfiguration

    Friend Const SYRITEC_PROD_SERVICE_NAME As String = "SyritecCabinetsService"



    Private Const DEF_GUI_STARTUP_NORMAL As Boolean = False

    Private Const DEF_FILE_ENCRYPTION_KEY As String = "YOUR_FILE_ENCRYPTION_KEY"


    Private Const DEF_STATION_IP_ADRS As String = "172.16.0.2"
    Private Const DEF_STATION_CIDR As Byte = 24
    Private Const DEF_CORE_ENDPT_NAME As String = "netTcp_CoreMain"

    '------------------------

    'Default Fixed Addrs's
    Private Const DEF_GATE_ENDPT_IP As String = "172.16.0.10"
    Private Const DEF_GATE_INT_IP As String = "172.16.0.10"
    Private Const DEF_GATE_DNS_IP As String = "0.0.0.0"


    Private Const DEF_GATE_SERVER_IP_ADDRESS As String = "192.68.0.176"
    Private Const DEF_GATE_SERVER_IP_PORT As Integer = 14221


    ''' <summary>
    ''' Given in milliseconds but stored in whole seconds: SetDefaults divides it by 1000, so 60000
    ''' becomes a TransferScanTimeout_sec of 60.
    ''' </summary>
    Private Const DEF_SCAN_TIMEOUT_MS As Integer = 60000        '1 minute

    Private Const DEF_IMPINJ_ADRS As String = "172.16.0.2"
    Private Const DEF_IMPINJ_READ_MODE As String = "AutoSet"
    Private Const DEF_IMPINJ_SEARCH_MODE As String = "Dual_Target"

    Private Const DEF_IMPINJ_SESSION As String = "Session1"
    Private Const DEF_IMPINJ_USER_ID As String = "000"


    Private Const DEF_IMPINJ_TOR_DBM As Double = 22
    Private Const DEF_IMPINJ_SENS_DBM As Integer = -70

    Private Const DEF_COM_PORT As String = "COM1"

    'G400
    Private Const DEF_G400_USE As Boolean = False
    Private Const DEF_G400_IP As String = "172.16.0.3"
    Private Const DEF_G400_PORT As Integer = 14220


    Private Const DEF_USE_AUDIO As Boolean = True

    Private Const DEF_WKSTATN_SERIAL_NUM As String = ""


    Private Const DEF_STRTUP_MINIMIZE_TO_SYSTRAY As Boolean = False
    Private Const DEF_Rescan_Tmr As Integer = 30


    ''' <summary>
    ''' A ReadOnly field rather than a Const because a Rectangle structure cannot be declared as a
    ''' constant; the default has zero width and height.
    ''' </summary>
    Private ReadOnly DEF_GUI_BOUNDS As Rectangle = New Rectangle(0, 0, 0, 0)
    Private Const DEF_GUI_STARTUP_STATE As FormWindowState = Windows.Forms.FormWindowState.Normal


    ''' <summary>
    ''' Each public read-write property below is one setting that the provider reads from and writes
    ''' to the file, starting from the value SetDefaults gives it.
    ''' </summary>
    Public Property VerboseLoggingEnabled As Boolean
    Public Property InstalledResourceCode As String

    Public Property AssemblyVersionPublic As String

    Public Property HostServerIPAdrs As String
    Public Property HostServerPort As Integer

    Public Property TransferScanTimeout_sec As Integer
    Public Property Impinj_Reader_Address As String
    Public Property RFID_ReaderMode As String

    Public Property RFID_SearchMode As String
    Public Property RFID_Session As String


    Public Property Ant1TxPower_dBm As Double
    Public Property Ant1RxSens_dBm As Integer
    Public Property Ant1Enabled As Boolean
    Public Property Ant1UserId As String

    Public Property Ant2TxPower_dBm As Double
    Public Property Ant2RxSens_dBm As Integer
    Public Property Ant2Enabled As Boolean
    Public Property Ant2UserId As String

    Public Property Ant3TxPower_dBm As Double
    Public Property Ant3RxSens_dBm As Integer
    Public Property Ant3Enabled As Boolean
    Public Property Ant3UserId As String

    Public Property Ant4TxPower_dBm As Double
    Public Property Ant4RxSens_dBm As Integer
    Public Property Ant4Enabled As Boolean
    Public Property Ant4UserId As String

    Public Property StationIPAdrs As String
    ''' <summary>
    ''' Prefix length of the station's network mask in CIDR form, so the default of 24 means the
    ''' first 24 bits are the network part, a mask of 255.255.255.0.
    ''' </summary>
    Public Property StationCIDR As Byte
    Public Property StationGateway As String

    Public Property CoreEndPointName As String

    Public Property UserG400 As Boolean
    Public Property G400IPAddress As String
    Public Property G400IPPort As Integer

    Public Property DNS_1 As String
    Public Property DNS_2 As String

    Public Property UseAudio As Boolean

    Public Property SerialNumber As String
    Public Property MinimizeToSysTray As Boolean

    Public Property RescanResetTmr As Integer

    Public Property Bounds As Rectangle
    Public Property WindowState As FormWindowState

    ''' <summary>
    ''' Overwrites every setting with its default. The constructor calls it so that a new instance
    ''' is complete before Initialize loads any file values over it.
    ''' </summary>
    Public Sub SetDefaults()
        ' if you make property changes after Load you need to call Save() to persist.
        If (True) Then

            InstalledResourceCode = "CABINETRACK_SCAN_STATION"
            VerboseLoggingEnabled = False
            StationIPAdrs = DEF_STATION_IP_ADRS
            StationCIDR = DEF_STATION_CIDR
            ' The gateway default reuses the internal gate constant, while the first DNS server
            ' takes the gate endpoint constant; both constants hold the same value here.
            StationGateway = DEF_GATE_INT_IP

            CoreEndPointName = DEF_CORE_ENDPT_NAME

            UserG400 = DEF_G400_USE
            G400IPAddress = DEF_G400_IP
            G400IPPort = DEF_G400_PORT

            DNS_1 = DEF_GATE_ENDPT_IP
            DNS_2 = DEF_GATE_DNS_IP

            HostServerIPAdrs = DEF_GATE_SERVER_IP_ADDRESS

            HostServerPort = DEF_GATE_SERVER_IP_PORT
            ' Integer division drops any remainder, so a millisecond default that is not a whole
            ' number of seconds is rounded down.
            TransferScanTimeout_sec = DEF_SCAN_TIMEOUT_MS \ 1000
            Impinj_Reader_Address = DEF_IMPINJ_ADRS
            RFID_ReaderMode = DEF_IMPINJ_READ_MODE
            RFID_SearchMode = DEF_IMPINJ_SEARCH_MODE
            RFID_Session = DEF_IMPINJ_SESSION

            UseAudio = DEF_USE_AUDIO

            ' All four antennas start enabled, with the same transmit power, receive sensitivity
            ' and user id; each antenna's values can then be changed on their own.
            Ant1TxPower_dBm = DEF_IMPINJ_TOR_DBM
            Ant1RxSens_dBm = DEF_IMPINJ_SENS_DBM
            Ant1Enabled = True
            Ant1UserId = DEF_IMPINJ_USER_ID

            Ant2TxPower_dBm = DEF_IMPINJ_TOR_DBM
            Ant2RxSens_dBm = DEF_IMPINJ_SENS_DBM
            Ant2Enabled = True
            Ant2UserId = DEF_IMPINJ_USER_ID

            Ant3TxPower_dBm = DEF_IMPINJ_TOR_DBM
            Ant3RxSens_dBm = DEF_IMPINJ_SENS_DBM
            Ant3Enabled = True
            Ant3UserId = DEF_IMPINJ_USER_ID

            Ant4TxPower_dBm = DEF_IMPINJ_TOR_DBM
            Ant4RxSens_dBm = DEF_IMPINJ_SENS_DBM
            Ant4Enabled = True
            Ant4UserId = DEF_IMPINJ_USER_ID

            SerialNumber = DEF_WKSTATN_SERIAL_NUM
            MinimizeToSysTray = DEF_STRTUP_MINIMIZE_TO_SYSTRAY
            RescanResetTmr = DEF_Rescan_Tmr

            Bounds = DEF_GUI_BOUNDS
            WindowState = DEF_GUI_STARTUP_STATE

        End If
    End Sub

    ''' <summary>
    ''' Only fills in defaults; the file is read later, when Initialize is called, as App does.
    ''' </summary>
    Sub New()
        SetDefaults()
    End Sub

    ''' <summary>
    ''' Called by the base class when it needs a provider for this section; this is where the file
    ''' location and the encryption settings for the file are chosen.
    ''' </summary>
    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As Westwind.Utilities.Configuration.IConfigurationProvider
        'Make sure the default path is created
        If Not IO.Directory.Exists(GlobalFunctions.GetLocal_App_Data_folder) Then
            IO.Directory.CreateDirectory(GlobalFunctions.GetLocal_App_Data_folder)
        End If


        ' The settings file is placed in the folder ensured just above, so a first run writes into
        ' a newly created directory instead of failing on a missing path.
        Dim Provider = New Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of AppConfig)() With {
            .ConfigurationSection = sectionName,
            .ConfigurationFile = System.IO.Path.Combine(GlobalFunctions.GetLocal_App_Data_folder, "Settings.xml"),
            .EncryptionKey = DEF_FILE_ENCRYPTION_KEY,
            .PropertiesToEncrypt = ""
            }
        Return Provider
    End Function

End Class


''' <summary>
''' Owns the process-wide settings instance. Its shared constructor runs once, before the first use
''' of any App member, so callers get an instance that has already been initialized.
''' </summary>
Public Class App

    ''' <summary>
    ''' An exception from the rename or the second Initialize is not caught; a failed shared
    ''' constructor makes every later access to App throw a TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        Configuration = New AppConfig()
        Try
            Configuration.Initialize()
        Catch ex As Exception
            ' OnCreateDefaultProvider created the provider during the failed Initialize, so it is
            ' the file provider and holds the path of the file that could not be loaded.
            Dim fileName As String = DirectCast(Configuration.Provider, Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
            ' The new name holds the day, in the yyyy_MM_dd format. If a file of that day is already
            ' there, the time is added, so the earlier file is kept.
            Dim newFileName = IO.Path.Combine(System.IO.Path.GetDirectoryName(fileName), String.Format("{0}{1}.xml", "Settings_Invalid_", Now.ToString("yyyy_MM_dd")))
            ' ChangeExtension with Nothing strips the .xml extension, so the time of day, down to
            ' milliseconds, is appended before the extension is added back.
            If IO.File.Exists(newFileName) Then newFileName = IO.Path.ChangeExtension(newFileName, Nothing) & Now.ToString("_HH_mm_ss_fff") & ".xml"
            IO.File.Move(fileName, newFileName)

            ' A new instance is used so that no values half-read from the bad file carry over;
            ' with the old file moved away, this Initialize no longer reads it.
            Configuration = New AppConfig()
            Configuration.Initialize()
            ' The warning is logged unconditionally and names the renamed file so it can be
            ' inspected later.
            RenleTro.Logger.AppLogger.LogMsgUncond(RenleTro.Logger.LogLevel.Warning, "Invalid settings file found. Renamed to '{0}' and reinitialized.", newFileName)
        End Try
    End Sub


    Public Shared Property Configuration As AppConfig


    ''' <summary>
    ''' Returns the same folder that holds Settings.xml.
    ''' </summary>
    Public Shared ReadOnly Property CommonAppDataPath As String
        Get
            Return GetLocal_App_Data_folder()
        End Get
    End Property

End Class
