''' <summary>
''' Rich edit control that starts in the simple view. Releasing the mouse shows the on-screen
''' keyboard when the control is enabled and visible and hides it otherwise. A Ctrl+Shift click
''' without Alt hands the control to the owning frmMain's CtrlShiftClick, so the control has to sit
''' on that form.
''' </summary>
Public Class ZALLAVEXHtmlTextBox
    Inherits DevExpress.XtraRichEdit.RichEditControl

    Public nMaxLen As Integer = 0
    Public EXT As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
    End Sub

    Public Sub ZALLAVEXHtmlTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Me.Enabled And Me.Visible Then
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
    End Sub

    Private Sub ZALLAVEXHtmlTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Not (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub
End Class
