''' <summary>
''' While enabled, a minimized form leaves the taskbar for a tray icon showing the form's icon and
''' text; a double-click on the icon brings the form back in the state it had before.
''' </summary>
Public Class MinToSysTrayMgr
    Private ReadOnly mForm As Form
    Private ReadOnly mTrayIcon As New NotifyIcon()
    Private mRestoreState As FormWindowState = FormWindowState.Normal

    Public Property Enabled As Boolean

    Public Sub New(ByVal form As Form, ByVal enabled As Boolean)
        mForm = form
        Me.Enabled = enabled
        AddHandler mForm.Resize, AddressOf Form_Resize
        AddHandler mForm.FormClosed, Sub() mTrayIcon.Dispose()
        AddHandler mTrayIcon.DoubleClick, AddressOf TrayIcon_DoubleClick
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs)
        If mForm.WindowState <> FormWindowState.Minimized Then
            mRestoreState = mForm.WindowState
            mTrayIcon.Visible = False
        ElseIf Enabled AndAlso Not mTrayIcon.Visible Then
            mTrayIcon.Icon = mForm.Icon
            mTrayIcon.Text = mForm.Text
            mTrayIcon.Visible = True
            mForm.Hide()
        End If
    End Sub

    ''' <summary>The tray icon goes once the form has left the minimized state (Form_Resize).</summary>
    Private Sub TrayIcon_DoubleClick(sender As Object, e As EventArgs)
        mForm.Show()
        mForm.WindowState = mRestoreState
        mForm.Activate()
    End Sub
End Class
