Imports MELLELIO.CabineTrack.TagStructure
Imports RenleTro.CabineTrack.Syritec
Imports RenleTro.RFID.EPCglobal.TDS

Public Class TagTests

    <Fact>
    Public Sub TagManager_RefusesATagAddedWithinTheRemoveTimeOut_AndTakesItAgainAfter()
        ' The 350 ms sleep below passes the 300 given as the second argument.
        Dim mgr As New TagManager(0, 300, 15000, 7500)
        ' A return of 0 means the tag was accepted, and any other value means it was refused.
        Assert.Equal(0, mgr.AddTag(ReaderTag))
        Assert.NotEqual(0, mgr.AddTag(ReaderTag))
        ' A refused tag does not block a different one.
        Assert.Equal(0, mgr.AddTag(OtherTag))
        Threading.Thread.Sleep(350)
        Assert.Equal(0, mgr.AddTag(ReaderTag))
    End Sub

    <Fact>
    Public Sub Tag128_DecodesSeqIdAndTagType_AndGivesItsFullHexBack()
        Tag128Factory.Register()
        Dim tag = Tag128.TryConvertTagHexToTag128(ReaderTag.ToLowerInvariant())
        Assert.Equal(1234UL, tag.SeqId)
        Assert.Equal(7, tag.TagType)
        Assert.Equal(ReaderTag, CType(tag, EPCEncoding).GetHexStringFull())
    End Sub

    <Fact>
    Public Sub Tag128_IsNothingForTextThatIsNotOne()
        Tag128Factory.Register()
        ' The cases are null, too short, one character too long, non-hex characters, and a
        ' different first byte.
        For Each notATag In {Nothing, "8007", ReaderTag & "0", "80070000000000000000000000000XYZ", "E2" & ReaderTag.Substring(2)}
            Assert.Null(Tag128.TryConvertTagHexToTag128(notATag))
        Next
    End Sub

End Class
