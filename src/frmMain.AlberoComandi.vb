' Forwards user actions on grids, list boxes and tree views of child forms to the server as
' pipe-separated command strings, and also handles dropped files and startup commands. Most event
' handlers build a message from the form name, the form's nIstanceID, the control name, an action
' keyword and values. They send it with InviaRicevi and pass the answer to ProcessServerMessage.
' The shared flags bKilling, bSessionKill and bIdleEvent stop these messages while any of them is
' set. Cell styling reads hidden colour columns of the bound rows, and GriRowHandle converts
' between row handles and filtered positions. ExecuteCommand either builds a child form from the
' server answer or replays a command file and then ends the process.
Imports SytaVan.CLN__STD
Imports SytaVan.CLN__STD.Parameters
Imports SytaVan.CLN__STD.CLE__CAMPO
Imports System.IO
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Permissions
Imports System.Security
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Imports System.Drawing.Printing

Imports DevExpress.LookAndFeel

Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>
    ''' bIdleEvent, bSessionKill and bKilling are checked at the start of the grid, list and tree
    ''' handlers; while any of them is True those handlers return without sending anything.
    ''' </summary>
    Dim bIdleEvent As Boolean
    Dim bSessionKill As Boolean
    Dim bKilling As Boolean
    ''' <summary>
    ''' When True, RunStartupCommand passes an extra parameter to ExecuteCommand; when False it
    ''' passes an empty string, so no parameter is added to the command.
    ''' </summary>
    Dim bAskingdraganddrop As Boolean
    ''' <summary>
    ''' When True, GriRowHandle calls ResumeDrawing before it reads or sets a row position.
    ''' </summary>
    Dim bLockscreen As Boolean
    Dim FilesToUpload As List(Of String)

    ''' <summary>
    ''' Sends the grid's current row height in the form
    ''' "formName|instanceId|gridName|RowHeight|height". It also runs from SOLNONEXGrid_RowCellStyle
    ''' after the height changes. Menu and combo cleanup happen before the flag checks, so they run
    ''' even when nothing is sent.
    ''' </summary>
    Private Sub SOLNONEXGrid_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChiudiMenuToolbar()
        NascondiComboGrid()
        If bKilling Then
            Exit Sub
        End If
        If bSessionKill Then
            Exit Sub
        End If
        If bIdleEvent Then
            Exit Sub
        End If
        Dim sCommand As String = "SHIFTFRM|"
        Dim sAnswer As String = ""
        Dim gGrid As ZALLAVEXGrid = Nothing
        gGrid = sender
        sCommand = FindFormFromControl(gGrid).Name & "|" & FindFormFromControl(gGrid).nIstanceID.ToString & "|" & gGrid.Name & "|RowHeight|" & gGrid.oView.RowHeight.ToString
        sAnswer = InviaRicevi(sCommand)
        ProcessServerMessage(sAnswer)
    End Sub

    ''' <summary>
    ''' Colours one cell from the colour columns of its own DataRow. The field name is cut to the
    ''' text after its last underscore, so "T_ORD_PRICE" looks for a column containing
    ''' "_SOLNONEX_COLOR_PRICE". A stored value of 0 or -1 means no colour and leaves the cell
    ''' unchanged.
    ''' </summary>
    Private Sub SOLNONEXGrid_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Dim ovRow As DataRow = CType(sender, ZALLAVEXGridView).GetDataRow(e.RowHandle)
        If ovRow Is Nothing Then
            Exit Sub
        End If
        Dim bFound As Boolean = False
        Dim FirstColorCol As Integer = -1
        Dim sColname As String = e.Column.FieldName
        Dim nChar As Integer = -1
        Dim nCnt As Integer = -1
        nChar = sColname.IndexOf("_")
        While nChar > -1
            sColname = sColname.Substring(nChar + 1)
            nChar = sColname.IndexOf("_")
        End While
        ' Two results come out of one pass. The first is an exact colour column for this field.
        ' The second is FirstColorCol, the last numeric "_SOLNONEX_COLOR" column seen, which is used
        ' only when there is no exact match.
        For nCnt = 0 To ovRow.Table.Columns.Count - 1
            ' An exact match exits the loop before the generic check below, so that column never
            ' becomes FirstColorCol.
            If ovRow.Table.Columns(nCnt).ColumnName.Contains("_SOLNONEX_COLOR_" & sColname) Then
                If IsNumeric(ovRow(ovRow.Table.Columns(nCnt).ColumnName)) Then
                    If CType(ovRow(ovRow.Table.Columns(nCnt).ColumnName), Integer) <> -1 AndAlso CType(ovRow(ovRow.Table.Columns(nCnt).ColumnName), Integer) <> 0 Then
                        e.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(ovRow(ovRow.Table.Columns(nCnt).ColumnName), Integer))
                        e.Appearance.BackColor2 = e.Appearance.BackColor
                        bFound = True
                        Exit For
                    End If
                End If
            End If
            If ovRow.Table.Columns(nCnt).ColumnName.Contains("_SOLNONEX_COLOR") Then
                If IsNumeric(ovRow(ovRow.Table.Columns(nCnt).ColumnName)) Then
                    FirstColorCol = nCnt
                End If
            End If
        Next

        If bFound = False And FirstColorCol > -1 Then
            If Not ovRow(ovRow.Table.Columns(FirstColorCol).ColumnName) Is Nothing Then
                If IsNumeric(ovRow(ovRow.Table.Columns(FirstColorCol).ColumnName).ToString) Then
                    If CType(ovRow(ovRow.Table.Columns(FirstColorCol).ColumnName), Integer) <> -1 AndAlso CType(ovRow(ovRow.Table.Columns(FirstColorCol).ColumnName), Integer) <> 0 Then
                        e.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(ovRow(ovRow.Table.Columns(FirstColorCol).ColumnName), Integer))
                        e.Appearance.BackColor2 = e.Appearance.BackColor
                        ' Only the fallback colour gets this contrast rule: black text when some
                        ' channel exceeds 200 and the sum exceeds 400. For example, RGB(250,180,0)
                        ' sums to 430 and turns the text black, while RGB(255,0,0) sums to 255 and
                        ' keeps the default text colour.
                        If e.Appearance.BackColor.R > 200 OrElse e.Appearance.BackColor.G > 200 OrElse e.Appearance.BackColor.B > 200 Then
                            If (CInt(e.Appearance.BackColor.R) + e.Appearance.BackColor.G + e.Appearance.BackColor.B) > 400 Then
                                e.Appearance.Options.UseForeColor = True
                                e.Appearance.ForeColor = System.Drawing.Color.Black
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' nRowHeight holds the last height that was reported. A height under 30 is raised to 30,
        ' and a new height is sent through SOLNONEXGrid_Enter with the grid control as sender.
        If Not CType(sender, ZALLAVEXGridView).nRowHeight = CType(sender, ZALLAVEXGridView).RowHeight Then
            If CType(sender, ZALLAVEXGridView).RowHeight < 30 Then
                CType(sender, ZALLAVEXGridView).RowHeight = 30
            End If
            If Not CType(sender, ZALLAVEXGridView).nRowHeight = CType(sender, ZALLAVEXGridView).RowHeight Then
                CType(sender, ZALLAVEXGridView).nRowHeight = CType(sender, ZALLAVEXGridView).RowHeight
                SOLNONEXGrid_Enter(CType(sender, ZALLAVEXGridView).GridControl, EventArgs.Empty)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reports the grid's sort order. Each sorted column adds "name|sortIndex|sortOrder§". The
    ''' result is compared with LastGridSortSend, and an unchanged sort sends nothing, which avoids
    ''' duplicate SORTS messages when the event fires repeatedly.
    ''' </summary>
    Private Sub SOLNONEXGrid_ColumnSortChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            NascondiComboGrid()
            If bKilling Then
                Exit Sub
            End If
            If bSessionKill Then
                Exit Sub
            End If
            If bIdleEvent Then
                Exit Sub
            End If
            Dim sCommand As String = "SHIFTGRID|"
            Dim sAnswer As String = ""

            ' Only a ZALLAVEXGridView sender is handled. Any other sender is ignored rather than
            ' cast.
            If Not TypeOf sender Is ZALLAVEXGridView Then
                Exit Sub
            End If

            Dim strSort As String = ""
            Dim gCol As ZALLAVEXGridColumn
            For Each gCol In CType(sender, ZALLAVEXGridView).SortedColumns
                If gCol.SortOrder <> 0 Then
                    strSort = strSort + gCol.Name & "|" & gCol.SortIndex & "|" & gCol.SortOrder & "§"
                End If
            Next
            If CType(sender, ZALLAVEXGridView).LastGridSortSend = strSort Then
                Exit Sub
            End If
            CType(sender, ZALLAVEXGridView).MemLastGridSortSend()
            sCommand = FindFormFromControl(CType(sender, ZALLAVEXGridView).GridControl).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXGridView).GridControl).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXGridView).GridControl.Name & "|SORTS|" & strSort

            sAnswer = InviaRicevi(sCommand)
            ProcessServerMessage(sAnswer)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the list box's selected indices. strSel starts with "|" and adds each index followed
    ''' by "|". Selecting indices 0 and 3 gives "|0|3|", so the command ends with "SELECT||0|3|". An
    ''' empty selection sends just "|".
    ''' </summary>
    Private Sub SOLNONEXCombo_ItemCheck(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If bKilling Then
                Exit Sub
            End If
            If bSessionKill Then
                Exit Sub
            End If
            If bIdleEvent Then
                Exit Sub
            End If
            Dim sCommand As String = "SHIFTLIST|"
            Dim sAnswer As String = ""
            Dim strSel As String
            strSel = "|"
            Dim cnt As Integer
            For cnt = 0 To CType(sender, ZALLAVEXListBox).SelectedIndices.Count - 1
                strSel = strSel & CType(sender, ZALLAVEXListBox).SelectedIndices(cnt).ToString & "|"
            Next
            sCommand = FindFormFromControl(CType(sender, ZALLAVEXListBox)).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXListBox)).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXListBox).Name & "|SELECT|" & strSel

            sAnswer = InviaRicevi(sCommand)
            ProcessServerMessage(sAnswer)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub Form_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChiudiMenuToolbar()
    End Sub

    ''' <summary>
    ''' Sends CHANGED with the new node's Tag. Selections made while this window does not contain
    ''' the focus are not forwarded.
    ''' </summary>
    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Try
            If bKilling Then
                Exit Sub
            End If
            If bSessionKill Then
                Exit Sub
            End If
            If bIdleEvent Then
                Exit Sub
            End If
            If Me.ContainsFocus = False Then
                Exit Sub
            End If

            Dim sCommand As String = "SHIFTTREE|"
            Dim sAnswer As String = ""

            sCommand = FindFormFromControl(CType(sender, ZALLAVEXTreeView)).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXTreeView)).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXTreeView).Name & "|CHANGED|" & e.Node.Tag.ToString

            sAnswer = InviaRicevi(sCommand)
            ProcessServerMessage(sAnswer)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sends CLICK with the node Tag and mouse button. The node's indentation is Indent multiplied
    ''' by its depth plus one. With Indent 19 and two ancestors this is 57 pixels, and a click left
    ''' of that counts as a click on the expand area.
    ''' </summary>
    Private Sub TreeView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Try
            If bKilling Then
                Exit Sub
            End If
            If bSessionKill Then
                Exit Sub
            End If
            If bIdleEvent Then
                Exit Sub
            End If
            Dim sCommand As String = "SHIFTTREE|"
            Dim sAnswer As String = ""
            Dim nOffset As Integer = CType(sender, ZALLAVEXTreeView).Indent
            Dim oNode As TreeNode = e.Node
            While Not oNode.Parent Is Nothing
                nOffset = nOffset + CType(sender, ZALLAVEXTreeView).Indent
                oNode = oNode.Parent
            End While
            ' On the expand area of a node with more than one child, the CLICK message is skipped.
            ' A node with zero or one child still sends CLICK.
            If e.X < nOffset Then
                If e.Node.Nodes.Count > 1 Then
                    GoTo post
                End If
            End If
            If e.Node Is Nothing Then
                sCommand = FindFormFromControl(CType(sender, ZALLAVEXTreeView)).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXTreeView)).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXTreeView).Name & "|CLICKRB|" & e.Button.ToString
            Else
                sCommand = FindFormFromControl(CType(sender, ZALLAVEXTreeView)).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXTreeView)).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXTreeView).Name & "|CLICK|" & e.Node.Tag.ToString & "|" & e.Button.ToString
            End If

            sAnswer = InviaRicevi(sCommand)
            ProcessServerMessage(sAnswer)
' Runs after the click (or after skipping it). When the click was on the expand area and the node
' is now expanded, an EXPAND message with the node Tag follows.
post:
            If e.X < nOffset And e.Node.IsExpanded Then
                sCommand = FindFormFromControl(CType(sender, ZALLAVEXTreeView)).Name & "|" & FindFormFromControl(CType(sender, ZALLAVEXTreeView)).nIstanceID.ToString & "|" & CType(sender, ZALLAVEXTreeView).Name & "|EXPAND|" & e.Node.Tag.ToString
                sAnswer = InviaRicevi(sCommand)
                ProcessServerMessage(sAnswer)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Starts handling dropped files as soon as the drag enters. Any folder in the drop cancels
    ''' everything with a message. So does a missing or empty context-menu label. SetQueueFile is
    ''' given the total file count before the first file is processed.
    ''' </summary>
    Private Sub Form_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim i As Integer = 0
        Try
            Dim strFiles As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            Dim strContextMenu As String
            Dim gForm As NTSUIFORM
            For i = 0 To strFiles.Length - 1
                If Directory.Exists(strFiles(i)) = True Then
                    MessageBox.Show(Me, ProtectedStrings.Store.GetString(30374), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Next
            strContextMenu = GetContextMenuText()
            If strContextMenu = "" Then
                MessageBox.Show(Me, ProtectedStrings.Store.GetString(30444), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            gForm = FindFormFromControl(CType(sender, Control))
            SetQueueFile(gForm, strFiles.Length)
            ' The first file is handled at once. The rest are kept in lstFileInCoda, starting from
            ' index 1.
            lstFileInCoda.Clear()
            For i = 1 To strFiles.Length - 1
                lstFileInCoda.Add(strFiles(i))
            Next
            If strFiles.Length > 0 Then
                Dim strResult As String = CopyFile(gForm, strFiles(0), strContextMenu, 10)
                ' A blank answer from CopyFile (file skipped or copy refused) cancels the upload of the first file.
                If strResult.Trim <> "" Then
                    UploadChunkFileToDB(gForm, strFiles(0), strResult)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Allows a copy effect only for file drops, so other dragged data shows the no-drop cursor.
    ''' </summary>
    Private Sub Form_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of a named label found under pnChild. It returns "" when the label is
    ''' absent or the lookup throws, and Form_DragEnter treats "" as a reason to refuse the drop.
    ''' </summary>
    Private Function GetContextMenuText() As String
        Try
            Dim oCONTEXTMENLabel As ZALLAVEXLabel = SOLNONEXFindControlByName(pnChild, ProtectedStrings.Store.GetString(30572))
            If Not oCONTEXTMENLabel Is Nothing Then
                Return oCONTEXTMENLabel.Text
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' With bSet False it returns the focused row's position. With bSet True it focuses the row at
    ''' nPosition and returns -1. Without a column filter the conversion is left to GridConvnRiga in
    ''' both directions. With a filter the grid is read through its BindingSource.
    ''' </summary>
    Public Function GriRowHandle(ByRef oGrid As ZALLAVEXGridView, ByVal bSet As Boolean, ByVal nPosition As Integer) As Integer
        Try
            If bLockscreen Then
                ResumeDrawing()
            End If
            If oGrid.bColumnfilter = False Then
                If bSet = False Then
                    Return GridConvnRiga(oGrid.FocusedRowHandle, True)
                Else
                    oGrid.FocusedRowHandle = GridConvnRiga(nPosition, False)
                    Return -1
                End If
            Else
                If bSet = False Then
                    If CType(oGrid.DataSource, BindingSource).Position = -1 Then
                        ' A BindingSource Position of -1 means no current row, and
                        ' GridConvnRiga(Integer.MinValue, True) provides the value reported for
                        ' that case. The setter branch below compares against the same value to
                        ' clear the position.
                        Return GridConvnRiga(Integer.MinValue, True)
                    ElseIf oGrid.ActiveFilterString = "" Then
                        ' With no active filter string, the BindingSource position already matches
                        ' the row order, so it is returned directly.
                        Return CType(oGrid.DataSource, BindingSource).Position
                    Else
                        Dim nPos As Integer = -1
                        Dim nCnt As Integer
                        ' With a filter, rows whose handle is -1 or lower are hidden. nPos counts
                        ' only visible rows. If the focused handle is the third visible one, the
                        ' method returns 2.
                        For nCnt = 0 To CType(CType(oGrid.DataSource, BindingSource).DataSource, DataTable).Rows.Count - 1
                            If oGrid.GetRowHandle(nCnt) > -1 Then
                                nPos = nPos + 1
                                If oGrid.GetRowHandle(nCnt) = oGrid.FocusedRowHandle Then
                                    Return nPos
                                End If
                            End If
                        Next
                    End If
                Else
                    If Not oGrid.DataSource Is Nothing Then
                        ' The "no row" value from GridConvnRiga clears the BindingSource position
                        ' instead of selecting a row.
                        If nPosition = GridConvnRiga(Integer.MinValue, True) Then
                            CType(oGrid.DataSource, BindingSource).Position = -1

                        ElseIf oGrid.ActiveFilterString = "" Then
                            CType(oGrid.DataSource, BindingSource).Position = nPosition
                        Else
                            Dim VisibleRows As New List(Of Integer)
                            Dim nLogPos As Integer = -1
                            Dim nCnt As Integer
                            ' Collects visible handles until one past nPosition. For nPosition 2
                            ' the loop stops after four entries, then focuses the third. With
                            ' fewer visible rows than that the focus stays where it is.
                            For nCnt = 0 To CType(CType(oGrid.DataSource, BindingSource).DataSource, DataTable).Rows.Count - 1
                                If oGrid.GetRowHandle(nCnt) > -1 Then
                                    nLogPos = nLogPos + 1
                                    VisibleRows.Add(oGrid.GetRowHandle(nCnt))
                                    If nLogPos > nPosition Then
                                        Exit For
                                    End If
                                End If
                            Next

                            If VisibleRows.Count > nPosition Then
                                oGrid.FocusedRowHandle = VisibleRows(nPosition)
                            End If
                            VisibleRows.Clear()
                        End If
                    End If
                    Return -1
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Runs the startup command. The extra parameter is added only when drag-and-drop asking is
    ''' enabled.
    ''' </summary>
    Private Sub RunStartupCommand()
        ExecuteCommand(ProtectedStrings.Store.GetString(30600), IIf(bAskingdraganddrop, ProtectedStrings.Store.GetString(16574), "").ToString)
    End Sub

    ''' <summary>
    ''' A name that starts and ends with the same marker string is a wrapped file path and goes to
    ''' ExecuteCommandFile. Otherwise the trimmed name is sent with an optional separator and
    ''' parameter. A blank sParam1 adds nothing.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal sCommandName As String, ByVal sParam1 As String)
        If sCommandName.StartsWith(ProtectedStrings.Store.GetString(23234)) AndAlso sCommandName.EndsWith(ProtectedStrings.Store.GetString(23234)) Then
            ExecuteCommandFile(sCommandName)
            Exit Sub
        End If
        Dim sCommand As String = ""
        Dim sAnswer As String = ""
        sCommand = ProtectedStrings.Store.GetString(30644) & sCommandName.Trim
        If sParam1.Trim <> "" Then
            sCommand = sCommand & ProtectedStrings.Store.GetString(30654) & sParam1
        End If
        sAnswer = InviaRicevi(sCommand)
        ' An answer with this prefix is shown to the user as an error, and no child form is
        ' created.
        If sAnswer.StartsWith(ProtectedStrings.Store.GetString(19090)) Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ProtectedStrings.Store.GetString(30672) & sAnswer, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim strContextmenu As String = ""
        Dim nIdx As Integer = -1
        ' Finds the last occurrence of a marker in the answer. Each new search starts 9 characters
        ' past the previous hit. Text from 10 characters after the last hit becomes the
        ' context-menu list. Hits at 20 and 50 give nIdx 50, so the text starts at 60 if the
        ' answer is longer than that. A hit only at index 0 yields no list.
        Dim nIdx2 As Integer = sAnswer.IndexOf(ProtectedStrings.Store.GetString(21820))
        While nIdx2 > -1
            nIdx = nIdx2
            nIdx2 = sAnswer.IndexOf(ProtectedStrings.Store.GetString(21820), nIdx2 + 9)
        End While
        If nIdx > 0 Then
            If nIdx + 10 < sAnswer.Length Then
                strContextmenu = sAnswer.Substring(nIdx + 10).Trim
            End If
        End If
        Me.Cursor = Cursors.Default
        ' If CreaChild fails to build the child form from the answer, the main form closes and the
        ' context-menu items are not processed.
        If Not CreaChild(sAnswer, Nothing, False, Nothing) Then
            Me.Close()
            Exit Sub
        End If
        Me.Activate()
        ' The context-menu text is split on "§", and only items containing a given marker are
        ' passed to ProcessServerMessage, in order.
        If strContextmenu.Trim <> "" Then
            Dim itms() As String = strContextmenu.Split("§"c)
            Dim itm As String
            For Each itm In itms
                If itm.Contains(ProtectedStrings.Store.GetString(21904)) = True Then
                    ProcessServerMessage(itm)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file named by the command, with the marker removed. It splits the content on
    ''' "*" and sends each command with InviaRicevi, ignoring the answers. Replace removes every
    ''' occurrence of the prefix in an item, not only the leading one. Blank items and one specific
    ''' item value are skipped.
    ''' </summary>
    Private Sub ExecuteCommandFile(ByVal sFile As String)
        Try
            Dim strContent As String = System.IO.File.ReadAllText(sFile.Replace(ProtectedStrings.Store.GetString(23234), ""))
            Dim strSingleCmd() As String = strContent.Split("*"c)
            Dim itm As String
            For Each itm In strSingleCmd
                If itm.StartsWith(ProtectedStrings.Store.GetString(6718)) Then
                    itm = itm.Replace(ProtectedStrings.Store.GetString(6718), "")
                End If
                If itm.Trim <> "" And itm <> ProtectedStrings.Store.GetString(30714) Then
                    InviaRicevi(itm.Trim)
                End If
            Next
            ' After all commands are sent, the current process is terminated at once. If reading
            ' or sending throws, the exception text is shown and the process keeps running.
            Process.GetCurrentProcess.Kill()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Class
