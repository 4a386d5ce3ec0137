' Runs the main window of an RFID gate client. On load it sets up logging, finds the reader's
' serial number on the USB bus, builds a tag manager, restores the window layout and starts the
' reader. Reader events arrive on background threads and are moved to the UI thread with
' BeginInvoke, where they update the status labels and drive a small RunState machine through
' ChangeState; entering ScanRFID starts a timed tag read. The first Idle status from the reader
' creates a core client with the reader's activation key, and that client's connection and
' authentication events set the flags that gate tag handling. Each newly accepted tag is logged to
' the core as an observation and, on success, typed into the focused window with SendKeys, while
' the options menu is guarded by a hashed password and stops and restarts the reader around the
' settings dialog.
Imports System.Threading
Imports MELLELIO.CabineTrack.TagStructure
Imports RenleTro.CabineTrack.Syritec
Imports RenleTro.CabineTrack.Syritec.Core
Imports RenleTro.FTDI
Imports RenleTro.Logger
Imports RenleTro.RFID
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.Utility


Public Class FrmMain
    ''' <summary>
    ''' States of the scan cycle. Only ScanRFID does work on entry, where it starts a read.
    ''' OrderLookup, ScanTimeout and Fault do their work on exit, ScanFinished has no actions, and
    ''' Startup is only the initial value.
    ''' </summary>
    Protected Enum RunState
        Startup
        OrderLookup
        ScanRFID
        ScanFinished
        ScanTimeout
        Fault
    End Enum

#Region "Declarations"

    ''' <summary>
    ''' Replaced by each StartRFIDReader call and set to Nothing by StopRFIDReader. Its four event
    ''' handlers are attached and detached in step with it.
    ''' </summary>
    Private RFIDReader As MXeControl
    Protected ReaderIsConnected As Boolean = False
    ''' <summary>
    ''' Set True the first time the reader reports a connection and never reset in this class. It is
    ''' used only to decide whether a later disconnect gets logged.
    ''' </summary>
    Protected HandleReaderConnectionStatusChangedWasConnected As Boolean
    ''' <summary>
    ''' Last control state received through the StatusChange event. It is written there and not read
    ''' elsewhere in this class.
    ''' </summary>
    Protected ReaderCtrlState As MXeControl.CtrlState = MXeControl.CtrlState.Initializing
    Protected mReaderSerialNbr As String
    ''' <summary>
    ''' Shared across instances. It is built on load, replaced by a new one built with the load-time
    ''' settings when several tags are seen in one batch, and set to Nothing on close.
    ''' </summary>
    Protected Shared mTagMgrs As TagManager
    Private CurrentState As RunState = RunState.Startup
    ''' <summary>
    ''' True while the options menu flow is running. While it is set, an Idle status does not
    ''' advance the state machine and tag values are neither typed out nor shown. It is cleared on a
    ''' wrong or cancelled password and once the options dialog closes.
    ''' </summary>
    Private IsMnuOptionsEntry As Boolean = False

    Private S_CoreClient As CoreClientControl
    Private mCoreIsConnected As Boolean = False
    Private mCoreIsAuthenticated As Boolean = False
    Private mMinimizeToSysTray As Boolean = False
    Private mMinToSysTrayMgr As MinToSysTrayMgr
    ''' <summary>
    ''' Set while the multiple-tag warning box is open. Tag events queued with BeginInvoke can run
    ''' while the modal box pumps messages, and those calls see this flag and leave at once.
    ''' </summary>
    Private CoreMsgDisplayed As Boolean = False
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' False when the reader was never started or has been stopped, without touching a Nothing
    ''' object.
    ''' </summary>
    Private ReadOnly Property IsReaderConnected As Boolean
        Get
            Return RFIDReader IsNot Nothing AndAlso RFIDReader.IsConnected
        End Get
    End Property

    ''' <summary>
    ''' The setter acts only on a real change, pushing the value to the tray manager and the
    ''' checkbox. The checkbox's CheckedChanged handler sets this property back, and the equality
    ''' guard ends that loop after one round.
    ''' </summary>
    Protected Property MinimizeToSysTray() As Boolean
        Get
            Return mMinimizeToSysTray
        End Get
        Set(value As Boolean)
            If value <> mMinimizeToSysTray Then
                mMinimizeToSysTray = value
                If mMinToSysTrayMgr IsNot Nothing Then
                    mMinToSysTrayMgr.Enabled = mMinimizeToSysTray
                End If
                Me.chkMinimizeToSysTray.Checked = MinimizeToSysTray
            End If
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Logging is set up first so the later steps can log. The serial number must be found before
    ''' StartRFIDReader, which reads it from the configuration. The tray manager must exist before
    ''' RestoreWindowState sets MinimizeToSysTray, otherwise the restored setting would not reach
    ''' it.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If App.Configuration.VerboseLoggingEnabled Then
            AppLogger.Add(New FileLogger(LogLevel.Debug))
        Else
            AppLogger.Add(New FileLogger(LogLevel.Warning))
        End If

        DetermineReaderSerialNbr()

        ' RescanResetTmr is in seconds and is turned into milliseconds, so a value of 3 becomes
        ' 3000. The same conversion is repeated when the manager is rebuilt and after the options
        ' dialog.
        mTagMgrs = New TagManager(0, App.Configuration.RescanResetTmr * 1000, 15000, 7500)

        mMinToSysTrayMgr = New MinToSysTrayMgr(Me, False)

        RestoreWindowState()
        chkMinimizeToSysTray.Checked = mMinToSysTrayMgr IsNot Nothing AndAlso mMinToSysTrayMgr.Enabled
        StartRFIDReader()
        Tag128Factory.Register()
    End Sub

    ''' <summary>
    ''' Find attached serial port devices and store the reader's serial number
    ''' </summary>
    Private Sub DetermineReaderSerialNbr()
        ' Every device with a matching ID overwrites the serial number and rewrites the
        ' configuration, so with several matches the last one wins. With no match, the serial
        ' number already saved in the configuration stays in use. An exception is logged as a
        ' warning and loading goes on.
        Try
            Dim lDeviceList As List(Of FTDI.DeviceInfo) = Nothing
            Dim rc As FTDI.StatusCode = Nothing

            If FTDIUSBPort.GetDeviceList(lDeviceList, rc) Then
                For Each dev In lDeviceList
                    ' The reader is picked solely by this fixed device ID value.
                    If dev.ID = &H403A629UI Then
                        mReaderSerialNbr = dev.SerialNumber
                        App.Configuration.SerialNumber = mReaderSerialNbr
                        App.Configuration.Write()
                    End If
                Next
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Warning, "{0} - {1}: error={2}", Me.Text, "Exception while reading ftdi device list", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' An empty saved rectangle, as on a first run, keeps the designer's bounds. The window state
    ''' and the tray setting are applied in every case.
    ''' </summary>
    Protected Sub RestoreWindowState()
        If Not App.Configuration.Bounds.IsEmpty Then Bounds = App.Configuration.Bounds
        WindowState = App.Configuration.WindowState
        MinimizeToSysTray = App.Configuration.MinimizeToSysTray
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub chkMinimizeToSysTray_CheckedChanged(sender As Object, e As EventArgs) Handles chkMinimizeToSysTray.CheckedChanged
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub

    ''' <summary>
    ''' The core client is shut down first, then the reader, then the tag manager is dropped, and
    ''' the layout is saved last. Both shutdown methods catch their own exceptions, so a failure in
    ''' one does not skip the later steps. Each component that is present adds a fixed 2.5 second
    ''' sleep plus its own shutdown wait on the UI thread.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            'close down the core client
            ShutdownCoreClient()

            'close down the RFID readers
            StopRFIDReader()

            'free the tag manager
            mTagMgrs = Nothing

            'last save the window position/layout stuf
            SaveWindowState()

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception during shutdown; {0}", ex)
        End Try
    End Sub

    Private Sub OnbtnMenu(sender As Object, e As EventArgs) Handles btnMenu.Click
        ' The menu opens upward from the button's top-left corner, converted to screen
        ' coordinates.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(0, 0)), ToolStripDropDownDirection.AboveRight)
    End Sub

    ''' <summary>
    ''' The typed password is checked against the installed resource code, which holds the expected
    ''' hash. On success the reader is stopped, the options dialog is shown modally and the reader
    ''' is restarted so new settings take effect. The core client is shut down only if the endpoint
    ''' name changed, and it is created again when the restarted reader next reports Idle.
    ''' </summary>
    Private Sub mnuOptions_Click(sender As Object, e As EventArgs) Handles mnuOptions.Click

        Try
            IsMnuOptionsEntry = True
            ' tells the on close method not to close the options window when user gets close code right
            Dim authCode As String = App.Configuration.InstalledResourceCode

            Dim isValid As Boolean, cancelled As Boolean = False
            isValid = CheckPasswordEntry(authCode, cancelled)
            If Not isValid Then
                Return
            End If

            'stop the RFID readers so any settings changed will initialize will be used
            StopRFIDReader()

            Using frm As New FrmOptions(Not isValid, RFIDReader)
                ' These values are captured before the dialog so that changes can be detected
                ' after it closes.
                Dim oldCoreEndPointName As String = App.Configuration.CoreEndPointName
                Dim oldAnt1TxPower_dBm As Double = App.Configuration.Ant1TxPower_dBm

                frm.ShowDialog()
                'If user changed core endpoint, shut it down
                If oldCoreEndPointName <> App.Configuration.CoreEndPointName Then
                    ShutdownCoreClient()
                End If

                'restart the RFID readers with the new user configurations
                IsMnuOptionsEntry = False

                ' This builds a new reader object from the saved settings. Because
                ' IsMnuOptionsEntry has just been cleared, the reader's first Idle status can
                ' advance the state machine again.
                StartRFIDReader()

                'apply a changed Tx power to the antenna
                If oldAnt1TxPower_dBm <> App.Configuration.Ant1TxPower_dBm Then
                    RFIDReader.TxPower = App.Configuration.Ant1TxPower_dBm
                End If

                'Switch back to defaults after saving out to file in case we disable reader in options during the same run. 
                RFIDReader.Antenna = Antennas.ANT1
                ' The existing tag manager is kept, and only its removal timeout is updated to the
                ' new rescan time in milliseconds.
                mTagMgrs.Remove_TimeOut = App.Configuration.RescanResetTmr * 1000

            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Problems starting new settings form: error={0}", ex)
        End Try

    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' When the form is minimized or maximized, RestoreBounds gives its normal-size rectangle, so a
    ''' window closed while maximized reopens with its earlier normal size as well as the maximized
    ''' state. The configuration is written to disk at once.
    ''' </summary>
    Protected Sub SaveWindowState()

        ' if the form is minimized or maximized, return its normal position.
        Dim isNormal As Boolean = (Me.WindowState = FormWindowState.Normal)

        App.Configuration.Bounds = If(isNormal, Me.Bounds, RestoreBounds)
        App.Configuration.WindowState = Me.WindowState
        App.Configuration.MinimizeToSysTray = MinimizeToSysTray
        App.Configuration.Write()
    End Sub

    ''' <summary>
    ''' Exit actions of the old state run before entry actions of the new one, and equal states are
    ''' not checked, so changing to the current state runs both again; from ScanRFID to ScanRFID,
    ''' for example, a new read starts. Both helpers catch their own exceptions, so a failed exit
    ''' step does not stop the transition.
    ''' </summary>
    Private Sub ChangeState(ByVal NewState As RunState)

        Try
            OnStateExit(CurrentState)
            CurrentState = NewState
            OnStateEntry(CurrentState)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - State change execption err={0}", ex)
        End Try
    End Sub

    Protected Sub OnStateEntry(ByVal EnteringState As RunState)
        Try

            Select Case EnteringState
                Case RunState.OrderLookup

                Case RunState.ScanRFID
                    ' Starts a read with a 5000 ms timeout. The reader later answers with either a
                    ' tags-read event or a timeout event.
                    ReadRFIDTag()

                Case RunState.ScanFinished

                Case RunState.ScanTimeout

                Case RunState.Fault

            End Select

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Exception while entering state: error={0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving ScanTimeout or Fault stops the running read before the next state's entry actions
    ''' start.
    ''' </summary>
    Protected Sub OnStateExit(ByVal ExitingState As RunState)

        Try
            Select Case ExitingState

                Case RunState.OrderLookup
                    'do not clear value during lookup so that user can check if any error is returned from server
                    lblValue.Text = String.Empty

                Case RunState.ScanTimeout
                    StopRTRReader()

                Case RunState.Fault
                    StopRTRReader()

            End Select

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Exception while exiting state: error={0}", ex)
        End Try
    End Sub

    ''' <param name="EncryptedValidPassword"></param>
    ''' <param name="Cancelled"> set to true if user pressed cancel button</param>
    Protected Function CheckPasswordEntry(ByVal EncryptedValidPassword As String, Optional ByRef Cancelled As Boolean = False) As Boolean
        ' The typed text is hashed with SHA-256 and compared to the stored value as a plain
        ' string. The result is False on a mismatch, a cancel or an exception, and only the cancel
        ' path sets Cancelled.
        Dim bIsPassword As Boolean = False

        Try
            Using displayPasswordEntryForm As New FrmEnterPassword()
                If displayPasswordEntryForm.ShowDialog() = DialogResult.OK Then
                    Dim encrypted As String = RenleTro.Utility.Security.EncryptStringSHA256(displayPasswordEntryForm.Password)
                    If encrypted = EncryptedValidPassword Then
                        bIsPassword = True
                    Else
                        MessageBox.Show("Authentication code is invalid.", "Authentication Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' The flag is cleared here because the caller returns at once on failure
                        ' without clearing it itself.
                        IsMnuOptionsEntry = False
                    End If

                Else
                    Cancelled = True
                    IsMnuOptionsEntry = False
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception checking password: error={0}", ex)
        End Try

        Return bIsPassword
    End Function

#End Region

#Region "RFID Reader Methods"

    ''' <summary>
    ''' Handlers are attached before Start so that no early event is missed. On first load
    ''' mCoreIsAuthenticated is still False, so scanning waits for the reader's Idle status rather
    ''' than starting here.
    ''' </summary>
    Private Sub StartRFIDReader()
        RFIDReader = New MXeControl

        'Add a handler for connection status changed events.
        AddHandler RFIDReader.ConnectionStatusChanged, AddressOf ReaderConnectionStatusChanged
        ' Add a handler for time-out events.
        AddHandler RFIDReader.RFIDProcessTimeout, AddressOf RFIDReader_RFIDProcessTimeout
        ' Add a handler for RFID read events.
        AddHandler RFIDReader.RFIDTagsRead, AddressOf RFIDReader_RFIDTagsRead
        ' Add a handler for status changed events.
        AddHandler RFIDReader.StatusChange, AddressOf RFIDReader_StatusChange

        RFIDReader.SerialNumber = App.Configuration.SerialNumber
        RFIDReader.Antenna = Antennas.ANT1
        RFIDReader.TxPower = App.Configuration.Ant1TxPower_dBm

        ' Start the reader.
        RFIDReader.Start()

        If mCoreIsAuthenticated And lblCoreStatus.Text = "Connected" Then
            ChangeState(RunState.ScanRFID)
        End If
    End Sub

    ''' <summary>
    ''' Stops and frees RFID readers 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StopRFIDReader()
        ' Handlers are removed first so that events raised during shutdown no longer reach the
        ' form. After the bounded shutdown and a fixed 2.5 second sleep on the calling thread, a
        ' reader that is still running is shut down once more. The field is set to Nothing even
        ' when it already was.
        Try
            If RFIDReader IsNot Nothing Then

                'Remove the handler for connection status changed events.
                RemoveHandler RFIDReader.ConnectionStatusChanged, AddressOf ReaderConnectionStatusChanged

                ' Remove the handler for time-out events.
                RemoveHandler RFIDReader.RFIDProcessTimeout, AddressOf RFIDReader_RFIDProcessTimeout

                ' Remove the handler for RFID read events.
                RemoveHandler RFIDReader.RFIDTagsRead, AddressOf RFIDReader_RFIDTagsRead

                ' Remove the handler for status changed events.
                RemoveHandler RFIDReader.StatusChange, AddressOf RFIDReader_StatusChange

                ' Release all resources used by the reader.
                RFIDReader.ShutdownWithWait(2000)
                Thread.Sleep(2500)
                If RFIDReader.IsRunning Then RFIDReader.Shutdown()

            End If
            RFIDReader = Nothing
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception stopping RFID reader: {0}", ex.Message & vbCrLf & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Raised on the reader's thread. BeginInvoke queues this same method on the UI thread, where
    ''' InvokeRequired is False and the state becomes ScanTimeout; leaving that state later stops
    ''' the read.
    ''' </summary>
    Private Sub RFIDReader_RFIDProcessTimeout(reader As MXeControl)
        Try

            If Me.InvokeRequired Then
                'make sure if called from a background thread that this method is execute on main UI thread
                Me.BeginInvoke(New MXeControl.RFIDProcessTimeoutDelegate(AddressOf RFIDReader_RFIDProcessTimeout), reader)
            Else
                ChangeState(RunState.ScanTimeout)
            End If


        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception handling RFID time out err{0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handle reading RFID tags
    ''' </summary>
    ''' <remarks>This is implemented as it was done in RTR for Core</remarks>
    Private Sub RFIDReader_RFIDTagsRead(reader As MXeControl, ByVal RFIDTags As List(Of RFIDTag))

        ' BeginInvoke queues the call and returns at once, so the reader's thread is not blocked
        ' by the message box or the core call below.
        If Me.InvokeRequired Then
            'make sure if called from a background thread that this method is execute on main UI thread
            Me.BeginInvoke(New MXeControl.RFIDTagsReadDelegate(AddressOf RFIDReader_RFIDTagsRead), reader, RFIDTags)
            Return
        End If

        ' Every delivery moves the state to ScanFinished first, even one with an empty list or
        ' without an authenticated core.
        Try


            'upon RFID Tag Recognition
            ChangeState(RunState.ScanFinished)


            'Only if there are Tags
            If RFIDTags.Count > 0 And mCoreIsAuthenticated And S_CoreClient IsNot Nothing Then

                ' When a batch holds more than one tag, the first pass of the loop shows the
                ' warning, replaces the tag manager and leaves. As a result, only batches with a
                ' single tag reach the core.
                For Each rfidTag As RFIDTag In RFIDTags
                    ' Leaves if the warning box from an earlier batch is still open.
                    If CoreMsgDisplayed Then Exit Sub

                    If RFIDTags.Count > 1 And CoreMsgDisplayed = False Then
                        CoreMsgDisplayed = True
                        MessageBox.Show("RFID Tag Reader is detecting more than one tag located too close to the receiving RFID Gate! If you have two tags per Kit please be advised that they must be separated by at least 1 meter while communicating with the RFID Gate! Try the entire operation again. Please repeat the previous steps including placing the Room Tag back on the front of the Core Cartridge!", "DualTagPositionedCloseToAntenna", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        mTagMgrs = New TagManager(0, App.Configuration.RescanResetTmr * 1000, 15000, 7500)
                        CoreMsgDisplayed = False
                        Exit Sub
                    End If

                    ' Only a return value of 0 from AddTag is processed; any other value skips the
                    ' tag.
                    If mTagMgrs.AddTag(rfidTag.FullEPCHexString) = 0 Then

                        'Get tag from Mgr
                        Dim tagInfo As Tag128 = Tag128.TryConvertTagHexToTag128(rfidTag.FullEPCHexString)
                        ' A tag whose hex string does not convert to a Tag128 is logged and
                        ' skipped, and the loop moves on to the next tag.
                        If tagInfo Is Nothing Then
                            AppLogger.LogMsg(LogLevel.Warning, "FrmMain - RFID tag {0} does not convert", rfidTag.FullEPCHexString)
                            Continue For
                        End If

                        Dim seqId As Long = CLng(tagInfo.SeqId)

                        'Have. Collect Observation
                        Dim Obs As New Observation(Now(), tagInfo.GetHexStringFull(), "RFIDTagDownload", 1, Observation.ObservationType.RFIDDownload_Direct, App.Configuration.Ant1UserId, 0, "")

                        ' The text, built from the sequence ID followed by the tag type, is typed
                        ' into the focused window with a trailing carriage return and line feed,
                        ' and is shown through lblValue's format string. This happens only after
                        ' the core accepts the observation, and not while the options flow is
                        ' running.
                        If S_CoreClient.LogObservation(Obs) = True Then
                            Dim instructionText As String = If(tagInfo IsNot Nothing, tagInfo.SeqId & tagInfo.TagType, "")

                            If IsMnuOptionsEntry = False Then
                                SendKeys.Send(instructionText & vbCrLf)
                                lblValue.Text = String.Format(lblValue.Tag.ToString(), instructionText)
                            End If
                        End If

                    End If
                Next


            End If
        Catch ex As Exception
            'if an exception happens anywhere in our event handler, just log it. This prevents RFIDReader's watchdog time out process handling routine from aborting.
            AppLogger.LogMsg(LogLevel.Debug, "FrmMain - Eixed when reading RFID tag: error={0}", ex.ToString)
        End Try
    End Sub

    Private Sub RFIDReader_StatusChange(sender As Object, state As MXeControl.CtrlState)

        Try

            If Me.InvokeRequired Then
                'make sure if called from a background thread that this method is execute on main UI thread
                Me.BeginInvoke(New MXeControl.StatusChangeDelegate(AddressOf RFIDReader_StatusChange), sender, state)
            Else

                ' The state is recorded before the connection check, so it is stored even when the
                ' reader is not connected. Control states other than the ones handled below are
                ' only recorded.
                ReaderCtrlState = state

                If IsReaderConnected Then

                    Select Case state

                        Case MXeControl.CtrlState.Idle

                            ' On Idle the state machine alternates: from ScanRFID it moves to
                            ' OrderLookup, and from any other state it moves to ScanRFID, which
                            ' starts a new read. This is how reads repeat.
                            If Not IsMnuOptionsEntry And S_CoreClient IsNot Nothing Then
                                Select Case CurrentState
                                    Case RunState.ScanRFID
                                        ChangeState(RunState.OrderLookup)
                                    Case Else
                                        ChangeState(RunState.ScanRFID)
                                End Select
                            End If

                            ' The first Idle with no core client creates one using the reader's
                            ' activation key. On that call the state machine is left unchanged,
                            ' because the client was still Nothing when checked above.
                            If S_CoreClient Is Nothing Then
                                EstablishCoreClient(RFIDReader.ActivationKey)
                            End If


                        Case MXeControl.CtrlState.ReadingTag

                            lblReaderState.Text = String.Format(lblReaderState.Tag.ToString(), "In Use")
                            lblReaderState.BackColor = Color.DarkGreen
                            lblReaderState.ForeColor = Color.Black

                        ' POST and Faulted both show the reader as not present. The state machine
                        ' is not moved here.
                        Case MXeControl.CtrlState.POST, MXeControl.CtrlState.Faulted

                            lblReaderState.Text = String.Format(lblReaderState.Tag.ToString(), "Not Present")
                            lblReaderState.BackColor = Color.Red
                            lblReaderState.ForeColor = Color.White
                            AppLogger.LogMsg(LogLevel.Debug, "RFIDReader faulted or not present. Check reader!")

                    End Select

                Else
                    lblReaderState.Text = String.Format(lblReaderState.Tag.ToString(), "Not Present")
                    lblReaderState.BackColor = Color.Red
                    lblReaderState.ForeColor = Color.White

                End If

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception handling RFID status change: error={0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handle RFID reader connection events and set component state variables accordingly
    ''' </summary>
    ''' <param name="IsConnected"></param>
    ''' <remarks></remarks>
    Private Sub ReaderConnectionStatusChanged(IsConnected As Boolean)
        ' Updates the connection flag and the reader status label on the UI thread. A disconnect
        ' after an earlier connection is only logged; no reconnect is attempted here.
        Try
            If Me.InvokeRequired Then
                'make sure if called from a background thread that this method is execute on main UI thread
                Me.BeginInvoke(New MXeControl.ConnectionStatusChangedDelegate(AddressOf ReaderConnectionStatusChanged), IsConnected)
            Else
                ReaderIsConnected = IsConnected
                AppLogger.LogMsg(LogLevel.Debug, "ReaderIsConnected {0}", ReaderIsConnected.ToString)

                If IsConnected Then
                    lblReaderStatus.Text = String.Format(lblReaderStatus.Tag.ToString(), "Connected")
                    lblReaderStatus.BackColor = Color.LimeGreen
                    lblReaderStatus.ForeColor = Color.Black

                    HandleReaderConnectionStatusChangedWasConnected = True

                Else
                    lblReaderStatus.Text = String.Format(lblReaderStatus.Tag.ToString(), "Not Present")
                    lblReaderStatus.BackColor = Color.Red
                    lblReaderStatus.ForeColor = Color.White
                    If HandleReaderConnectionStatusChangedWasConnected Then
                        AppLogger.LogMsg(LogLevel.Debug, "HandleReaderConnectionStatusChangedWasConnected {0}", HandleReaderConnectionStatusChangedWasConnected.ToString)
                    End If


                End If

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warning, "FrmMain - ReaderConnectionStatusChanged error1 {0} ", ex.Message)
        End Try
    End Sub

    Private Sub ReadRFIDTag()
        Try
            RFIDReader.StartReadTag(5000)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error starting RFID reader: error={0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The stop call is given a 1500 ms wait. It is used when leaving the ScanTimeout and Fault
    ''' states.
    ''' </summary>
    Private Sub StopRTRReader()
        Try
            RFIDReader.StopReadTagWithWait(1500)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error halting RFID tag reader: error={0}", ex)
        End Try
    End Sub
#End Region

#Region "CoreClientControl Methods"

    ''' <summary>
    ''' Any existing client is shut down and dropped after a 500 ms sleep, then a new one is built
    ''' for the configured endpoint. Handlers are attached before Start so the first connection and
    ''' authentication events are received.
    ''' </summary>
    Private Sub EstablishCoreClient(ActivationKey As String)

        Try
            If S_CoreClient IsNot Nothing Then
                S_CoreClient.Shutdown()
                Thread.Sleep(500)
                S_CoreClient = Nothing
            End If

            S_CoreClient = New CoreClientControl(App.Configuration.CoreEndPointName, ActivationKey)
            AddHandler S_CoreClient.ConnectionStatusChanged, AddressOf S_CoreClient_ConnectionStatusChanged
            AddHandler S_CoreClient.AuthenticationChanged, AddressOf S_CoreClient_AuthenticationChanged

            S_CoreClient.Start()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception establishing core client: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handlers are detached before stopping so no late events reach the form. The client is then
    ''' stopped with a bounded wait, followed by a 2.5 second sleep and a second Shutdown call. The
    ''' label shows not present even when there was no client, and the connection and authentication
    ''' flags are left as they were.
    ''' </summary>
    Private Sub ShutdownCoreClient()
        Try
            If S_CoreClient IsNot Nothing Then
                RemoveHandler S_CoreClient.ConnectionStatusChanged, AddressOf S_CoreClient_ConnectionStatusChanged
                RemoveHandler S_CoreClient.AuthenticationChanged, AddressOf S_CoreClient_AuthenticationChanged

                S_CoreClient.ShutdownWithWait(2000)
                Thread.Sleep(2500)
                S_CoreClient.Shutdown()
            End If

            S_CoreClient = Nothing

            lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString(), "Not Present")
            lblCoreStatus.BackColor = Color.Red
            lblCoreStatus.ForeColor = Color.White

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception shutting down core client: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' A Nothing response is replaced with an error response carrying a timeout message. When the
    ''' core is not connected, guidance text is added to the message after it has been logged.
    ''' </summary>
    Private Sub S_CoreClient_AuthenticationChanged(sender As Object, authResponse As CoreAuthResponse)
        Try

            If Me.InvokeRequired Then
                'make sure if called from a background thread that this method is execute on main UI thread
                Me.BeginInvoke(New CoreClientControl.AuthenticationChangedDelegate(AddressOf S_CoreClient_AuthenticationChanged), sender, authResponse)
            Else

                If authResponse Is Nothing Then
                    authResponse = New CoreAuthResponse(ErrorCode.Unk, "Did not respond within the timeout period")
                End If

                AppLogger.LogMsg(LogLevel.Debug, "FrmMain - Core authentication response: {0}", authResponse.ErrMsg.ToString)

                If mCoreIsConnected = False Then
                    authResponse.ErrMsg += vbCrLf + vbCrLf +
                        "This error occured while authenticating session with Core." + vbCrLf +
                        "Activate license and/or try stopping and then restarting this software. "
                End If

                ' True exactly when the response reports no error. This flag gates tag handling in
                ' RFIDReader_RFIDTagsRead and the direct scan start in StartRFIDReader.
                mCoreIsAuthenticated = authResponse.IsError = False

                If mCoreIsAuthenticated Then
                    lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString(), "Connected")
                    lblCoreStatus.BackColor = Color.LimeGreen
                    lblCoreStatus.ForeColor = Color.Black
                    If lblReaderState.Text = "Not Present" Then
                        ChangeState(RunState.ScanRFID)
                    End If
                Else
                    lblCoreStatus.Text = String.Format(lblCoreStatus.Tag.ToString(), "Not Present")
                    lblCoreStatus.BackColor = Color.Red
                    lblCoreStatus.ForeColor = Color.White
                End If

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception handling core authentication change: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only records the connection flag, which the authentication handler checks to decide whether
    ''' to add guidance text. The core status label is driven by authentication, not by this event.
    ''' </summary>
    Private Sub S_CoreClient_ConnectionStatusChanged(ByVal sender As Object, ByVal IsConnected As Boolean)
        Try
            If Me.InvokeRequired Then
                'make sure if called from a background thread that this method is execute on main UI thread
                Me.BeginInvoke(New CoreClientControl.ConnectionStatusChangedDelegate(AddressOf S_CoreClient_ConnectionStatusChanged), sender, IsConnected)
            Else

                AppLogger.LogMsg(LogLevel.Debug, "CoreIsConnected {0}", IsConnected.ToString)

                mCoreIsConnected = IsConnected
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "FrmMain - Exception handling core connection status change: {0}", ex.Message + vbCrLf + ex.ToString)
        End Try
    End Sub

#End Region


End Class
