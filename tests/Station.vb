Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Starts the station as My.Application does, with the stand-ins fed from a fresh folder.</summary>
Friend Module Station
    Friend Const ReaderTag As String = "800700000000000000000000000004D2"   ' TagType 7, SeqId 1234
    Friend Const OtherTag As String = "8002000000000000000000000000002A"    ' TagType 2, SeqId 42

    Friend ReadOnly Property SettingsFile As String = Path.Combine(App.CommonAppDataPath, "Settings.xml")
    Friend Property StandInDir As String

    ''' <summary>A new STANDIN_DIR holding devices.txt with the given lines (none: no file).</summary>
    Friend Sub NewStandInDir(ParamArray devices() As String)
        StandInDir = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(StandInDir)
        If devices.Length > 0 Then File.WriteAllLines(StandInPath("devices.txt"), devices)
        Environment.SetEnvironmentVariable("STANDIN_DIR", StandInDir)
    End Sub

    Friend Function StandInPath(ByVal name As String) As String
        Return Path.Combine(StandInDir, name)
    End Function

    Friend Function Observations() As String()
        Return If(File.Exists(StandInPath("observations.txt")), File.ReadAllLines(StandInPath("observations.txt")), {})
    End Function

    ''' <summary>Runs App's start-up load again, as a new start of the program reads Settings.xml.</summary>
    Friend Sub LoadSettings()
        GetType(App).TypeInitializer.Invoke(Nothing, Nothing)
    End Sub

    ''' <summary>Fresh default settings, with the given changes, saved and loaded as at a start.</summary>
    Friend Sub SaveSettings(Optional ByVal change As Action(Of AppConfig) = Nothing)
        File.Delete(SettingsFile)
        LoadSettings()
        change?.Invoke(App.Configuration)
        App.Configuration.Write()
        LoadSettings()
    End Sub

    Friend Function StartStation() As FrmMain
        Dim frm As New FrmMain()
        frm.Show()
        Return frm
    End Function

    ''' <summary>A station with the reader attached, Core connected and the reader scanning.</summary>
    Friend Function StartScanningStation(Optional ByVal change As Action(Of AppConfig) = Nothing) As FrmMain
        NewStandInDir("0403A629 RDR0001")
        SaveSettings(change)
        Dim frm = StartStation()
        WaitUntil(Function() frm.lblCoreStatus.Text = "Core Status: Connected" AndAlso frm.lblReaderState.Text = "Reader Status: In Use")
        Return frm
    End Function

    ''' <summary>Pumps the form's messages until the condition holds.</summary>
    Friend Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 15000)
        Dim deadline As DateTime = DateTime.Now.AddMilliseconds(timeoutMs)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("Condition not met in time.")
            Pump(20)
        Loop
    End Sub

    Friend Sub Pump(ByVal ms As Integer)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While DateTime.Now < until
    End Sub

    ''' <summary>Once a form of type T shows, runs answer on it (from the UI thread's message loop).</summary>
    Friend Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim timer As New Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim frm = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If frm Is Nothing Then Return
                                   timer.Dispose()
                                   answer(frm)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>A private field of the program's object, read as the program holds it.</summary>
    Friend Function FieldOf(Of T)(ByVal owner As Object, ByVal name As String) As T
        Return CType(owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).GetValue(owner), T)
    End Function

    Friend Sub EnterAccessCode(ByVal code As String)
        WhenShown(Of FrmEnterPassword)(Sub(f)
                                           f.txtPassword.Text = code
                                           f.btnOK.PerformClick()
                                       End Sub)
    End Sub
End Module

''' <summary>Closes every message box while it lives, keeping each one's text.</summary>
Friend Class MessageBoxes
    Implements IDisposable

    Friend ReadOnly Shown As New List(Of String)
    Private ReadOnly mTimer As New Timer() With {.Interval = 100}

    Friend Sub New()
        AddHandler mTimer.Tick, Sub()
                                    For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                        Shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                                        box.Close()
                                    Next
                                End Sub
        mTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub
End Class
