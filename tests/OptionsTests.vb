Imports System.IO
Imports RenleTro.Logger
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Utility
Imports Res = Syritec.KeyboardWedge.My.Resources.Resources

''' <summary>
''' Tests of the options path: the access-code prompt, the options form's checks, settings saved and
''' reloaded, the logger swap and the tray manager. Several tests read private fields by name
''' through FieldOf, so renaming mMinToSysTrayMgr, mTrayIcon, RFIDReader or mTagMgrs breaks them.
''' </summary>
Public Class OptionsTests

    <Fact>
    Public Sub Options_WithAWrongCode_SaysSo_WithCancel_ReturnsQuietly_AndScanningGoesOn()
        ' The stored code is the SHA-256 hex of "1234", so only that entry matches; "9999" hashes
        ' to other text.
        Dim frm = StartScanningStation(Sub(c) c.InstalledResourceCode = Security.EncryptStringSHA256("1234"))
        Using boxes As New MessageBoxes()
            EnterAccessCode("9999")
            frm.mnuOptions.PerformClick()
            Assert.Equal({"Authentication code is invalid."}, boxes.Shown)

            ' The second attempt cancels the prompt; the count staying at one shows that Cancel
            ' adds no message.
            WhenShown(Of FrmEnterPassword)(Sub(f) f.btnCancel.PerformClick())
            frm.mnuOptions.PerformClick()
            Assert.Single(boxes.Shown)
        End Using

        ' Placing an EPC in field.txt puts a tag in the field that MXeControl's read window polls
        ' every POLL_MS (200 ms); the value label changing proves scanning still runs after the
        ' refused options.
        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        WaitUntil(Function() frm.lblValue.Text = "Value = 12347")
        frm.Close()
    End Sub

    <Fact>
    Public Sub Options_WithTheRightCode_SavesOnOK_AndTheStationAppliesIt()
        Dim frm = StartScanningStation(Sub(c) c.InstalledResourceCode = Security.EncryptStringSHA256("1234"))
        Dim openedOn As String = Nothing
        EnterAccessCode("1234")
        WhenShown(Of FrmOptions)(Sub(o)
                                     openedOn = o.lblOptionName.Text
                                     o.txtCoreEndpointName.Text = "netTcp_Other"
                                     o.txtRescanResetTmr.Text = "45"
                                     o.txtAnt1RFIDPower.Text = "27.5"
                                     o.txtUserId.Text = "123"
                                     o.btnOK.PerformClick()
                                 End Sub)
        frm.mnuOptions.PerformClick()

        Assert.Equal("General Options", openedOn)
        ' The seconds typed into the rescan box reach the tag manager in milliseconds: 45 becomes
        ' Remove_TimeOut 45000.
        Assert.Equal(27.5, FieldOf(Of MXeControl)(frm, "RFIDReader").TxPower)
        Assert.Equal(45000, FieldOf(Of RenleTro.CabineTrack.Syritec.TagManager)(frm, "mTagMgrs").Remove_TimeOut)
        ' OpenSession reports not connected when no client endpoint of the new name stands in the
        ' configuration file, and the test expects that for "netTcp_Other".
        WaitUntil(Function() frm.lblCoreStatus.Text = "Core Status: Not Present")
        LoadSettings()
        Assert.Equal("netTcp_Other", App.Configuration.CoreEndPointName)
        Assert.Equal(45, App.Configuration.RescanResetTmr)
        Assert.Equal("123", App.Configuration.Ant1UserId)
        frm.Close()
    End Sub

    <Fact>
    Public Sub OptionsForm_RefusesEachBadValue_WithItsMessage_OnThePanelHoldingIt()
        SaveSettings()
        Using o As New FrmOptions(False, Nothing), boxes As New MessageBoxes()
            o.Show()
            ' Each case gives the box, its bad text, the start of the expected message and the
            ' panel that must be shown. " " fails AddNotBlank because whitespace counts as blank;
            ' "0" and "ten" fail AddInteger by range or parse; "40" fails AddDouble's range; an
            ' empty user id fails its own check.
            Dim cases = {(o.txtCoreEndpointName, " ", Res.strCoreEndPointNameLengthEnd, "General Options"),
                         (o.txtRescanResetTmr, "0", Res.strInvalidResetTimer, "General Options"),
                         (o.txtRescanResetTmr, "ten", Res.strInvalidResetTimer, "General Options"),
                         (o.txtAnt1RFIDPower, "40", Res.strInvalidPowerSetting, "RFID Reader Options"),
                         (o.txtUserId, "", "Invalid User Id! *", "RFID Reader Options")}
            For Each bad In cases
                ' Switching to the security panel first means the panel check proves the form
                ' moves to the panel holding the bad box.
                o.btnSecurity.PerformClick()
                Dim good = bad.Item1.Text
                bad.Item1.Text = bad.Item2
                o.btnOK.PerformClick()
                WaitUntil(Function() boxes.Shown.Count > 0)
                Assert.StartsWith(bad.Item3, boxes.Shown.Single())
                Assert.Equal(bad.Item4, o.lblOptionName.Text)
                Assert.True(o.Visible)
                boxes.Shown.Clear()
                ' The good text goes back so the next case fails on its own box only.
                bad.Item1.Text = good
            Next
            o.txtRescanResetTmr.Text = "77"
            o.btnCancel.PerformClick()
        End Using
        LoadSettings()
        ' Cancel drops the typed 77, so the saved 30 remains.
        Assert.Equal(30, App.Configuration.RescanResetTmr)
    End Sub

    <Fact>
    Public Sub VerboseLoggingToggle_SwapsTheFileLoggerAtOnce()
        NewStandInDir()
        SaveSettings(Sub(c)
                         c.VerboseLoggingEnabled = True
                         c.InstalledResourceCode = Security.EncryptStringSHA256("1234")
                     End Sub)
        Dim frm = StartStation()
        Dim marker = Guid.NewGuid().ToString()
        EnterAccessCode("1234")
        WhenShown(Of FrmOptions)(Sub(o)
                                     ' AppLogger.Remove matches by level through
                                     ' FileLogger.Equals, so a new instance can remove the held
                                     ' logger; the test expects the Debug line written while
                                     ' unchecked to reach no file.
                                     o.cbEnableVerboseLogging.Checked = False
                                     AppLogger.LogMsg(LogLevel.Debug, "off {0}", marker)
                                     o.cbEnableVerboseLogging.Checked = True
                                     AppLogger.LogMsg(LogLevel.Debug, "on {0}", marker)
                                     o.btnCancel.PerformClick()
                                 End Sub)
        frm.mnuOptions.PerformClick()
        frm.Close()

        Dim log = File.ReadAllText(FileLogger.LogFile)
        Assert.DoesNotContain("off " & marker, log)
        ' Counting lines that hold the marker checks the message is written exactly once;
        ' AppLogger holds a single logger, and Add replaces it.
        Assert.Single(log.Split({vbLf}, StringSplitOptions.None).Where(Function(line) line.Contains("on " & marker)))
    End Sub

    <Fact>
    Public Sub AccessCodeChange_ChecksTheCurrentCode_AndTheTwoNewEntries_ThenWritesTheNewHash()
        SaveSettings(Sub(c) c.InstalledResourceCode = Security.EncryptStringSHA256("1234"))
        Using o As New FrmOptions(False, Nothing), boxes As New MessageBoxes()
            o.Show()
            o.btnSecurity.PerformClick()
            ' The first attempt fails on the current code, the second on the two new entries
            ' differing; each must give its own message.
            For Each attempt In {("0000", "5678", Res.strInvalidExistingPassword), ("1234", "5679", Res.strPasswordsDoNotMatch)}
                o.txtCurrentPassword.Text = attempt.Item1
                o.txtNewPassword1.Text = "5678"
                o.txtNewPassword2.Text = attempt.Item2
                o.btnSetNewPassword.PerformClick()
                WaitUntil(Function() boxes.Shown.Count > 0)
                Assert.Equal(attempt.Item3, boxes.Shown.Single())
                boxes.Shown.Clear()
            Next
            ' With the second entry now matching and the current code right, all checks pass and
            ' no message is expected.
            o.txtNewPassword2.Text = "5678"
            o.btnSetNewPassword.PerformClick()
            Pump(300)
            Assert.Empty(boxes.Shown)
        End Using
        LoadSettings()
        Assert.Equal(Security.EncryptStringSHA256("5678"), App.Configuration.InstalledResourceCode)
    End Sub

    <Fact>
    Public Sub MinimizeToTray_TakesTheMinimizedWindowToTheTray_AndBack()
        NewStandInDir()
        SaveSettings()
        Dim frm = StartStation()
        frm.chkMinimizeToSysTray.Checked = True
        ' Minimizing raises Resize; with Enabled set, Form_Resize shows the tray icon and hides
        ' the form.
        frm.WindowState = FormWindowState.Minimized
        WaitUntil(Function() Not frm.Visible)

        Dim trayIcon = FieldOf(Of NotifyIcon)(FieldOf(Of MinToSysTrayMgr)(frm, "mMinToSysTrayMgr"), "mTrayIcon")
        Assert.True(trayIcon.Visible)
        ' NotifyIcon gives no public way to raise DoubleClick, so its protected OnDoubleClick is
        ' called by reflection; TrayIcon_DoubleClick then restores mRestoreState, Normal here.
        trayIcon.GetType().GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(trayIcon, {EventArgs.Empty})
        WaitUntil(Function() frm.Visible AndAlso frm.WindowState = FormWindowState.Normal)

        ' With the box cleared the test expects Enabled to be false, so Form_Resize leaves the
        ' minimized form visible; the 300 ms pump gives any resize time to act.
        frm.chkMinimizeToSysTray.Checked = False
        frm.WindowState = FormWindowState.Minimized
        Pump(300)
        Assert.True(frm.Visible)
        frm.Close()
    End Sub

End Class
