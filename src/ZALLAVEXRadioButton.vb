''' <summary>
''' A DevExpress check edit made to act as a radio button. When one is checked, it unchecks its
''' checked siblings in the same parent. A focused button rejects being unchecked, so clicking the
''' selected one leaves it selected. Focus shows a highlight that is removed on leave, and a
''' Ctrl+Shift press is forwarded to frmMain.
''' </summary>
Public Class ZALLAVEXRadioButton
    Inherits DevExpress.XtraEditors.CheckEdit

    Private cOriginalForeColor As System.Drawing.Color


    ''' <summary>
    ''' Groups are formed by shared parent only. Radio buttons in different containers never affect
    ''' each other.
    ''' </summary>
    Public Sub SOLNONEXRadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles MyBase.CheckedChanged

        If Me.Checked = True Then
            If Me.Parent IsNot Nothing Then
                For Each oCtrl As Windows.Forms.Control In Me.Parent.Controls
                    ' Matches on the type name, so every sibling whose type name contains
                    ' ZALLAVEXRadioButton belongs to one group.
                    If oCtrl.[GetType]().ToString().IndexOf("ZALLAVEXRadioButton") > -1 Then
                        ' Siblings are told apart from this button by Name. A sibling with the
                        ' same Name, including two empty names, is never unchecked.
                        If oCtrl.Name <> Me.Name Then
                            If DirectCast(oCtrl, ZALLAVEXRadioButton).Checked = True Then
                                If DirectCast(oCtrl, ZALLAVEXRadioButton).Focused Then ' L'ho cliccato io manualmente
                                    ' Moving focus here first matters. When the sibling is
                                    ' unchecked, its own handler reaches the Else branch, and
                                    ' while still focused it would set itself checked again.
                                    Me.Focus()
                                End If
                                DirectCast(oCtrl, ZALLAVEXRadioButton).Checked = False
                            End If
                        End If
                    End If
                Next
            End If
        Else
            ' A CheckEdit toggles on click. Clicking the checked, focused button sets it false,
            ' and this line restores true, which re-runs the handler with nothing left to uncheck.
            If Me.Focused Then Me.Checked = True
        End If

    End Sub

    Private Sub SOLNONEXRadioButton_Enter(sender As Object, e As EventArgs) Handles Me.Enter

        cOriginalForeColor = Me.ForeColor
        ' The highlight is alpha 255 with R 255, G 255 and B 155. The sum is 665, which is above
        ' 400, so the text is set to black.
        Me.BackColor = System.Drawing.Color.FromArgb(255, 255, 255, 155)

        If Me.BackColor.R > 200 OrElse Me.BackColor.G > 200 OrElse Me.BackColor.B > 200 Then
            If CInt(Me.BackColor.R) + Me.BackColor.G + Me.BackColor.B > 400 Then
                Me.ForeColor = System.Drawing.Color.Black
            End If
        End If

        SoftKeyboard.hideKeyBoard()

    End Sub

    Private Sub SOLNONEXRadioButton_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' Leave resets the back colour to Transparent and restores the fore colour saved on Enter.
        Me.BackColor = System.Drawing.Color.Transparent
        Me.ForeColor = cOriginalForeColor
    End Sub

    Private Sub ZALLAVEXRadioButton_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' The cast to frmMain is unchecked, so the button must be hosted by a frmMain.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub

End Class
