Imports System.IO
Imports RenleTro.Logger

Public Class StartAndExitTests

    <Fact>
    Public Sub Start_RestoresTheSavedWindow_AndExitSavesIt()
        ' Called with no devices, so devices.txt is not written.
        NewStandInDir()
        SaveSettings(Sub(c)
                         c.Bounds = New Rectangle(40, 50, 700, 150)
                         c.MinimizeToSysTray = True
                     End Sub)
        Dim frm = StartStation()
        Assert.Equal(New Rectangle(40, 50, 700, 150), frm.Bounds)
        Assert.True(frm.chkMinimizeToSysTray.Checked)

        frm.Bounds = New Rectangle(60, 70, 710, 160)
        frm.chkMinimizeToSysTray.Checked = False
        ' Exiting through the menu must save the changed bounds and checkbox before the form is
        ' disposed.
        frm.mnuExit.PerformClick()

        Assert.True(frm.IsDisposed)
        ' Settings are reloaded from disk so the asserts see the saved file.
        LoadSettings()
        Assert.Equal(New Rectangle(60, 70, 710, 160), App.Configuration.Bounds)
        Assert.Equal(FormWindowState.Normal, App.Configuration.WindowState)
        Assert.False(App.Configuration.MinimizeToSysTray)
    End Sub

    <Fact>
    Public Sub Start_WithASettingsFileThatFailsToLoad_MovesItAsideAndUsesDefaults()
        ' The moved file's name carries the day it was moved in yyyy_MM_dd form.
        Dim invalidFile = Path.Combine(App.CommonAppDataPath, "Settings_Invalid_" & DateTime.Now.ToString("yyyy_MM_dd") & ".xml")
        Dim invalidFiles = Function() Directory.GetFiles(App.CommonAppDataPath, "Settings_Invalid_*.xml")
        For Each f In invalidFiles()
            File.Delete(f)
        Next

        ' The second failure on the same day keeps the first day's file.
        For Each bad In {"ninety", "sixty"}
            ' The value 99 gives a unique value="99" text to replace with a non-number.
            SaveSettings(Sub(c) c.RescanResetTmr = 99)
            Dim invalid = File.ReadAllText(SettingsFile).Replace("value=""99""", "value=""" & bad & """")
            File.WriteAllText(SettingsFile, invalid)

            GetType(AppLogger).TypeInitializer.Invoke(Nothing, Nothing)   ' as at a new start: no logger added yet
            LoadSettings()

            ' The moved file is picked by its content, because on the second pass the dated name
            ' already holds the first day's file.
            Dim moved = invalidFiles().Single(Function(f) File.ReadAllText(f) = invalid)
            Assert.Contains("Renamed to '" & moved & "'", File.ReadAllText(FileLogger.LogFile))
            ' The dated file still holds "ninety" after the second failure.
            Assert.Contains("value=""ninety""", File.ReadAllText(invalidFile))
            ' Defaults are used once the bad file has been moved aside.
            Assert.Equal(30, App.Configuration.RescanResetTmr)
            Assert.Equal(60, App.Configuration.TransferScanTimeout_sec)
        Next
    End Sub

    <Fact>
    Public Sub Start_ChoosesTheFileLoggerByVerboseLogging()
        NewStandInDir()
        ' A fresh marker keeps these lines apart from older entries in the shared log.
        Dim marker = Guid.NewGuid().ToString()
        For Each verbose In {False, True}
            SaveSettings(Sub(c) c.VerboseLoggingEnabled = verbose)
            Dim frm = StartStation()
            AppLogger.LogMsg(LogLevel.Debug, "debug {0} {1}", marker, verbose)
            AppLogger.LogMsg(LogLevel.Warning, "warning {0} {1}", marker, verbose)
            frm.Close()
        Next

        Dim log = File.ReadAllText(FileLogger.LogFile)
        Assert.Contains("warning " & marker & " False", log)
        ' With verbose logging off, the debug line is dropped while the warning line is still
        ' written.
        Assert.DoesNotContain("debug " & marker & " False", log)
        Assert.Contains("debug " & marker & " True", log)
    End Sub

End Class
