' Combo box whose value can only be picked from its list and which is tinted while focused. Each
' time the list opens, the popup is sized from its item count and font height, then rescaled by
' the host form when that form's nDpi exceeds 96.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Public Class ZALLAVEXComboBox
    Inherits ComboBoxEdit
    Public Sub New()
        MyBase.New()
        ' Typing is disabled, so the value changes only when an item is selected.
        Properties.TextEditStyle = TextEditStyles.DisableTextEditor
        Properties.DropDownRows = 20
        Properties.AutoHeight = False
    End Sub

    Private Sub ZALLAVEXComboBox_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        BackColor = Color.FromArgb(255, 255, 255, 155)
        SoftKeyboard.hideKeyBoard()
    End Sub
    Private Sub ZALLAVEXComboBox_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        BackColor = Color.White
    End Sub

    Private Sub ZALLAVEXComboBox_Popup(sender As Object, e As EventArgs) Handles Me.Popup
        PopupForm.ListBox.Font = Font
        If Me.ContainsFocus = False Then
            'COMBO PROBLEMS __ Se il cursore e' dentro l'UserControl, ma la finestra non ha ancora il Focus allora al passaggio del cursore mandiamo l'evento Enter
            If Me.FindForm IsNot Nothing Then
                ' Raising Enter runs the Enter handler, which tints the box; the sizing below is
                ' skipped for this opening.
                MyBase.OnEnter(New EventArgs)
            Else
                ClosePopup()
            End If
            Exit Sub
        End If
        ' END COMBO PROBLEMS

        PopupForm.ListBox.ItemHeight = PopupForm.ListBox.Font.Height

        If DirectCast(Me.PopupForm.ListBox.DataSource, ComboBoxItemCollection).Count > 15 Then
            Dim nOldHeight As Integer = Me.PopupForm.Height
            ' Above 15 items the height is capped at 16 font heights; for example, a font height
            ' of 13 gives 208 pixels.
            Me.PopupForm.Height = 16 * PopupForm.ListBox.Font.Height
            If Me.PointToScreen(New Point(0, 0)).Y > Me.PopupForm.Top Then
                ' Here the popup opened above the box, so its top moves down by the height removed
                ' and its lower edge stays against the box.
                Me.PopupForm.Top += (nOldHeight - Me.PopupForm.Height)
            End If
        Else
            ' With 15 items or fewer, the height is one font height per item plus 5; for example,
            ' 4 items at height 13 give 57.
            Me.PopupForm.Height = (DirectCast(Me.PopupForm.ListBox.DataSource, ComboBoxItemCollection).Count * PopupForm.ListBox.Font.Height) + 5
        End If

        'UI _ Quando il DPI e' impostato sulla stampante scala la combo in relazione
        If CType(Me.FindForm, frmMain).nDpi > 96 Then
            Me.PopupForm.ListBox.ItemHeight = CType(Me.FindForm, frmMain).NN(CInt(Font.Size + 12))
            Me.PopupForm.Height = CType(Me.FindForm, frmMain).NN(Me.PopupForm.Height)
        End If
    End Sub

    Private Sub ZALLAVEXComboBox_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Only Ctrl+Shift without Alt reaches the host form's CtrlShiftClick.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è cosi
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
