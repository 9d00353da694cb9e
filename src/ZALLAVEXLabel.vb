''' <summary>
''' Flat, transparent label with zero margin so it blends into its parent's background.
''' </summary>
Public Class ZALLAVEXLabel
    Inherits System.Windows.Forms.Label

    Public Sub New()
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        Me.Margin = New Padding(0)
        Me.BackColor = Color.Transparent
    End Sub

    Public Sub ShowBorder(bShow As Boolean)
        If bShow = True Then
            Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        Else
            Me.BorderStyle = Windows.Forms.BorderStyle.None
        End If
    End Sub

    Private Sub ZALLAVEXLabel_Click(sender As Object, e As EventArgs) Handles Me.Click
        SoftKeyboard.hideKeyBoard()
    End Sub

    Private Sub ZALLAVEXLabel_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        ' Empty text is never copied and no popup is shown.
        If Me.Text = "" Then Exit Sub
        ' Copies only on a plain double-click. Any held Alt, Ctrl or Shift skips it, keeping it
        ' apart from the Ctrl+Shift mouse-down.
        If (Control.ModifierKeys And Keys.Alt) = 0 AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso (Control.ModifierKeys And Keys.Shift) = 0 Then
            Clipboard.SetText(Me.Text)
            Dim OBJTESTO As New DevExpress.XtraBars.Alerter.AlertInfo("", "")
            OBJTESTO.Caption = " Label text copied"
            OBJTESTO.Text = Me.Text
            Dim AL = New ZALLAVEXAlertPopUp
            AL.ShowPinButton = True
            AL.ShowToolTips = True
            AL.ShowCloseButton = True
            AL.AppearanceCaption.Font = New Drawing.Font(AL.AppearanceCaption.Font.FontFamily, 10)
            ' The text font also takes the caption's family, so both lines show at 10 points.
            AL.AppearanceText.Font = New Drawing.Font(AL.AppearanceCaption.Font.FontFamily, 10)
            AL.AutoHeight = True
            AL.AllowHtmlText = True
            ' 999,999,999 ms is about 11.6 days, so the popup effectively stays until it is
            ' closed.
            AL.AutoFormDelay = 999999999
            AL.Show(Nothing, OBJTESTO)
        End If

    End Sub

    Private Sub ZALLAVEXLabel_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Same rule as the panel: exactly Ctrl+Shift, inside a frmMain.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub
End Class
