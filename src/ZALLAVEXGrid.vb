' A DevExpress grid control that works with its host frmMain. When focus leaves or the grid is
' hidden, it hides the form's frmAuto popup. A click shows or hides the on-screen keyboard
' depending on whether the focused column is editable. A dropped file path or text is spliced into
' the focused cell's open editor, cut to the column's nMaxLen. A Ctrl+Shift click is passed back
' to the form.
Imports System.Data
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports System.IO

Public Class ZALLAVEXGrid
    Inherits DevExpress.XtraGrid.GridControl
    Public oView As ZALLAVEXGridView = Nothing
    Public oMenuVert As SOLNONEXGrMenuVert

    Public Sub New()
        MyBase.New()
        ' Drops are only accepted when AllowDrop is set, so the DragEnter and DragDrop handlers
        ' below depend on this line.
        Me.AllowDrop = True
    End Sub

    Private Sub ZALLAVEXGrid_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave
        If Not (Me.FindForm() Is Nothing) Then
            ' frmAuto is hidden only when it does not hold focus itself, so moving from the grid
            ' into the popup keeps the popup open.
            If Not (CType(Me.FindForm(), frmMain).frmAuto Is Nothing) Then
                If Not CType(Me.FindForm(), frmMain).frmAuto.ContainsFocus Then CType(Me.FindForm(), frmMain).frmAuto.Hide()
            End If
        End If
    End Sub


    Private Sub ZALLAVEXGrid_Click(sender As Object, e As System.EventArgs) Handles Me.Click
        If Me.Enabled And Me.Visible Then
            If Me.Views.Count > 0 Then
                ' This reads Views(0) rather than DefaultView. The keyboard is shown only when a
                ' column is focused and that column is not ReadOnly.
                Dim column As DevExpress.XtraGrid.Columns.GridColumn = CType(Me.Views(0), ZALLAVEXGridView).FocusedColumn
                If Not column Is Nothing Then
                    If Not column.ReadOnly Then
                        SoftKeyboard.ShowKeyboard()
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Every path that does not show the keyboard ends here, including a disabled, hidden or
        ' view-less grid.
        SoftKeyboard.hideKeyBoard()
    End Sub

    Private Sub ZALLAVEXGrid_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        If Not (Me.FindForm() Is Nothing) And Not Me.Visible Then
            ' As in Leave: the popup is made in frmMain's Shown, so it may not exist yet.
            If Not (CType(Me.FindForm(), frmMain).frmAuto Is Nothing) Then CType(Me.FindForm(), frmMain).frmAuto.Hide()
            ' This runs on every hide, whether or not frmAuto exists.
            CType(Me.FindForm(), frmMain).NascondSmartArt()
        End If
    End Sub

    Private Sub ZALLAVEXGrid_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Copy is granted for any incoming data, so the checks on what was dropped happen in
        ' DragDrop.
        e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub ZALLAVEXGrid_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Try

            If Me.Enabled = False Then Exit Sub
            'Trovo la colonna in cui caccio il file come testo ovvero il path del file stesso
            If Not CType(Me.DefaultView, ZALLAVEXGridView).OptionsBehavior.Editable Then Exit Sub
            Dim hitInfo As GridHitInfo = Me.DefaultView.CalcHitInfo(Me.PointToClient(New Point(e.X, e.Y)))
            If hitInfo Is Nothing Then Exit Sub
            ' The drop must land on the row already being edited; a drop on any other row is
            ' refused with a message.
            If hitInfo.RowHandle <> CType(Me.DefaultView, ZALLAVEXGridView).FocusedRowHandle Then
                MessageBox.Show("Impossibile modificare contemporaneamente due righe!", "SOLNONEXWin", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn = hitInfo.Column
            If CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn Is Nothing Then Exit Sub
            ' Check box and button columns take no typed text, so drops on them are ignored.
            If CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna = NTSCLNField.Field_CheckBox Or CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna = NTSCLNField.Field_Button Then Exit Sub
            ' If no editor is open, one is opened as if the cell were clicked. If that still gives
            ' no editor, the drop is dropped.
            If Me.DefaultView.ActiveEditor Is Nothing Then Me.DefaultView.ShowEditorByMouse()
            If Me.DefaultView.ActiveEditor Is Nothing Then Exit Sub
            Dim strDropText As String = ""
            Dim oObj As Object = e.Data.GetData(DataFormats.FileDrop)
            If Not (oObj Is Nothing) Then
                ' Only the first dropped file is used, and its path is upper-cased. An empty file
                ' list falls back to the Text format.
                Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
                If files.Length > 0 Then
                    strDropText = files(0).ToUpper
                Else
                    strDropText = e.Data.GetData(DataFormats.Text).ToString
                End If
            Else
                strDropText = e.Data.GetData(DataFormats.Text).ToString
            End If
            ' Any editor whose type name is not exactly MemoEdit is handled as a ButtonEdit. Both
            ' branches below do the same work.
            If Me.DefaultView.ActiveEditor.GetType.ToString <> "DevExpress.XtraEditors.MemoEdit" Then
                With CType(Me.DefaultView.ActiveEditor, DevExpress.XtraEditors.ButtonEdit)
                    If CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen <> 0 Then
                        ' The drop replaces the selection, so the new length is the text plus the
                        ' drop minus the selection. For example, nMaxLen 10, text of 6 characters,
                        ' selection of 2 and a drop of 8 gives 12, which is over the limit. The
                        ' drop is then cut to 10-6+2 = 6 characters, for a final length of 10.
                        If .Text.Length + strDropText.Length - .SelectionLength > CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen Then
                            strDropText = strDropText.Substring(0, CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen - .Text.Length + .SelectionLength)
                        End If
                    End If
                    ' The text before SelectionStart, then the drop, then the text after the
                    ' selection are joined, so the drop overwrites the selection.
                    .Text = .Text.Substring(0, .SelectionStart) & strDropText & .Text.Substring(.SelectionStart + .SelectionLength)
                End With
            Else
                With CType(Me.DefaultView.ActiveEditor, DevExpress.XtraEditors.MemoEdit)
                    If CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen <> 0 Then
                        If .Text.Length + strDropText.Length - .SelectionLength > CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen Then
                            strDropText = strDropText.Substring(0, CType(CType(Me.DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).nMaxLen - .Text.Length + .SelectionLength)
                        End If
                    End If
                    .Text = .Text.Substring(0, .SelectionStart) & strDropText & .Text.Substring(.SelectionStart + .SelectionLength)
                End With
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub ZALLAVEXGrid_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' This fires only when Ctrl and Shift are both held and Alt is not.
        If ((Control.ModifierKeys And Keys.Control) = Keys.Control) AndAlso ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) AndAlso Not ((((Control.ModifierKeys And Keys.Alt) = Keys.Alt))) Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub

End Class
