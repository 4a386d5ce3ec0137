Imports System.IO

Public Class StartAndExitTests

    <Fact>
    Public Sub Start_RestoresTheSavedWindow_AndExitSavesIt()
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
        frm.mnuExit.PerformClick()

        Assert.True(frm.IsDisposed)
        LoadSettings()
        Assert.Equal(New Rectangle(60, 70, 710, 160), App.Configuration.Bounds)
        Assert.Equal(FormWindowState.Normal, App.Configuration.WindowState)
        Assert.False(App.Configuration.MinimizeToSysTray)
    End Sub

    <Fact>
    Public Sub Start_WithASettingsFileThatFailsToLoad_MovesItAsideAndUsesDefaults()
        SaveSettings(Sub(c) c.RescanResetTmr = 99)
        Dim invalidFile = Path.Combine(App.CommonAppDataPath, "Settings_Invalid_" & DateTime.Now.ToString("yyyy_MM_dd") & ".xml")
        File.Delete(invalidFile)
        Dim invalid = File.ReadAllText(SettingsFile).Replace("value=""99""", "value=""ninety""")
        File.WriteAllText(SettingsFile, invalid)

        LoadSettings()

        Assert.Equal(invalid, File.ReadAllText(invalidFile))
        Assert.Equal(30, App.Configuration.RescanResetTmr)
        File.Delete(invalidFile)
    End Sub

End Class
