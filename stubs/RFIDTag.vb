' Stand-in for the outside RFID library's tag read: a tag as the reader reports it.
Namespace RenleTro.RFID

    Public Class RFIDTag
        Public ReadOnly Property FullEPCHexString As String

        Public Sub New(ByVal fullEPCHexString As String)
            Me.FullEPCHexString = fullEPCHexString
        End Sub
    End Class

End Namespace

Namespace RenleTro.RFID.EPCglobal.TDS

    ''' <summary>An EPC encoding decoded from a tag's memory (EPCglobal Tag Data Standard).</summary>
    Public MustInherit Class EPCEncoding
        ''' <summary>The encoding's full EPC as hex digits.</summary>
        Public MustOverride Function GetHexStringFull() As String
    End Class

End Namespace
