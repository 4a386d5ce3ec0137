' Runs the options dialog, where menu buttons on the left switch tab pages by a naming rule that
' pairs btnX with tabX and sets a header label. OnLoad selects General first, then creates the
' validator and registers each text box with its configuration value. OK writes the fields to the
' configuration only after IsValid accepts them all. A password change is hashed and written at
' once, apart from OK and Cancel. In view-only mode every tab page is disabled, but the menu still
' switches pages.
Imports RenleTro
Imports RenleTro.CabineTrack.Syritec
Imports RenleTro.CabineTrack.Syritec.Core
Imports RenleTro.CabineTrack.Syritec.Tag
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Windows.Forms

''' <summary>
''' Options form for end users
''' </summary>
Public Class FrmOptions

    Private hCurrentPanel As TabPage = Nothing
    Private ReadOnly mRFIDCtrl As MXeControl = Nothing
    Private ReadOnly mViewOnly As Boolean = False
    Private MValidator As FormValidator

    Public Sub New(ByVal ViewOnly As Boolean, ByRef mRFIDCtrl As MXeControl)

        'This call is required by the Designer.
        InitializeComponent()
        Me.mViewOnly = ViewOnly
        Me.mRFIDCtrl = mRFIDCtrl
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        lblVersion.Text = "version : " & My.Application.Info.Version.ToString()

        ' Disabling the TabPage disables every field on it, so a view-only user can browse values
        ' but not edit them.
        For Each cntrl As Control In tbcPanels.TabPages
            cntrl.Enabled = Not mViewOnly
        Next

        ' initial state
        hCurrentPanel = Nothing
        ' hCurrentPanel was just cleared, so this call highlights General and really selects its
        ' page, and the call that follows returns early because the page is already current.
        SetOptionMenuButtonBackground(btnGeneral)
        SetCurrentOption(btnGeneral)

        MValidator = New FormValidator()

        ' When the validator moves focus to a field, this shows the tab holding it so the user can
        ' see the field.
        AddHandler MValidator.MovingFocusToControl, AddressOf MValidator_MovingFocusToControl

        'Add Controls to Validator
        AddValidators()

    End Sub

    Private Sub AddValidators()
        'General
        MValidator.AddNotBlank(txtCoreEndpointName, App.Configuration.CoreEndPointName)
        MValidator.AddInteger(txtRescanResetTmr, App.Configuration.RescanResetTmr, 1, 99999)
        ' The checkbox and serial label are filled here but not validated; setting Checked raises
        ' CheckedChanged when the value changes, which swaps the file logger.
        cbEnableVerboseLogging.Checked = App.Configuration.VerboseLoggingEnabled
        lblSerialNumber.Text = App.Configuration.SerialNumber

        'RFID Reader Antenna 1
        MValidator.AddNotBlank(txtUserId, App.Configuration.Ant1UserId)
        ' The text is accepted as a double only between 1 and 32.
        MValidator.AddDouble(txtAnt1RFIDPower, App.Configuration.Ant1TxPower_dBm, 1, 32, 5)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

        ' On failure DialogResult stays unset, so the dialog stays open for correction.
        If IsValid() Then
            SaveOptions()
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click

        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnOption_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGeneral.Click, btnRFIDReader.Click, btnSecurity.Click

        Dim btn As Button = TryCast(sender, Button)
        SetOptionMenuButtonBackground(btn)
    End Sub

    Private Sub btnSetNewPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetNewPassword.Click
        ' The stored code is a SHA-256 hash, so the typed current password is hashed before
        ' comparing, and only the new hash is saved.
        If RenleTro.Utility.Security.EncryptStringSHA256(txtCurrentPassword.Text) = App.Configuration.InstalledResourceCode Then
            If txtNewPassword1.Text = txtNewPassword2.Text Then
                App.Configuration.InstalledResourceCode = RenleTro.Utility.Security.EncryptStringSHA256(txtNewPassword1.Text)
                ' Written at once, so Cancel on the dialog does not undo a password change.
                App.Configuration.Write()
                txtCurrentPassword.Text = Nothing
                txtNewPassword1.Text = Nothing
                txtNewPassword2.Text = Nothing
            Else
                BigMessageBox.Show(My.Resources.strPasswordsDoNotMatch, "Security", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            BigMessageBox.Show(My.Resources.strInvalidExistingPassword, "Security", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Public Sub MValidator_MovingFocusToControl(ByVal Ctrl As Control)
        ' Only a field whose direct parent is a TabPage maps to a page; otherwise TryCast gives
        ' Nothing and SetCurrentOption returns.
        SetCurrentOption(TryCast(Ctrl.Parent, TabPage))
    End Sub

    Private Sub SetCurrentOption(ByVal menuButton As Button)
        If menuButton Is Nothing Then
            Return
        End If

        ' btnRFIDReader becomes RFIDReader after its three-letter prefix is dropped, and the page
        ' tabRFIDReader is then searched for in tbcPanels.
        SetCurrentOption(TryCast(GetControlFromName(tbcPanels, "tab" & menuButton.Name.Substring(3)), TabPage), menuButton)
    End Sub

    Private Sub SetCurrentOption(ByVal Panel As TabPage, Optional ByVal btn As Button = Nothing)
        ' skip if same panel
        If Panel Is Nothing OrElse Panel.Equals(hCurrentPanel) Then
            Return
        End If

        tbcPanels.SelectedTab = Panel

        ' set option label
        hCurrentPanel = Panel

        If btn Is Nothing Then
            ' When the caller passes only a page, for example from the validator, its button is
            ' found by the reverse name rule so the label can use the button text.
            btn = FindButtonFromTabPageName(tlpMenu, GetTabPageDefaultName(Panel))
        End If

        If btn IsNot Nothing Then
            ' A button with text General gives the header General Options.
            lblOptionName.Text = btn.Text + " Options"
        Else
            lblOptionName.Text = "Options"
        End If
    End Sub

    Private Sub cbEnableVerboseLogging_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbEnableVerboseLogging.CheckedChanged
        If cbEnableVerboseLogging.Checked Then
            cbEnableVerboseLogging.ImageIndex = 0
            ' The new logger is added before the other is removed, so a file logger is always
            ' registered. The one removed is named by a new FileLogger of the other level.
            AppLogger.Add(New FileLogger(LogLevel.Verbose))
            AppLogger.Remove(New FileLogger(LogLevel.Info))
        Else
            cbEnableVerboseLogging.ImageIndex = 1
            AppLogger.Add(New FileLogger(LogLevel.Info))
            AppLogger.Remove(New FileLogger(LogLevel.Verbose))
        End If
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure, so the user sees one error at
    ''' a time with the bad field selected.
    ''' </summary>
    Private Function IsValid() As Boolean
        If Not MValidator.IsControlValid(txtCoreEndpointName) Then
            BigMessageBox.Show(My.Resources.strCoreEndPointNameLengthEnd, My.Resources.strInValidEndPointName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            txtCoreEndpointName.[Select]()
            Return False
        End If

        If Not MValidator.IsControlValid(txtRescanResetTmr) Then
            BigMessageBox.Show(My.Resources.strInvalidResetTimer, My.Resources.strInValidEndPointName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            txtRescanResetTmr.[Select]()
            Return False
        End If

        If Not MValidator.IsControlValid(txtAnt1RFIDPower) Then
            BigMessageBox.Show(My.Resources.strInvalidPowerSetting, My.Resources.strInValidEndPointName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            txtAnt1RFIDPower.[Select]()
            Return False
        End If

        If Not MValidator.IsControlValid(txtUserId) Then
            BigMessageBox.Show("Invalid User Id! *" & "A valid User ID is syonymous with the printer ID in the field." & "*Valid Range is 1 - 999.", My.Resources.strInValidEndPointName, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            txtUserId.[Select]()
            Return False
        End If

        Return True
    End Function

    Private Sub SaveOptions()
        App.Configuration.CoreEndPointName = txtCoreEndpointName.Text
        ' CInt and CDbl rely on IsValid having accepted this text; SaveOptions is only called
        ' after it returns True.
        App.Configuration.RescanResetTmr = CInt(txtRescanResetTmr.Text)
        App.Configuration.VerboseLoggingEnabled = cbEnableVerboseLogging.Checked
        App.Configuration.Ant1TxPower_dBm = CDbl(txtAnt1RFIDPower.Text)
        App.Configuration.Ant1UserId = txtUserId.Text
        App.Configuration.Write()
    End Sub

    Private Function FindButtonFromTabPageName(ByVal tlp As TableLayoutPanel, ByVal tabPageName As String) As Button
        If tlp Is Nothing Then
            Return Nothing
        End If

        Return TryCast(GetControlFromName(tlp, tabPageName), Button)

    End Function

    ''' <summary>
    ''' Each level's direct children are checked before any child is searched recursively, and the
    ''' first match found is returned.
    ''' </summary>
    Private Function GetControlFromName(ByVal pControl As Control, ByVal ControlName As String) As Control

        For Each ctrl As Control In pControl.Controls
            If ctrl.Name = ControlName Then
                Return ctrl
            End If
        Next

        For Each ctrlFrame As Control In pControl.Controls
            Dim frmCtrl As Control = GetControlFromName(ctrlFrame, ControlName)
            If frmCtrl IsNot Nothing Then
                Return frmCtrl
            End If
        Next

        Return Nothing
    End Function

    ' assume tab page name follows convention : tab<menu button name w/o <btn> prefix>
    Private Function GetTabPageDefaultName(ByVal page As TabPage) As String
        ' For a page named tabSecurity this returns btnSecurity.
        Return "btn" & page.Name.Substring(3)
    End Function

    Private Sub SetOptionMenuButtonBackground(ByVal selectedButton As Button)
        ' Every menu button is reset, then only the chosen one is highlighted and its page shown,
        ' which keeps the highlight and the page in step when a button is clicked.
        For Each btn As Button In tlpMenu.Controls
            btn.BackColor = SystemColors.Control
        Next

        If selectedButton IsNot Nothing Then
            selectedButton.BackColor = Color.LightGreen
            SetCurrentOption(selectedButton)
        End If
    End Sub

End Class
