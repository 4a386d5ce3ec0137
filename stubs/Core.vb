' Stand-in for the Core service's client (Core is a server that can't be had here). Start looks the
' endpoint name up among the client endpoints of the program's configuration file; LogObservation
' appends one line an observation to observations.txt in STANDIN_DIR. It does not judge the key.
Imports System.Threading

Namespace RenleTro.CabineTrack.Syritec.Core

    Public Enum ErrorCode
        None
        Unk
    End Enum

    Public Class CoreAuthResponse
        Public Property ErrorCode As ErrorCode
        Public Property ErrMsg As String

        Public Sub New(ByVal errorCode As ErrorCode, ByVal errMsg As String)
            Me.ErrorCode = errorCode
            Me.ErrMsg = errMsg
        End Sub

        Public ReadOnly Property IsError As Boolean
            Get
                Return ErrorCode <> ErrorCode.None
            End Get
        End Property
    End Class

    Public Class Observation
        Public Enum ObservationType
            RFIDDownload_Direct
        End Enum

        Public ReadOnly Property ObservedAt As DateTime
        Public ReadOnly Property EPCHex As String
        Public ReadOnly Property Source As String
        Public ReadOnly Property Type As ObservationType
        Public ReadOnly Property UserId As String

        ''' <param name="Quantity">Not used by the stand-in.</param>
        ''' <param name="LocationId">Not used by the stand-in.</param>
        ''' <param name="Notes">Not used by the stand-in.</param>
        Public Sub New(ByVal ObservedAt As DateTime, ByVal EPCHex As String, ByVal Source As String, ByVal Quantity As Integer,
                       ByVal Type As ObservationType, ByVal UserId As String, ByVal LocationId As Integer, ByVal Notes As String)
            Me.ObservedAt = ObservedAt
            Me.EPCHex = EPCHex
            Me.Source = Source
            Me.Type = Type
            Me.UserId = UserId
        End Sub
    End Class

    Public Class CoreClientControl

        Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal IsConnected As Boolean)
        Public Delegate Sub AuthenticationChangedDelegate(ByVal sender As Object, ByVal authResponse As CoreAuthResponse)

        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event AuthenticationChanged As AuthenticationChangedDelegate

        Private ReadOnly mEndPointName As String
        Private mThread As Thread
        Private mIsAuthenticated As Boolean

        Public Sub New(ByVal EndPointName As String, ByVal ActivationKey As String)
            mEndPointName = EndPointName
        End Sub

        Public Sub Start()
            mThread = New Thread(AddressOf OpenSession) With {.IsBackground = True, .Name = "CoreClientControl"}
            mThread.Start()
        End Sub

        Private Sub OpenSession()
            Dim config = XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
            Dim found As Boolean = config.Root.<system.serviceModel>.<client>.<endpoint>.Any(Function(e) e.@name = mEndPointName)
            mIsAuthenticated = found
            RaiseEvent ConnectionStatusChanged(Me, found)
            RaiseEvent AuthenticationChanged(Me, If(found, New CoreAuthResponse(ErrorCode.None, "Authenticated"),
                New CoreAuthResponse(ErrorCode.Unk, String.Format("No client endpoint named '{0}' in the configuration file.", mEndPointName))))
        End Sub

        ''' <summary>True once the observation's line is written; False when not authenticated or the write fails.</summary>
        Public Function LogObservation(ByVal obs As Observation) As Boolean
            If Not mIsAuthenticated Then Return False
            Try
                IO.File.AppendAllText(StandInFolder.FilePath("observations.txt"),
                    String.Join(ControlChars.Tab, obs.ObservedAt.ToString("yyyy-MM-dd HH:mm:ss"), obs.EPCHex, obs.Source, obs.Type, obs.UserId) & Environment.NewLine)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub ShutdownWithWait(ByVal waitMs As Integer)
            Shutdown()
            mThread?.Join(waitMs)
        End Sub

        Public Sub Shutdown()
            mIsAuthenticated = False
        End Sub

    End Class

End Namespace
