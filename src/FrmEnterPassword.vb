''' <summary>
''' Asks for the access code. OK (Enter) and Cancel (Esc) close it with their DialogResult.
''' </summary>
Public Class FrmEnterPassword

    Public ReadOnly Property Password As String
        Get
            Return txtPassword.Text
        End Get
    End Property

End Class
