''' <summary>
''' A flat, transparent, margin-free label with an optional 3D border that hides the soft keyboard
''' when clicked. A plain double-click copies its text to the clipboard and shows a pinnable alert.
''' A Ctrl+Shift press is forwarded to frmMain.
''' </summary>
Public Class ZALLAVEXLabel
    Inherits System.Windows.Forms.Label

    Public Sub New()
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        Me.Margin = New Padding(0)
        Me.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' True gives a Fixed3D border and False removes it.
    ''' </summary>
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
        ' An empty label is left alone, so neither the clipboard nor an alert is touched.
        If Me.Text = "" Then Exit Sub
        ' Each modifier is tested by bit. Holding Alt, Ctrl or Shift, alone or together, skips the
        ' copy.
        If (Control.ModifierKeys And Keys.Alt) = 0 AndAlso (Control.ModifierKeys And Keys.Control) = 0 AndAlso (Control.ModifierKeys And Keys.Shift) = 0 Then
            Clipboard.SetText(Me.Text)
            Dim oAlertInfo As New DevExpress.XtraBars.Alerter.AlertInfo("", "")
            oAlertInfo.Caption = " Label text copied"
            oAlertInfo.Text = Me.Text
            Dim oAlert = New ZALLAVEXAlertPopUp
            oAlert.ShowPinButton = True
            oAlert.ShowToolTips = True
            oAlert.ShowCloseButton = True
            oAlert.AppearanceCaption.Font = New Drawing.Font(oAlert.AppearanceCaption.Font.FontFamily, 10)
            ' The text reuses the caption's font family, so caption and body share one face at 10
            ' points.
            oAlert.AppearanceText.Font = New Drawing.Font(oAlert.AppearanceCaption.Font.FontFamily, 10)
            oAlert.AutoHeight = True
            ' The copied text is passed as-is. If it contains HTML-style tags, the alert renders
            ' them instead of showing them literally.
            oAlert.AllowHtmlText = True
            ' The delay is in milliseconds. 999999999 ms is about 11.5 days, so in practice the
            ' alert stays until it is closed or pinned.
            oAlert.AutoFormDelay = 999999999
            ' Shown with no owner form, so it does not depend on which window holds the label.
            oAlert.Show(Nothing, oAlertInfo)
        End If

    End Sub

    ''' <summary>
    ''' The host form must be a frmMain, because the cast is unchecked.
    ''' </summary>
    Private Sub ZALLAVEXLabel_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub
End Class
