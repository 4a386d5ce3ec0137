' Stand-in for the outside RenleTro Windows Forms helpers: the options form's validator, its big
' message box and the on-screen keyboard button.
Imports System.Globalization

Namespace RenleTro.Windows.Forms

    Public Class FormValidator
        Public Event MovingFocusToControl(ByVal Ctrl As Control)

        ''' <summary>Each box's rule on its text.</summary>
        Private ReadOnly mRules As New Dictionary(Of Control, Func(Of String, Boolean))

        Public Sub AddNotBlank(ByVal box As TextBox, ByVal value As String)
            Add(box, value, Function(text) Not String.IsNullOrWhiteSpace(text))
        End Sub

        Public Sub AddInteger(ByVal box As TextBox, ByVal value As Integer, ByVal min As Integer, ByVal max As Integer)
            Add(box, value.ToString(), Function(text)
                                           Dim number As Integer
                                           Return Integer.TryParse(text, NumberStyles.Integer, CultureInfo.CurrentCulture, number) AndAlso number >= min AndAlso number <= max
                                       End Function)
        End Sub

        ''' <param name="maxLength">The most characters the box takes.</param>
        Public Sub AddDouble(ByVal box As TextBox, ByVal value As Double, ByVal min As Double, ByVal max As Double, ByVal maxLength As Integer)
            box.MaxLength = maxLength
            Add(box, value.ToString(), Function(text)
                                           Dim number As Double
                                           Return Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) AndAlso number >= min AndAlso number <= max
                                       End Function)
        End Sub

        Private Sub Add(ByVal box As TextBox, ByVal text As String, ByVal rule As Func(Of String, Boolean))
            box.Text = text
            mRules(box) = rule
        End Sub

        ''' <summary>
        ''' Whether the box's text keeps its rule; when it does not, MovingFocusToControl is raised
        ''' with the box first.
        ''' </summary>
        Public Function IsControlValid(ByVal Ctrl As Control) As Boolean
            If mRules(Ctrl)(Ctrl.Text) Then Return True
            RaiseEvent MovingFocusToControl(Ctrl)
            Return False
        End Function
    End Class

    Public NotInheritable Class BigMessageBox
        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

End Namespace

Namespace RenleTro

    ''' <summary>The button that would open an on-screen keyboard for FocusControl; a plain button here.</summary>
    Public Class OnScreenKeyboardButton
        Inherits Button

        Public Property FocusControl As Control
    End Class

End Namespace
