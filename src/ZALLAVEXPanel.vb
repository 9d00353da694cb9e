Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

''' <summary>
''' Panel that hides the soft keyboard on click, wheel and scroll, and can move a header panel and a
''' side panel in step with its own scrolling.
''' </summary>
Public Class ZALLAVEXPanel
    Inherits PanelControl
    Public oLastSizeSend As Size
    Public bFlowLayout As Boolean = False
    Public arBarCtrl As List(Of Control)
    ''' <summary>
    ''' Slash-separated path of control names, looked up from the form down, to the panel that
    ''' follows horizontal scrolling; the next field does the same for vertical scrolling.
    ''' </summary>
    Public SOLNONEXPanelTopSyncScrollH As String = ""
    Public SOLNONEXPanelLeftSyncScrollV As String = ""
    Dim oSyncTop As ZALLAVEXPanel = Nothing
    Dim oSyncLeft As ZALLAVEXPanel = Nothing
    Public Sub New()
        MyBase.New()
        BorderStyle = BorderStyles.NoBorder
    End Sub

    Private Sub ZALLAVEXPanel_Click(sender As Object, e As EventArgs) Handles Me.Click
        SoftKeyboard.hideKeyBoard()
        If Me.FindForm IsNot Nothing Then
            If Me.FindForm.Name = csXForceDialog Then Exit Sub
        End If
        ' Every form other than csXForceDialog that reaches here is cast to frmMain.
        CType(Me.FindForm, frmMain).NascondSmartArt()
        CType(Me.FindForm, frmMain).frmAuto.Nascondi()
    End Sub
    Private Sub ZALLAVEXPanel_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        SoftKeyboard.hideKeyBoard()
        ' Each hide call has its own Try, so a failing first call still lets the second one run.
        Try
            CType(Me.FindForm, frmMain).NascondSmartArt()
        Catch ex As Exception
        End Try
        Try
            CType(Me.FindForm, frmMain).frmAuto.Nascondi()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ZALLAVEXPanel_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        ' Only panels whose name ends with csBar keep arBarCtrl, the list of their child controls
        ' in the order they were first seen.
        If Me.Name.EndsWith(csBar) Then
            If arBarCtrl Is Nothing Then arBarCtrl = New List(Of Control)
            For Each oCtrl As Control In Me.Controls
                ' The whole Controls collection is rescanned on every add, so this check keeps
                ' each control in the list once.
                If arBarCtrl.Contains(oCtrl) = False Then
                    arBarCtrl.Add(oCtrl)
                End If
            Next
        End If
    End Sub
    Private Sub ZALLAVEXPanel_ControlRemoved(sender As Object, e As ControlEventArgs) Handles Me.ControlRemoved
        If Me.Name.EndsWith(csBar) Then
            If arBarCtrl Is Nothing Then arBarCtrl = New List(Of Control)
