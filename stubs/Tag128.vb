' The outside Tag128 encoding: a 128-bit tag, 32 hex digits, most significant first.
'
'   digits  1- 2   Header    8 bits   &H80 for a Tag128; Tag128Factory registers it under this
'   digits  3- 4   TagType   8 bits
'   digits  5-16   Reserved 48 bits   kept as read, not interpreted
'   digits 17-32   SeqId    64 bits   unsigned sequence number of the tag
'
' For example 8007000000000000 00000000000004D2 (without the space) is TagType 7, SeqId 1234.
Imports System.Globalization
Imports RenleTro.RFID.EPCglobal.TDS

Namespace MELLELIO.CabineTrack.TagStructure

    Public Class Tag128
        Inherits EPCEncoding

        Public Const Header As Byte = &H80
        Public Const HexDigits As Integer = 32

        Private ReadOnly mHex As String

        Public ReadOnly Property TagType As Byte
        Public ReadOnly Property SeqId As ULong

        Friend Sub New(ByVal hex As String)
            mHex = hex.ToUpperInvariant()
            TagType = Byte.Parse(mHex.Substring(2, 2), NumberStyles.HexNumber)
            SeqId = ULong.Parse(mHex.Substring(16, 16), NumberStyles.HexNumber)
        End Sub

        Public Overrides Function GetHexStringFull() As String
            Return mHex
        End Function

        ''' <summary>
        ''' The Tag128 that the hex text encodes, or Nothing when the text is not 32 hex digits or its
        ''' header is not registered for Tag128.
        ''' </summary>
        Public Shared Function TryConvertTagHexToTag128(ByVal hex As String) As Tag128
            If hex Is Nothing OrElse hex.Length <> HexDigits OrElse Not hex.All(AddressOf Uri.IsHexDigit) Then Return Nothing
            Return TryCast(Tag128Factory.Decode(hex), Tag128)
        End Function
    End Class

    ''' <summary>Decodes tag hex by the encoding registered under its header byte.</summary>
    Public NotInheritable Class Tag128Factory
        Private Shared ReadOnly Decoders As New Dictionary(Of Byte, Func(Of String, EPCEncoding))

        Public Shared Sub Register()
            SyncLock Decoders
                Decoders(Tag128.Header) = Function(hex) New Tag128(hex)
            End SyncLock
        End Sub

        Friend Shared Function Decode(ByVal hex As String) As EPCEncoding
            Dim decoder As Func(Of String, EPCEncoding) = Nothing
            SyncLock Decoders
                If Not Decoders.TryGetValue(Byte.Parse(hex.Substring(0, 2), NumberStyles.HexNumber), decoder) Then Return Nothing
            End SyncLock
            Return decoder(hex)
        End Function
    End Class

End Namespace
