' Applies server replies to the open child screens. ProcessServerMessage splits a reply into lines
' and routes each one: new screens go to CreaChild, messages to a message box, lines aimed at a
' control to a property setter, grid batches to SetDataInGrid and tree commands to
' SetDataInTreeView. SetDataInGrid consumes the rest of its batch from the shared line array by
' blanking those lines, so the caller's loop skips them. Grid updates are made on a copy of the
' bound table and rebound once, while AggiustaFormatCella fixes a numeric display format for a
' column the first time a number arrives for it.
Imports DevExpress.Utils
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports System.Net.Mail
Imports DevExpress.XtraRichEdit.Export
Imports DevExpress.XtraRichEdit.API.Native

Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>Another name of bInRebindGrid, set while a reply refills a grid; nothing uses it.</summary>
    Private bInRicaricaGriglia As Boolean

#Region "SetDataInControl"

    ''' <summary>
    ''' Applies a server reply to the open screens. A reply is a list of lines separated by
    ''' Chr(10), each one of:
    ''' - "form|instance|control|KEY=VALUE": a layout key (as CreaChild reads them) for a control
    '''   of an open screen: TEXT, VISIBLE, ENABLED, BACKCOLOR, FORECOLOR, SIZE, LOCATION,
    '''   AUTOSIZE, CHECKED, SELECTEDINDEX, IMAGE, SOUND, GRIDCOLUMNS, AUTOCOMPLETE,
    '''   FILE=ext?content, WEBNAVIGATE, WEBDOCUMENT, SETFOCUS; CLOSE= on the form itself closes it;
    ''' - "form|instance|grid|" followed by ConstSession.BreakNotifyKey and a 5-character batch
    '''   code, then #ROW/#CELL/#DELROW/#CLEARROW: rows for SetDataInGrid;
    ''' - "form|instance|tree|INSERT?…" (RENAME, CHANGEICON, DELETE, #CLEARROW): SetDataInTreeView;
    ''' - a layout starting with "CTRL=FORM": a new screen for CreaChild;
    ''' - "MSG=text", or Chr(5) followed by an error: a message shown to the user.
    ''' </summary>
    Public Sub ProcessServerMessage(ByVal strMessage As String)
        ' A null, empty or all-blank reply does nothing.
        If strMessage Is Nothing OrElse strMessage.Trim = "" Then Exit Sub
        Dim strLines() As String = strMessage.Split(Chr(10))
        For nItem As Integer = 0 To strLines.Length - 1
            ' Lines may end in CR LF; only the trailing Chr(13) is dropped, so other spacing in a
            ' value is kept.
            Dim strLine As String = strLines(nItem).TrimEnd(Chr(13))
            ' Each line has its own Try, so a failing line shows its error and the loop goes on
            ' with the next line.
            Try
                ' Lines blanked by SetDataInGrid after it consumed them as part of a batch end up
                ' here and are skipped.
                If strLine.Trim = "" Then Continue For
                If strLine.StartsWith("CTRL=FORM") Then
                    CreaChild(strLine, Nothing, False, Nothing)
                    Continue For
                End If
                If strLine.StartsWith("MSG=") Or strLine.StartsWith(Chr(5)) Then
                    ' Chr(5) is one character and "MSG=" is four, so the text shown starts right
                    ' after whichever prefix matched.
                    MessageBox.Show(Me, strLine.Substring(If(strLine.StartsWith(Chr(5)), 1, 4)), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Continue For
                End If
                ' The split stops at four parts, so a value may itself contain "|"; grid row data
                ' relies on this.
                Dim strParts() As String = strLine.Split(New Char() {"|"c}, 4)
                ' Lines without four parts or with a non-numeric instance are ignored.
                If strParts.Length < 4 OrElse Not IsNumeric(strParts(1)) Then Continue For
                Dim oForm As NTSUIFORM = Nothing
                ' Lines for a screen that is not open are skipped.
                If Not TrovaFormAperto(strParts(0), CInt(strParts(1)), oForm) Then Continue For
                Dim ctrl As Control = SOLNONEXFindControlByName(oForm, strParts(2))
                If ctrl Is Nothing Then Continue For
                Dim strValue As String = strParts(3)
                ' The whole array and the current index are passed so SetDataInGrid can read on
                ' past this line.
                If strValue.StartsWith(ConstSession.BreakNotifyKey) Then
                    SetDataInGrid(ctrl, strValue, strLines, nItem)
                    Continue For
                End If
                ' A tree command has no "=", which is how it is told apart from a layout key on a
                ' tree control.
                If TypeOf ctrl Is ZALLAVEXTreeView AndAlso strValue.IndexOf("="c) = -1 Then
                    SetDataInTreeView(ctrl, strValue)
                    Continue For
                End If
                ' Any other line without "=" carries no key and is ignored.
                If strValue.IndexOf("="c) = -1 Then Continue For
                Dim strKey As String = strValue.Substring(0, strValue.IndexOf("="c)).Trim.ToUpper
                ' Only the first "=" splits key and value, so a value may contain "=" itself.
                strValue = strValue.Substring(strValue.IndexOf("="c) + 1)
                ' A key that matches no Case is silently ignored.
                Select Case strKey
                    Case "TEXT" : SetText(ctrl, strValue)
                    Case "VISIBLE" : SetVisible(ctrl, strValue)
                    ' Enabled is set only when the value equals cTRUE exactly; any other text
                    ' disables the control.
                    Case "ENABLED" : SetEnable(ctrl, strValue = cTRUE)
                    Case "BACKCOLOR" : setBackColor(ctrl, strValue)
                    Case "FORECOLOR" : setForeColor(ctrl, strValue)
                    Case "SIZE" : SetSize(ctrl, strValue)
                    Case "LOCATION" : SetLocation(ctrl, strValue)
                    Case "AUTOSIZE" : SetAutoSize(ctrl, strValue)
                    Case "CHECKED" : SetChecked(ctrl, strValue)
                    Case "SELECTEDINDEX" : SetSelectedIndex(ctrl, strValue)
                    Case "IMAGE" : SetImage(oForm, ctrl, strValue, False)
                    Case "SOUND" : PlaySound(oForm, ctrl, strValue)
                    Case "GRIDCOLUMNS" : SetGridColumns(ctrl, strValue)
                    Case "AUTOCOMPLETE" : ShowAutocomplete(ctrl, strValue)
                    ' The part after the first "?" is passed before the part before it. For
                    ' "pdf?abc" these are "abc" and "pdf". With no "?", IndexOf gives -1, so the
                    ' whole value is passed first and the second part is empty.
                    Case "FILE" : ShowFile(oForm, ctrl, strValue.Substring(strValue.IndexOf("?"c) + 1), strValue.Substring(0, Math.Max(strValue.IndexOf("?"c), 0)), False, False, False)
                    Case "WEBNAVIGATE" : WebNavigate(ctrl, strValue)
                    Case "WEBDOCUMENT" : WebDocText(ctrl, strValue)
                    Case "SETFOCUS" : ctrl.Focus()
                    Case "CLOSE" : ChiudiChild(oForm, True, False)
                End Select
            Catch ex As Exception
                MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Applies one grid batch. It starts at line nItem and continues while lines share the same
    ''' header. Rows are built in a copy of the bound DataTable, which is then rebound, and the
    ''' focused position and vertical scroll are put back. Any exception drops the whole batch,
    ''' although lines already blanked stay blank.
    ''' </summary>
    Public Sub SetDataInGrid(ByVal ctrl As System.Windows.Forms.Control, _
                             ByVal strValue As String, _
                             ByRef strMsg() As String, _
                             ByVal nItem As Integer)
        Try
            'N.B. Le seguenti righe dovrebbero avere tutte lo stesso codice breakNotifyKey:55k|#ROW3889?B.t7.Selected:0
            Dim nCnt As Integer = 0
            Dim nPosSep As Integer = 0
            ' The header is the line up to the notify key plus six more characters, so it covers
            ' form, instance, grid and batch code. Only lines that start with this header followed
            ' by a command belong to the batch.
            Dim strTesta = strMsg(nItem).Substring(0, strMsg(nItem).IndexOf(ConstSession.BreakNotifyKey) + 6)
            Dim nPosPrecedente As Integer = 0
            Dim grGrid As ZALLAVEXGrid = ctrl
            ' Saved so the focused row can be restored after the rebind at the end.
            nPosPrecedente = grGrid.DataSource.Position

            ' Working on a copy keeps the grid from redrawing after each row; the grid only sees
            ' the result when the copy is rebound.
            Dim dt As DataTable = CType(grGrid.DataSource.DataSource, DataTable).Copy()
            dt.BeginLoadData()

            ' The loop starts at nItem, so the line that triggered the call is the first one
            ' processed.
            For index As Integer = nItem To strMsg.Length - 1
                If strMsg(index).StartsWith(strTesta & "#ROW") Then
                    strValue = strMsg(index).Substring(strTesta.Length)
                    ' Blanking the consumed line makes ProcessServerMessage skip it.
                    strMsg(index) = ""

                    Dim values() As String = strValue.Split(New Char() {"|"c})
                    Dim nPos As Integer = 0
                    Dim dr1 As DataRow = dt.NewRow()
                    ' Field 0 holds the command and index. Each later field is a column name, then
                    ' NewDelimitedKey, then a value, and columns missing from the table are
                    ' skipped.
                    For nCnt = 1 To values.Length - 1
                        nPosSep = values(nCnt).IndexOf(ConstSession.NewDelimitedKey)
                        ' Undoes the encoding: BreakCRLFKey becomes a newline, BreakNotifyKey
                        ' becomes NewDelimitedKey, and the escaped delimiter becomes its second
                        ' form.
                        Dim val As Object = values(nCnt).Substring(nPosSep + 1).Replace(ConstSession.BreakCRLFKey, System.Environment.NewLine).Replace(ConstSession.BreakNotifyKey, ConstSession.NewDelimitedKey).Replace(ConstSession.EscapeNewDelimitedKey, ConstSession.EscapeNewDelimitedKey2)
                        If dt.Columns.Contains(values(nCnt).Substring(0, nPosSep)) Then
                            With dr1
                                Select Case dt.Columns(values(nCnt).Substring(0, nPosSep)).DataType
                                    ' An empty value cannot be stored in a Date column, so it
                                    ' becomes DBNull; an empty Decimal becomes 0.
                                    Case GetType(Date)
                                        If val.ToString = "" Then val = DBNull.Value
                                    Case GetType(Decimal)
                                        If val.ToString = "" Then val = 0
                                End Select
                                .Item(values(nCnt).Substring(0, nPosSep)) = val
                                AggiustaFormatCella(grGrid, values(nCnt).Substring(0, nPosSep), val)
                            End With
                        End If
                    Next
                    ' The row index starts at the tenth character of field 0. With 3 rows, index 5
                    ' appends the row at position 3, while index 1 inserts it at 1 and shifts the
                    ' rows below.
                    If CInt(values(0).Substring(9)) > dt.Rows.Count - 1 Then
                        dt.Rows.Add(dr1)
                        nPos = dt.Rows.Count - 1
                    Else
                        nPos = CInt(values(0).Substring(9))
                        dt.Rows.InsertAt(dr1, nPos)
                    End If

                ElseIf strMsg(index).StartsWith(strTesta & "#CELL") Then
                    strValue = strMsg(index).Substring(strTesta.Length)
                    strMsg(index) = ""

                    Dim values() As String = strValue.Split(New Char() {"|"c})
                    ' A cell update has a single field, split at its first ":" into column name
                    ' and value.
                    nPosSep = values(1).IndexOf(":"c)
                    Dim val As Object = values(1).Substring(nPosSep + 1).Replace(ConstSession.BreakCRLFKey, System.Environment.NewLine).Replace(ConstSession.BreakNotifyKey, ConstSession.NewDelimitedKey).Replace(ConstSession.EscapeNewDelimitedKey, ConstSession.EscapeNewDelimitedKey2)
                    ' The row index starts at the twelfth character of field 0, and an index
                    ' beyond the last row changes nothing.
                    If dt.Rows.Count > CInt(values(0).Substring(11)) Then
                        If dt.Columns.Contains(values(1).Substring(0, nPosSep)) Then
                            Select Case dt.Columns(values(1).Substring(0, nPosSep)).DataType
                                Case GetType(Date)
                                    If val.ToString = "" Then val = DBNull.Value
                                Case GetType(Decimal)
                                    If val.ToString = "" Then val = 0
                            End Select
                            If CInt(values(0).Substring(11)) < 0 Then
                            Else
                                dt.Rows(CInt(values(0).Substring(11)))(values(1).Substring(0, nPosSep)) = val
                            End If
                            AggiustaFormatCella(grGrid, values(1).Substring(0, nPosSep), val)

                            ' If the user is on this cell, the open editor is closed without
                            ' storing its text rather than left over the new value. It is not
                            ' disposed: the view keeps it for the column's next edit.
                            If grGrid.DefaultView.FocusedRowHandle = CInt(values(0).Substring(11)) AndAlso
                                    grGrid.DefaultView.FocusedColumn IsNot Nothing AndAlso
                                    grGrid.DefaultView.FocusedColumn.Name = values(1).Substring(0, nPosSep) Then
                                If grGrid.DefaultView.ActiveEditor IsNot Nothing Then
                                    grGrid.DefaultView.HideEditor()
                                End If
                            End If
                        End If
                    End If
                ElseIf strMsg(index).StartsWith(strTesta & "#DELROW") Then
                    strValue = strMsg(index).Substring((strTesta & "#DELROW").Length)
                    strMsg(index) = ""
                    ' An index past the end is ignored.
                    If dt.Rows.Count > CInt(strValue) Then
                        dt.Rows(CInt(strValue)).Delete()
                    End If
                    ' Accepting right after Delete removes the row at once, so later indexes in
                    ' the same batch refer to the rows as already shifted.
                    dt.AcceptChanges()
                ElseIf strMsg(index).StartsWith(strTesta & "#CLEARROW") Then
                    dt.Clear()
                    strMsg(index) = ""
                    dt.AcceptChanges()
                Else
                    ' The first line that is not part of this batch ends it; that line and the
                    ' ones after it are left for the caller.
                    Exit For
                End If
            Next

            dt.AcceptChanges()
            dt.EndLoadData()

            Dim nScrollV_PreviousValue As Integer = -1
            ' Stays -1 when the view has no vertical scrollbar, so nothing is restored later.
            If grGrid.oView.SOLNONEXVscrollBar IsNot Nothing Then nScrollV_PreviousValue = grGrid.oView.SOLNONEXVscrollBar.Value
            ' The flag is raised only while the DataSource is being replaced.
            bInRebindGrid = True
            ' Binding a further copy leaves the grid independent of dt, which is cleared just
            ' below.
            grGrid.DataSource.DataSource = dt.Copy()
            bInRebindGrid = False
            ' The old position is restored only if it still exists in the new rows and differs
            ' from where the rebind left the grid.
            If nPosPrecedente > -1 And nPosPrecedente < dt.Rows.Count And grGrid.DataSource.Position <> nPosPrecedente Then grGrid.DataSource.Position = nPosPrecedente

            dt.Clear()
            If nScrollV_PreviousValue <> -1 Then
                grGrid.oView.SOLNONEXVscrollBar.Value = nScrollV_PreviousValue
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a numeric column a display format based on the decimals of its first numeric value.
    ''' Only columns with no zoom table and no "id" anywhere in their name qualify; because the
    ''' check ignores case, "Width" is excluded as well. Once FormatType is no longer None, later
    ''' values leave the format unchanged.
    ''' </summary>
    Public Sub AggiustaFormatCella(ByRef grGrid As ZALLAVEXGrid, strColName As String, ByRef oValore As Object)
        ' Non-numeric values, empty strings included, leave the format untouched.
        If Not (IsNumeric(oValore)) Then Exit Sub

        Dim oColonna As ZALLAVEXGridColumn = Nothing
        oColonna = grGrid.DefaultView.Columns.ColumnByName(strColName)
        If oColonna IsNot Nothing Then
            If oColonna.SOLNONEXTipoColonna = ConstSession.TipoControllo.Numerico AndAlso oColonna.strZoomTable = "" Then
                If oColonna.Name.ToLower.Contains("id") = False Then
                    If oColonna.ColumnEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.None Then
                        oColonna.ColumnEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
                        Dim nNumCifreDecimali As Integer = 0
                        ' Counts the digits after the part Val can read, minus the separator. For
                        ' "3,25", Val reads 3 and leaves ",25", giving 2 and format "n2". With
                        ' nothing left the result is -1, giving "n0".
                        nNumCifreDecimali = oValore.ToString.Substring(Val(oValore.ToString).ToString.Length).Length - 1
                        If nNumCifreDecimali <= 0 Then
                            oColonna.ColumnEdit.DisplayFormat.FormatString = "n0"
                        Else
                            oColonna.ColumnEdit.DisplayFormat.FormatString = "n" & nNumCifreDecimali
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs a "?"-separated tree command. Nodes are looked up by Name at any depth, and INSERT,
    ''' RENAME and DELETE act only on nodes whose Tag equals the name joined to the extra key in
    ''' field 2. There is no Try here, so an error reaches the caller's handler for the line.
    ''' </summary>
    Public Sub SetDataInTreeView(ByVal ctrl As System.Windows.Forms.Control, _
                                 ByVal strValue As String)
        Dim nCnt As Integer = 0
        Dim nRiga As Integer = 0

        Dim treeMain As ZALLAVEXTreeView = ctrl
        If strValue.StartsWith("INSERT") Then
            ' Fields after INSERT: parent name, parent key, node name, node key, text, image
            ' index, selected image index.
            Dim values() As String = strValue.Split(New Char() {"?"c})
            Dim node As New TreeNode
            node.Name = values(3)
            ' The Tag joins name and key, so nodes with the same name are told apart by their key.
            node.Tag = values(3) & "" & values(4)
            node.Text = "" & values(5).Replace(ConstSession.BreakNotifyKey, "")
            node.ImageIndex = CInt(values(6))
            node.SelectedImageIndex = CInt(values(7))
            ' A parent starting with NodoRadice adds the node at the top level. Otherwise it is
            ' added under each matching parent, and when none matches it is not added at all.
            If values(1).StartsWith(ConstSession.NodoRadice) Then
                treeMain.Nodes.Add(node)
            Else
                Dim nodo() As TreeNode = treeMain.Nodes.Find(values(1), True)
                For nCnt = 0 To nodo.Length - 1
                    If nodo(nCnt).Tag.ToString = values(1) & "" & values(2) Then
                        nodo(nCnt).Nodes.Add(node)
                    End If
                Next
            End If
        ElseIf strValue.StartsWith("RENAME") Then
            ' Fields after RENAME: name, key, new text, with BreakNotifyKey stripped from the
            ' text.
            Dim values() As String = strValue.Split(New Char() {"?"c})
            Dim nodo() As TreeNode = treeMain.Nodes.Find(values(1), True)
            For nCnt = 0 To nodo.Length - 1
                If nodo(nCnt).Tag.ToString = values(1) & "" & values(2) Then
                    nodo(nCnt).Text = "" & values(3).Replace(ConstSession.BreakNotifyKey, "")
                End If
            Next
        ElseIf strValue.StartsWith("CHANGEICON") Then
            ' Unlike the other commands, this one changes every node with the name regardless of
            ' Tag. Field 3 holds the image and selected image indexes joined by "_", so "4_5" sets
            ' 4 and 5.
            Dim values() As String = strValue.Split(New Char() {"?"c})
            Dim nodo() As TreeNode = treeMain.Nodes.Find(values(1), True)
            For nCnt = 0 To nodo.Length - 1
                nodo(nCnt).ImageIndex = CInt(values(3).Split(New Char() {"_"c})(0))
                nodo(nCnt).SelectedImageIndex = CInt(values(3).Split(New Char() {"_"c})(1))
            Next
        ElseIf strValue.StartsWith("DELETE") Then
            Dim values() As String = strValue.Split(New Char() {"?"c})
            Dim nodo() As TreeNode = treeMain.Nodes.Find(values(1), True)
            For nCnt = 0 To nodo.Length - 1
                If nodo(nCnt).Tag.ToString = values(1) & "" & values(2) Then
                    ' Remove also takes the node's children with it.
                    nodo(nCnt).Remove()
                End If
            Next
        ElseIf strValue.StartsWith("#CLEARROW") Then
            ' Clears the whole tree, root nodes included.
            treeMain.Nodes.Clear()
        End If
    End Sub

#End Region

End Class
