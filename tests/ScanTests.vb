Imports System.IO

Public Class ScanTests

    <Fact>
    Public Sub ReaderSerial_IsFoundOnTheDeviceList_StoredAndUsedToOpenTheReader()
        ' Only the line starting 0403A629 counts as the reader: the next test, with just the
        ' 04036001 line, shows Not Present.
        NewStandInDir("0403A629 RDR0042", "04036001 OTHER")
        SaveSettings(Sub(c) c.SerialNumber = "OLD")
        Dim frm = StartStation()
        ' Waiting for Connected before closing makes sure the serial has been stored by then.
        WaitUntil(Function() frm.lblReaderStatus.Text = "Config Device: Connected")
        frm.Close()

        ' Reading Settings.xml again makes the assert check what reached the disk, not the value
        ' still in memory.
        LoadSettings()
        Assert.Equal("RDR0042", App.Configuration.SerialNumber)
    End Sub

    <Fact>
    Public Sub Reader_NotOnTheDeviceList_ShowsNotPresent()
        NewStandInDir("04036001 OTHER")
        SaveSettings(Sub(c) c.SerialNumber = "RDR0001")
        Dim frm = StartStation()
        WaitUntil(Function() frm.lblReaderStatus.Text = "Config Device: Not Present" AndAlso frm.lblReaderState.Text = "Reader Status: Not Present")
        Assert.Equal("Not Present", frm.lblCoreStatus.Text)
        frm.Close()
    End Sub

    <Fact>
    Public Sub CoreEndpoint_MissingFromTheConfiguration_ShowsCoreNotPresent()
        NewStandInDir("0403A629 RDR0001")
        SaveSettings(Sub(c) c.CoreEndPointName = "netTcp_Nowhere")
        Dim frm = StartStation()
        WaitUntil(Function() frm.lblCoreStatus.Text = "Core Status: Not Present")
        ' A tag is put in the field although Core is absent, and after 1.5 s nothing may have been
        ' logged.
        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        Pump(1500)
        Assert.Empty(Observations())
        frm.Close()
    End Sub

    <Fact>
    Public Sub NewTag_IsLoggedToCoreAndTyped_OncePerRescanTime()
        Dim frm = StartScanningStation(Sub(c) c.RescanResetTmr = 3)
        ' The focused TextBox receives what the station types for a tag.
        Dim typed As New TextBox()
        frm.Controls.Add(typed)
        typed.Focus()

        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        WaitUntil(Function() frm.lblValue.Text = "Value = 12347")
        ' The tag stays in the field for 1.5 s, yet Single requires exactly one observation.
        Pump(1500)
        Assert.Single(Observations())
        ' StartsWith allows for anything typed after the value.
        Assert.StartsWith("12347", typed.Text)
        Assert.Contains(ReaderTag & vbTab & "RFIDTagDownload" & vbTab & "RFIDDownload_Direct" & vbTab & "000", Observations()(0))

        File.WriteAllText(StandInPath("field.txt"), OtherTag)
        WaitUntil(Function() frm.lblValue.Text = "Value = 422")
        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        WaitUntil(Function() Observations().Length = 3)
        Assert.Contains(OtherTag, Observations()(1))
        Assert.Contains(ReaderTag, Observations()(2))
        frm.Close()
    End Sub

    <Fact>
    Public Sub TwoTagsInOneRead_BringTheWarning_AndTheTagManagerStartsAfresh()
        Dim frm = StartScanningStation()
        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        WaitUntil(Function() Observations().Length = 1)

        Using boxes As New MessageBoxes()
            File.WriteAllLines(StandInPath("field.txt"), {ReaderTag, OtherTag})
            WaitUntil(Function() boxes.Shown.Count > 0)
            ' The field is emptied while the boxes are still being closed, so the two-tag read
            ' does not go on.
            File.Delete(StandInPath("field.txt"))
            Assert.StartsWith("RFID Tag Reader is detecting more than one tag", boxes.Shown(0))
        End Using
        ' The two-tag read adds no observation.
        Assert.Single(Observations())

        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        ' ReaderTag is taken again right away, which shows the tag manager was reset.
        WaitUntil(Function() Observations().Length = 2)
        frm.Close()
    End Sub

    <Fact>
    Public Sub EmptyField_TimesOut_AndScanningResumes()
        Dim frm = StartScanningStation()
        Dim timedOut As Boolean = False
        ' The private reader field is read by reflection so its timeout event can be watched.
        Dim reader = FieldOf(Of RenleTro.RFID.ThingMagic.MXeControl)(frm, "RFIDReader")
        AddHandler reader.RFIDProcessTimeout, Sub() timedOut = True
        WaitUntil(Function() timedOut, 8000)
        ' A short pause after the timeout, before a tag is placed, shows that scanning has
        ' resumed.
        Pump(500)
        File.WriteAllText(StandInPath("field.txt"), ReaderTag)
        WaitUntil(Function() frm.lblValue.Text = "Value = 12347")
        frm.Close()
    End Sub

End Class
