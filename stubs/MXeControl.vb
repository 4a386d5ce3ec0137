' Stand-in for the RFID reader on the FTDI port (a device). It runs on its own thread and is fed
' from STANDIN_DIR: Start opens the device whose serial number stands in devices.txt, and each read
' window looks a few times a second at field.txt, the EPCs of the tags now in the field, one a line.
Imports System.Threading

Namespace RenleTro.RFID.ThingMagic

    Public Enum Antennas
        ANT1 = 1
        ANT2
        ANT3
        ANT4
    End Enum

    Public Class MXeControl

        Public Enum CtrlState
            Initializing
            POST
            Idle
            ReadingTag
            Faulted
        End Enum

        Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
        Public Delegate Sub RFIDProcessTimeoutDelegate(ByVal reader As MXeControl)
        Public Delegate Sub RFIDTagsReadDelegate(ByVal reader As MXeControl, ByVal RFIDTags As List(Of RFIDTag))
        Public Delegate Sub StatusChangeDelegate(ByVal sender As Object, ByVal state As CtrlState)

        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
        Public Event RFIDTagsRead As RFIDTagsReadDelegate
        Public Event StatusChange As StatusChangeDelegate

        ''' <summary>How often the field is looked at during a read window.</summary>
        Private Const POLL_MS As Integer = 200
        ''' <summary>An idle reader reports Idle again after this long without a read.</summary>
        Private Const IDLE_REPORT_MS As Integer = 1000

        Private mThread As Thread
        Private mShutdown As Boolean
        Private mReadWindowMs As Integer
        Private mStopRead As Boolean
        Private mIsReading As Boolean

        Public Property SerialNumber As String
        Public Property Antenna As Antennas
        Public Property TxPower As Double
        Public ReadOnly Property IsConnected As Boolean

        ''' <summary>The stand-in holds no activation key of its own.</summary>
        Public ReadOnly Property ActivationKey As String = String.Empty

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return mThread IsNot Nothing AndAlso mThread.IsAlive
            End Get
        End Property

        Public Sub Start()
            mShutdown = False
            mThread = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "MXeControl"}
            mThread.Start()
        End Sub

        ''' <summary>Starts a read window of the given length; it ends on the first tags or times out.</summary>
        Public Sub StartReadTag(ByVal timeoutMs As Integer)
            mStopRead = False
            mReadWindowMs = timeoutMs
        End Sub

        Public Sub StopReadTagWithWait(ByVal waitMs As Integer)
            mReadWindowMs = 0
            mStopRead = True
            SpinWait.SpinUntil(Function() Not mIsReading, waitMs)
        End Sub

        Public Sub ShutdownWithWait(ByVal waitMs As Integer)
            Shutdown()
            mThread?.Join(waitMs)
        End Sub

        Public Sub Shutdown()
            mShutdown = True
            mStopRead = True
            _IsConnected = False
        End Sub

        Private Sub Run()
            Dim found As Boolean = False
            Dim devices As List(Of FTDI.FTDI.DeviceInfo) = Nothing
            If Not String.IsNullOrEmpty(SerialNumber) AndAlso FTDI.FTDIUSBPort.GetDeviceList(devices, Nothing) Then
                found = devices.Any(Function(d) d.SerialNumber = SerialNumber)
            End If
            _IsConnected = found
            RaiseEvent ConnectionStatusChanged(found)
            If Not found Then
                RaiseEvent StatusChange(Me, CtrlState.POST)
                Return
            End If

            RaiseEvent StatusChange(Me, CtrlState.Idle)
            Dim idleSince As DateTime = DateTime.Now
            Do Until mShutdown
                Thread.Sleep(POLL_MS)
                Dim windowMs As Integer = Interlocked.Exchange(mReadWindowMs, 0)
                If windowMs > 0 Then
                    ReadWindow(windowMs)
                    idleSince = DateTime.Now
                ElseIf (DateTime.Now - idleSince).TotalMilliseconds >= IDLE_REPORT_MS Then
                    RaiseEvent StatusChange(Me, CtrlState.Idle)
                    idleSince = DateTime.Now
                End If
            Loop
        End Sub

        Private Sub ReadWindow(ByVal windowMs As Integer)
            mIsReading = True
            Try
                RaiseEvent StatusChange(Me, CtrlState.ReadingTag)
                Dim deadline As DateTime = DateTime.Now.AddMilliseconds(windowMs)
                Do
                    Thread.Sleep(POLL_MS)
                    If mStopRead OrElse mShutdown Then Return
                    Dim epcs As List(Of String) = StandInFolder.ReadLines("field.txt")
                    If epcs.Count > 0 Then
                        RaiseEvent RFIDTagsRead(Me, epcs.Select(Function(epc) New RFIDTag(epc)).ToList())
                        Exit Do
                    End If
                    If DateTime.Now >= deadline Then
                        RaiseEvent RFIDProcessTimeout(Me)
                        Exit Do
                    End If
                Loop
                RaiseEvent StatusChange(Me, CtrlState.Idle)
            Finally
                mIsReading = False
            End Try
        End Sub

    End Class

End Namespace
