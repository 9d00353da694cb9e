''' <summary>
''' A no-wrap DevExpress button that hides the soft keyboard on every press and records the press
''' time. A Ctrl+Shift press is forwarded to the hosting frmMain.
''' </summary>
Public Class ZALLAVEXButton
    Inherits DevExpress.XtraEditors.SimpleButton

    Public dtMouseDown As DateTime = DateTime.MinValue
    Public bSubmenu As Boolean = False

    Sub New()
        Me.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
    End Sub


    Public Sub ZALLAVEXButton_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        SoftKeyboard.hideKeyBoard()

        ' Kept in the public field for callers; this class never reads it back.
        dtMouseDown = DateTime.Now

        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub

End Class
