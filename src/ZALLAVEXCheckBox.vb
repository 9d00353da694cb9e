''' <summary>
''' A DevExpress check box that highlights itself while focused and restores its text colour on
''' leave. On enter it hides the soft keyboard, and a Ctrl+Shift press is forwarded to frmMain.
''' </summary>
Public Class ZALLAVEXCheckBox
    Inherits DevExpress.XtraEditors.CheckEdit

    Private cOriginalForeColor As System.Drawing.Color


    Private Sub ZALLAVEXCheckBox_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        ' Saved on every Enter so that Leave can restore whatever colour was in use.
        cOriginalForeColor = Me.ForeColor
        Me.BackColor = System.Drawing.Color.FromArgb(255, 255, 255, 155)

        ' FromArgb(255, 255, 255, 155) gives alpha 255 with R 255, G 255 and B 155. The sum is
        ' 665, which is above 400, so the text always turns black here.
        If Me.BackColor.R > 200 OrElse Me.BackColor.G > 200 OrElse Me.BackColor.B > 200 Then
            If CInt(Me.BackColor.R) + Me.BackColor.G + Me.BackColor.B > 400 Then
                Me.ForeColor = System.Drawing.Color.Black
            End If
        End If

        SoftKeyboard.hideKeyBoard()
    End Sub

    Private Sub ZALLAVEXCheckBox_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' Leave resets the back colour to Transparent instead of the value held before Enter.
        Me.BackColor = System.Drawing.Color.Transparent
        Me.ForeColor = cOriginalForeColor
    End Sub

    Private Sub ZALLAVEXCheckBox_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Casts the host form to frmMain unchecked, so the box must be hosted by a frmMain.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub
End Class
