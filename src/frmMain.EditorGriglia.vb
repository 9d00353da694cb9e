' Adds grid-cell editing behaviour to the main form. Alt+F1 in a memo cell opens a large text box,
' and a button-edit cell selects all its text on the first click. Date-type cells get shortcut
' keys and digit-to-date reformatting, and numeric cells filter keys and enforce a length limit. A
' right-click is routed to a context-menu control on the hosting form, and a left-click in the
' grid's top-left corner requests a layout configuration. In-place editors find their column by
' casting their Parent to ZALLAVEXGrid. The column's bSelAll flag is shared by Enter, MouseUp and
' KeyPress.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting

Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>
    ''' Requires memo.Parent to be a ZALLAVEXGrid whose DefaultView is a ZALLAVEXGridView; otherwise
    ''' a cast fails and the catch below reports it.
    ''' </summary>
    Private Sub GridMemoEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        'GESTIONE BIG BOX PER MEMO EDIT
        Dim memo As DevExpress.XtraEditors.MemoEdit = CType(sender, DevExpress.XtraEditors.MemoEdit)
        ' Ignores keys unless the memo editor itself, or one of its children, holds focus.
        If Not memo.ContainsFocus Then Exit Sub
        Dim value As String = ""
        Dim bDisabled As Boolean = False
        Try
            If e.Alt And Not e.Control And e.KeyCode = Windows.Forms.Keys.F1 Then
                ' Marked handled before the dialog opens, so the editor does not process Alt+F1
                ' itself.
                e.Handled = True
                value = memo.EditValue
                ' Falls back to Text, then to an empty string, so SOLNONEXBigBox never gets Nothing.
                If value Is Nothing Then value = memo.Text
                If value Is Nothing Then value = ""
                ' The text box opens read-only when the focused column is read-only or the whole
                ' form is disabled.
                bDisabled = CType(CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView, SytaVan.ZALLAVEXGridView).FocusedColumn.ReadOnly
                If Not Enabled Then bDisabled = True
                Dim column As ZALLAVEXGridColumn = CType(CType(CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView, SytaVan.ZALLAVEXGridView).FocusedColumn, SytaVan.ZALLAVEXGridColumn)
                ' When the focused row handle equals the handle GridConvnRiga returns here, TAB is
                ' sent first and the result is applied with SetFocusedValue only; otherwise the
                ' result goes to both the open editor and the cell.
                If CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView.FocusedRowHandle = GridConvnRiga(-2147483647, False) Then
                    Dim strRet2 As String = SOLNONEXBigBox(value, column.Caption, 0, True, bDisabled, False)
                    Windows.Forms.SendKeys.SendWait("{TAB}")
                    CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView.SetFocusedValue(strRet2)
                Else
                    Dim strRet1 As String = SOLNONEXBigBox(value, column.Caption, 0, True, bDisabled, False)
                    ' Writing the active editor's text as well lets the open editor show the
                    ' returned text, not just the underlying cell value.
                    CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView.ActiveEditor.Text = strRet1
                    CType(memo.Parent, SytaVan.ZALLAVEXGrid).DefaultView.SetFocusedValue(strRet1)
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a failed cast, is shown as full text in a warning box
            ' instead of leaving the key handler.
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Arms a one-shot select-all on the focused column; the next MouseUp consumes it unless a
    ''' KeyPress clears it first.
    ''' </summary>
    Private Sub GridButtonEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim column As ZALLAVEXGridColumn = Nothing
        Dim edit As DevExpress.XtraEditors.ButtonEdit = sender
        column = DirectCast(DirectCast(edit.Parent, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn)
        column.bSelAll = True
    End Sub

    Private Sub GridButtonEdit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim column As ZALLAVEXGridColumn = Nothing
        Dim edit As DevExpress.XtraEditors.ButtonEdit = sender
        column = DirectCast(DirectCast(edit.Parent, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn)
        ' Selects all text once after the click that entered the editor; later clicks place the
        ' caret normally.
        If column.bSelAll Then
            column.bSelAll = False
            CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' For date columns ("S"), bare digit strings are reformatted on leaving the cell. For example,
    ''' "050324" becomes "05/03/24", and "0503" first gets the current four-digit year appended and
    ''' then becomes "05/03/" followed by that year.
    ''' </summary>
    Private Sub GridButtonEdit_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim column As ZALLAVEXGridColumn = Nothing
        Dim edit As DevExpress.XtraEditors.ButtonEdit = sender
        column = DirectCast(DirectCast(edit.Parent, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn)
        Dim t As String = CType(sender, DevExpress.XtraEditors.ButtonEdit).Text
        If column.SOLNONEXTipoColonna = "S" Then
            ' Four digits are taken as day and month, so the result has eight digits and falls
            ' into the 6-or-8 branch below.
            If t.Length = 4 And IsNumeric(t) Then t = t & Date.Now.Year.ToString
            If (t.Length = 6 Or t.Length = 8) And IsNumeric(t) Then
                t = t.Substring(0, 2) + "/" + t.Substring(2, 2) + "/" + t.Substring(4)
            End If
            ' Only assigns when the text actually changed, so unchanged input raises no extra text
            ' change.
            If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text <> t Then
                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = t
            End If
        End If
    End Sub

    ''' <summary>
    ''' Typing cancels the pending select-all. Numeric and date columns then get their own key
    ''' handling; other column types are left untouched.
    ''' </summary>
    Private Sub GridButtonEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim column As ZALLAVEXGridColumn = Nothing
        Dim edit As DevExpress.XtraEditors.ButtonEdit = sender
        column = DirectCast(DirectCast(edit.Parent, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn)
        column.bSelAll = False
        If column.SOLNONEXTipoColonna = "N" Then ' numerica
            If e.KeyChar = "." Then
                ' Under it-IT culture, a typed "." becomes the "," decimal separator, but only
                ' while the current text is already numeric.
                If Threading.Thread.CurrentThread.CurrentCulture.ToString = "it-IT" And IsNumeric(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then e.KeyChar = ","
            End If
            ' Characters other than digits and backspace leave the handler early and are not
            ' blocked; they also skip the length check.
            If Val(e.KeyChar) = 0 And Not e.KeyChar = "0" And Not Asc(e.KeyChar) = 8 Then
                Exit Sub
            Else
                '***** Controlla che non ci siano piu caratteri x maxlen
                If column.nMaxLen > 0 Then
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Length >= column.nMaxLen Then
                        ' At the limit, digits are swallowed unless some text is selected and
                        ' would be replaced. For example, with nMaxLen 5, "12345" and no
                        ' selection, typing "6" is discarded.
                        If Not Asc(e.KeyChar) = 8 And CType(sender, DevExpress.XtraEditors.ButtonEdit).SelectionLength = 0 Then e.Handled = True
                    End If
                End If
            End If
        End If
        If column.SOLNONEXTipoColonna = "S" Then ' data
            Select Case e.KeyChar.ToString
                ' "(" or "-" steps the date back one day, and an empty cell becomes yesterday. Any
                ' date at or before the lower-bound literal is set to that literal.
                Case "(", "-"
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Trim = "" Then
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = Date.Now.AddDays(-1).ToShortDateString()
                    Else
                        If IsDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then
                            Dim dIn As Date = CDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                            ' Compared as dates: as short-date strings the day would come first.
                            If dIn > #1/1/1900# Then
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text).AddDays(-1).ToShortDateString()
                            Else
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = #1/1/1900#.ToShortDateString()
                            End If
                        Else
                            ' Text that is not a date is left alone, and the key is not marked
                            ' handled, so the character is typed normally.
                            Exit Sub
                        End If
                    End If
                    ' Handled, so the shortcut character itself is not inserted into the text.
                    e.Handled = True
                ' "+" or ")" steps forward one day, mirroring the backward case. An empty cell
                ' becomes tomorrow, and dates at or after the upper-bound literal are set to it.
                Case "+", ")"
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Trim = "" Then
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = Date.Now.AddDays(1).ToShortDateString()
                    Else
                        If IsDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text) Then
                            Dim dIn As Date = CDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text)
                            If dIn < #12/31/2099# Then
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CDate(CType(sender, DevExpress.XtraEditors.ButtonEdit).Text).AddDays(1).ToShortDateString()
                            Else
                                CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = #12/31/2099#.ToShortDateString()
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                    e.Handled = True

                ' Pressing "T" twice in a row therefore goes from today to yesterday.
                Case "t", "T"
                    ' Today becomes yesterday; anything else becomes today.
                    If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = Date.Now.ToShortDateString Then
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = Date.Now.AddDays(-1).ToShortDateString()
                    Else
                        CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = Date.Now.ToShortDateString()
                    End If
                    e.Handled = True
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Overwrites downloadedInstaller.json in the application's startup folder with the given text;
    ''' write errors are shown rather than thrown.
    ''' </summary>
    Private Sub SaveInstallerInfo(ByVal content As String)
        Dim path As String = ""
        Try
            path = Application.StartupPath & "\downloadedInstaller.json"
            IO.File.WriteAllText(path, content)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' On right-click, finds the grid view either from the view itself or from an in-place
    ''' TextEdit, CheckEdit or ButtonEdit, matched by substring of the sender's type name. It then
    ''' opens the control named by the view's SOLNONEXMenuContext.
    ''' </summary>
    Private Sub GridContext_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim isGridView As Boolean = False
        Dim view As ZALLAVEXGridView = Nothing
        If e.Button = MouseButtons.Right Then
            If sender.GetType().ToString.IndexOf("GridView") > -1 Then
                view = CType(sender, ZALLAVEXGridView)
                isGridView = True
            ElseIf sender.GetType().ToString.IndexOf("TextEdit") > -1 Then
                view = DirectCast(CType(sender, DevExpress.XtraEditors.TextEdit).Parent, ZALLAVEXGrid).DefaultView
            ElseIf sender.GetType().ToString.IndexOf("CheckEdit") > -1 Then
                view = DirectCast(CType(sender, DevExpress.XtraEditors.CheckEdit).Parent, ZALLAVEXGrid).DefaultView
            ElseIf sender.GetType().ToString.IndexOf("ButtonEdit") > -1 Then
                view = DirectCast(CType(sender, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid).DefaultView
            End If
            If view Is Nothing Then Exit Sub
            ' Clicks on the view itself within 20 pixels of its left or top edge are ignored;
            ' clicks on editors are always handled.
            If (e.X > 20 And e.Y > 20) Or Not isGridView Then
                Dim o As System.Windows.Forms.Control = CType(view.GridControl, Control).Parent
                ' Walks up parents until a control whose type is SytaVan.NTSUIFORM is reached, so
                ' the grid must sit inside such a form.
                Do Until o.GetType.ToString = "SytaVan.NTSUIFORM"
                    o = o.Parent
                Loop
                For Each oCnt1 As Windows.Forms.Control In o.Controls
                    If oCnt1.Name.EndsWith("SOLNONEX_TABBED") Then
                        For Each ocnt2 As Windows.Forms.Control In oCnt1.Controls
                            ' Only the first matching control in the first matching SOLNONEX_TABBED
                            ' container is used.
                            If ocnt2.Name.EndsWith(view.SOLNONEXMenuContext) Then
                                ' A plain TextEdit is first tabbed out of, through an asynchronous
                                ' Send, before the menu control is triggered.
                                If sender.GetType().ToString = "DevExpress.XtraEditors.TextEdit" Then Windows.Forms.SendKeys.Send("{TAB}")
                                Controllo_MouseClick(ocnt2, Nothing)
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The initial sKey value is replaced: the key is the form name, instance id and grid name
    ''' joined by dots, with ADR_GRIDCONFIG appended directly. For example, form "frmA", instance 3
    ''' and grid "grd1" give "frmA.3.grd1ADR_GRIDCONFIG". The reply from InviaRicevi goes straight
    ''' to ProcessServerMessage.
    ''' </summary>
    Public Sub GriConfig(ByRef oGrid As Control)

        Dim sKey As String = "KEY_GRIDLAYOUT"
        Dim inVal As String = ""
        sKey = FindFormFromControl(oGrid).Name & "." & FindFormFromControl(oGrid).nIstanceID.ToString & "." & oGrid.Name & "ADR_GRIDCONFIG"

        inVal = InviaRicevi(sKey)
        ProcessServerMessage(inVal)

    End Sub

    Private Sub GridView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Suppressed while a child is being created, events are suspended, or the grid is being
        ' rebound.
        If bInCreaChild Then Exit Sub
        If bSospendiEventi Then Exit Sub
        If bInRebindGrid Then Exit Sub
        Dim oGrid As ZALLAVEXGrid = Nothing
        oGrid = DirectCast(DirectCast(sender, ZALLAVEXGridView).GridControl, ZALLAVEXGrid)
        ' Only a left-click in the corner where the row indicator meets the column header panel
        ' opens the configuration. For example, with IndicatorWidth 30 and ColumnPanelRowHeight
        ' 20, (10,5) triggers it and (40,5) does not.
        If e.X < oGrid.oView.IndicatorWidth And e.Y < oGrid.oView.ColumnPanelRowHeight And e.Button = MouseButtons.Left Then
            GriConfig(oGrid)
        End If
    End Sub

End Class
