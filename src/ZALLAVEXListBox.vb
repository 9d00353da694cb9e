' List box that is tinted while it has focus, returns to white when focus leaves, and calls
' SoftKeyboard.hideKeyBoard on entry. A Ctrl+Shift mouse press without Alt is passed to the host
' form's CtrlShiftClick.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Public Class ZALLAVEXListBox
    Inherits ListBoxControl
    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub ZALLAVEXListBox_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        ' The tint replaces BackColor, and Leave sets it to White rather than to whatever color
        ' was there before.
        BackColor = Color.FromArgb(255, 255, 255, 155)
        SoftKeyboard.hideKeyBoard()
    End Sub
    Private Sub ZALLAVEXListBox_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        BackColor = Color.White
    End Sub

    Private Sub ZALLAVEXListBox_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è cosi
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