' RemoveAt shifts the later indexes, so the scan restarts from zero until no stale entry is left.
RestartDelete:
            For i As Integer = 0 To arBarCtrl.Count - 1
                If Me.Controls.Contains(arBarCtrl(i)) = False Then
                    arBarCtrl.RemoveAt(i)
                    GoTo RestartDelete
                End If
            Next
        End If
    End Sub
    Public Overridable Sub ZALLAVEXPanel_Scroll(sender As Object, e As XtraScrollEventArgs) Handles Me.Scroll
        Dim strMessageboxTitle As String = "Debug"
        Try
            SoftKeyboard.hideKeyBoard()
            ' The smart art and the autocomplete list belong to frmMain; a panel on another form
            ' (such as csXForceDialog) has none to hide.
            If TypeOf Me.FindForm Is frmMain Then
                CType(Me.FindForm, frmMain).NascondSmartArt()
                CType(Me.FindForm, frmMain).frmAuto.Nascondi()
            End If


            ' Verifica se l'utente ha definito un controllo su cui sincronizzare lo scroll
            If SOLNONEXPanelTopSyncScrollH <> "" Then
                ' Se non l'abbiamo ancora trovato
                If oSyncTop Is Nothing Then
                    ' Facciamo iterare tutto l'albero, partendo dalla Form che lo contiene ed andando fino al controllo SOLNONEX
                    Dim ctr As Control = Nothing
                    ' Empty segments are skipped, so "a//b" takes the same lookups as "a/b". Each
                    ' name is searched inside the control found for the previous name. The path is
                    ' resolved once: the string is cleared afterwards even when nothing was found.
                    Dim arNames() As String = SOLNONEXPanelTopSyncScrollH.Split("/"c)
                    For Each strName As String In arNames
                        If strName <> "" Then
                            If ctr Is Nothing Then
                                ctr = CType(Me.FindForm, frmMain).SOLNONEXFindControlByName(CType(Me.FindForm, frmMain), strName)
                            Else
                                ctr = CType(Me.FindForm, frmMain).SOLNONEXFindControlByName(ctr, strName)
                            End If
                        End If
                    Next
                    ' Impostiamo oSync con quello trovato
                    oSyncTop = CType(ctr, ZALLAVEXPanel)

                    ' mettiamo vuoto cosi quando esauriamo le Form popolati torneremo ad oSync=Nothing
                    SOLNONEXPanelTopSyncScrollH = ""
                End If
            End If            ' Verifica se l'utente ha definito un controllo su cui sincronizzare lo scroll
            ' Same lookup as for the top panel, for the panel that follows vertical scrolling.
            If SOLNONEXPanelLeftSyncScrollV <> "" Then
                ' Se non l'abbiamo ancora trovato
                If oSyncLeft Is Nothing Then
                    ' Facciamo iterare tutto l'albero, partendo dalla Form che lo contiene ed andando fino al controllo SOLNONEX
                    Dim ctr As Control = Nothing
                    Dim arNames() As String = SOLNONEXPanelLeftSyncScrollV.Split("/"c)
                    For Each strName As String In arNames
                        If strName <> "" Then
                            If ctr Is Nothing Then
                                ctr = CType(Me.FindForm, frmMain).SOLNONEXFindControlByName(CType(Me.FindForm, frmMain), strName)
                            Else
                                ctr = CType(Me.FindForm, frmMain).SOLNONEXFindControlByName(ctr, strName)
                            End If
                        End If
                    Next
                    ' Impostiamo oSync con quello trovato
                    oSyncLeft = CType(ctr, ZALLAVEXPanel)

                    ' mettiamo vuoto cosi quando esauriamo le Form popolati torneremo ad oSync=Nothing
                    SOLNONEXPanelLeftSyncScrollV = ""
                End If
            End If

            ' Spostiamo i controlli come fa la Form
            Select Case e.ScrollOrientation
                Case ScrollOrientation.HorizontalScroll
                    If oSyncTop IsNot Nothing Then
                        ' The negative offset keeps the header aligned with the content: scrolled
                        ' 120 px right, the header sits at Left = -120.
                        oSyncTop.Left = -e.NewValue
                        oSyncTop.Refresh()
                    End If
                Case ScrollOrientation.VerticalScroll
                    If oSyncLeft IsNot Nothing Then
                        oSyncLeft.Top = -e.NewValue
                        oSyncLeft.Refresh()
                    End If
            End Select

        Catch ex As Exception
            ' Any failure while hiding or syncing is shown in a message box and does not leave the
            ' scroll event.
            MessageBox.Show("Error: " & ex.ToString, strMessageboxTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' Get rid of managed resources
            oSyncTop = Nothing
            oSyncLeft = Nothing
        End If

        ' Now get rid of unmanaged resources
        MyBase.Dispose(disposing)
    End Sub

    Private Sub ZALLAVEXPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Ctrl+Shift without Alt hands the panel to the main window; Ctrl+Alt+Shift is ignored.
        If (ModifierKeys And Keys.Control) = Keys.Control Then
            If (ModifierKeys And Keys.Shift) = Keys.Shift Then
                If Not (ModifierKeys And Keys.Alt) = Keys.Alt Then ' Brutto ma è così
                    CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
                End If
            End If
        End If
    End Sub
End Class
