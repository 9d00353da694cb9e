' Tab control with a case-insensitive lookup of pages by name. On a page change it sends TAB when
' the new page has no tab stops among its direct children. Entering it calls
' SoftKeyboard.hideKeyBoard, and a Ctrl+Shift press without Alt goes to the host form's
' CtrlShiftClick.
Imports DevExpress.XtraTab

Public Class ZALLAVEXTabControl
    Inherits XtraTabControl
    Public strPageFocusedstartup As String = ""
    Public nLastPage As Integer = -1
    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub SOLNONEXTabControl_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        SoftKeyboard.hideKeyBoard()
    End Sub

    ''' <summary>
    ''' Default property, so tabs("general") finds a page named "General"; it returns Nothing when
    ''' no name matches or the lookup throws, for example on a Nothing name.
    ''' </summary>
    Default Public ReadOnly Property SOLNONEXTabPages(ByVal strName As String) As XtraTabPage
        Get
            Try
                strName = strName.ToUpper
                For i As Integer = 0 To TabPages.Count - 1
                    If TabPages(i).Name.ToUpper = strName Then
                        Return TabPages(i)
                    End If
                Next
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public Sub SOLNONEXTabControl_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles Me.SelectedPageChanged

        If e.Page Is Nothing Then Exit Sub
        'SALTO IL PRIMO CONTROLLO PER EVITARE DI SFONDARE NELLE PIASTRELLE REPEATER
        Dim nCont As Integer = 0
        For j As Integer = 0 To e.Page.Controls.Count - 1
            If e.Page.Controls(j).TabStop Then nCont += 1
        Next
        ' A direct child with TabStop set means focus can already land on the page, so no key is
        ' sent.
        If nCont > 0 Then Exit Sub

        If e.Page.Controls.Count > 0 Then
            ' TAB is sent only when the page's first child has children of its own, this control
            ' holds focus, and no Shift, Ctrl or Alt is held.
            If e.Page.Controls(0).Controls.Count > 0 And Me.Focused Then
                If ((ModifierKeys And Keys.Shift) <> 0 Or (ModifierKeys And Keys.Control) <> 0 Or (ModifierKeys And Keys.Alt) <> 0) Then Exit Sub
                SendKeys.Send("{TAB}")
            End If
        End If
    End Sub

    Private Sub ZALLAVEXTabControl_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è cosi
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
