' Stand-in for the FTDI USB port library: the device list is read from devices.txt in STANDIN_DIR,
' one device a line, its ID in hex and its serial number (for example "0403A629 RDR0001").
Namespace RenleTro.FTDI

    Public Class FTDI
        Public Enum StatusCode
            OK
            OtherError
        End Enum

        Public Class DeviceInfo
            Public Property ID As UInteger
            Public Property SerialNumber As String
        End Class
    End Class

    Public NotInheritable Class FTDIUSBPort

        ''' <summary>Lists the attached devices; no devices.txt means no device is attached.</summary>
        Public Shared Function GetDeviceList(ByRef DeviceList As List(Of FTDI.DeviceInfo), ByRef Status As FTDI.StatusCode) As Boolean
            DeviceList = New List(Of FTDI.DeviceInfo)
            For Each line In StandInFolder.ReadLines("devices.txt")
                Dim parts() As String = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim id As UInteger
                If parts.Length < 2 OrElse Not UInteger.TryParse(parts(0), Globalization.NumberStyles.HexNumber, Nothing, id) Then
                    Status = FTDI.StatusCode.OtherError
                    Return False
                End If
                DeviceList.Add(New FTDI.DeviceInfo With {.ID = id, .SerialNumber = parts(1)})
            Next
            Status = FTDI.StatusCode.OK
            Return True
        End Function

    End Class

End Namespace
