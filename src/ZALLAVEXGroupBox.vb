' Group panel that calls SoftKeyboard.hideKeyBoard when clicked and hands a Ctrl+Shift mouse press
' to the host form's CtrlShiftClick; oLastSizeSend is a public Size the class itself does not
' touch.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Public Class ZALLAVEXGroupBox
    Inherits GroupControl
    Public oLastSizeSend As Size
    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub ZALLAVEXGroupBox_Click(sender As Object, e As EventArgs) Handles Me.Click
        SoftKeyboard.hideKeyBoard()
    End Sub
    Private Sub ZALLAVEXGroupBox_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Alt must be released, so Ctrl+Shift+Alt presses are ignored.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è cosi
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
