' Tab page that exposes PageVisible and PageEnabled through SetVisible and SetEnable and calls
' SoftKeyboard.hideKeyBoard when clicked. It passes a Ctrl+Shift mouse press without Alt to the
' host form's CtrlShiftClick.
Imports DevExpress.XtraTab

Public Class ZALLAVEXTabPage
    Inherits XtraTabPage
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub SetVisible(ByVal bVis As Boolean)
        Me.PageVisible = bVis
    End Sub
    Public Sub SetEnable(ByVal bEnab As Boolean)
        Me.PageEnabled = bEnab
    End Sub
    Private Sub ZALLAVEXTabPage_Click(sender As Object, e As EventArgs) Handles Me.Click
        SoftKeyboard.hideKeyBoard()
    End Sub

    Private Sub ZALLAVEXTabPage_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                ' Holding Alt as well cancels the call.
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è cosi
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
