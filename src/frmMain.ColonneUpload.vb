' Builds DevExpress grid columns from semicolon-separated descriptors and copies client files to
' the server, one at a time. SetGridColumns reads the descriptor fields by position, creates a
' column with an editor chosen by column type, adds it to the grid's view, and adds a typed
' DataColumn with the same name to the bound table. UploadFile either uploads one file named in
' its directory argument or lets the user pick several. In that case the first file goes to
' CopyFile and the others wait in lstFileInCoda until CopyFile takes them after a skipped file.
' Every server call is a varSep-joined string sent through InviaRicevi, and a non-empty reply goes
' to ProcessServerMessage.
#Region "Imports"

Imports SytaVan.CLN__STD
Imports System.IO
Imports System.Threading

Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.IO.Compression

Imports System.Net.Mail

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports SytaVan.CLN_SEC

#End Region

Partial Public Class frmMain
    Inherits NTSFORM


#Region "Variables"
    ''' <summary>
    ''' Used as the editor back color for every column type that SetGridColumns creates.
    ''' </summary>
    Dim GrigliaColorRowSelected As Color
    ''' <summary>
    ''' Paths of the selected files after the first. UploadFile fills it and the NextFile branch of
    ''' CopyFile removes entries from the front.
    ''' </summary>
    Private lstFileInCoda As New List(Of String)
#End Region

#Region "GRID Column Creation"
    ''' <summary>
    ''' Field layout by index: 0 type, 1 name, 2 visible index, 3 width, 4 caption, 5 enabled, 6
    ''' visible, 7 smart-button spec, 8 max length or mask, 9 sort, 10 numeric format, 11 date-time
    ''' type. Fields 0–6 are read for every column and 7–8 for the default editor; 9–11 are optional
    ''' and are checked by length. oCtrl must be a GridControl whose DefaultView is a
    ''' ZALLAVEXGridView and whose DataSource is a BindingSource, otherwise the casts throw.
    ''' </summary>
    Public Sub SetGridColumns(ByRef oCtrl As System.Windows.Forms.Control, strValue As String)
        Dim strNewValue() As String = strValue.Split(";")
        Dim strSortOrder() As String = Nothing

        Dim NewColumn As New ZALLAVEXGridColumn
        With NewColumn
            .SOLNONEXTipoColonna = strNewValue(0)
            If .SOLNONEXTipoColonna = NTSCLNField.Field_CheckBox Then
                .AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            End If

            ' The name loses a fixed 5-character prefix, and FieldName is set to the same text so
            ' the column binds to the DataColumn added at the end.
            .Name = strNewValue(1).Substring(5)
            .FieldName = .Name
            .Width = NN(strNewValue(3).Substring(6))
            .Caption = strNewValue(4).Substring(5)
            ' The text after the 7-character prefix is converted implicitly to Boolean, so it must
            ' read True or False, or the conversion throws.
            .Enabled = strNewValue(5).Substring(7)
            ' For an enabled button column the editor can open, so its combo button can be
            ' clicked, while ReadOnly blocks typing in the cell.
            If .SOLNONEXTipoColonna = NTSCLNField.Field_Button AndAlso .Enabled = True Then 'in edit
                .OptionsColumn.AllowEdit = True
                .OptionsColumn.ReadOnly = True
            End If
            .VisibleIndex = strNewValue(2).Substring(6)
            .AppearanceCell.Options.UseBackColor = True
            .AppearanceCell.Options.UseTextOptions = True

            .FilterMode = ColumnFilterMode.Value

            .AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

            ' The view's bColumnfilter flag decides whether the column can be sorted and filtered
            ' at all, and it is checked again below before any sort is applied.
            If DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).bColumnfilter Then
                .OptionsColumn.AllowSort = DefaultBoolean.Default
                .OptionsFilter.AllowFilter = True
                .OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.List
            Else
                .OptionsColumn.AllowSort = DefaultBoolean.False
                .OptionsFilter.AllowFilter = False
            End If

            .Visible = strNewValue(6).Substring(4)
            .AppearanceCell.Options.UseBackColor = True
            ' This later assignment replaces the Value mode set above, so filtering works on the
            ' displayed text.
            .FilterMode = ColumnFilterMode.DisplayText

            If .SOLNONEXTipoColonna = NTSCLNField.Field_CheckBox Then
                ' Check cells store Field_True when checked and Field_Number when unchecked. They
                ' use the view's ckOn/ckOff pictures if those are set, otherwise the standard
                ' icons.
                Dim myRepository As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                myRepository.AutoHeight = False
                If DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).ckOn IsNot Nothing Then
                    myRepository.PictureChecked = DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).ckOn
                    myRepository.PictureUnchecked = DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).ckOff
                Else
                    ImpostaIconaStdCheckGrid(myRepository)
                End If
                myRepository.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style14
                myRepository.ValueChecked = NTSCLNField.Field_True
                myRepository.ValueUnchecked = NTSCLNField.Field_Number
                myRepository.Appearance.BackColor = GrigliaColorRowSelected
                .ColumnEdit = myRepository
            ElseIf .SOLNONEXTipoColonna = NTSCLNField.Field_Button Then
                Dim myRepository As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
                myRepository.AutoHeight = False
                myRepository.Appearance.BackColor = GrigliaColorRowSelected

                ' Button columns show a single combo-style button, and clicking it runs
                ' CTRL_ColComboBoxGetItem.
                myRepository.Buttons(0).Kind = ButtonPredefines.Combo
                myRepository.Buttons(0).Width = NN(16)

                .ColumnEdit = myRepository
                AddHandler myRepository.Click, AddressOf CTRL_ColComboBoxGetItem
            ElseIf .SOLNONEXTipoColonna = NTSCLNField.Field_Memo Then
                Dim myRepository As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
                myRepository.AutoHeight = False
                myRepository.Appearance.BackColor = GrigliaColorRowSelected
                .ColumnEdit = myRepository
                AddHandler myRepository.KeyDown, AddressOf GridMemoEdit_KeyDown
                AddHandler myRepository.KeyPress, AddressOf GridMemoEdit_KeyPress
            Else
                ' Default editor for text, number and date columns. It is a ButtonEdit whose
                ' button stays hidden unless field 7 asks for a smart button.
                Dim myRepository As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
                myRepository.AutoHeight = False

                ' nMaxLen is stored for every default column, but the editor's MaxLength is
                ' applied only to columns that are not numbers.
                .nMaxLen = strNewValue(8).Substring(5)
                If .SOLNONEXTipoColonna <> NTSCLNField.Field_Number Then
                    myRepository.MaxLength = strNewValue(8).Substring(5)
                Else

                End If
                myRepository.Buttons(0).Visible = False
                myRepository.Buttons(0).Width = NN(18)
                myRepository.Appearance.BackColor = GrigliaColorRowSelected

                AddHandler myRepository.KeyPress, AddressOf GridButtonEdit_KeyPress
                AddHandler myRepository.Enter, AddressOf GridButtonEdit_Enter
                AddHandler myRepository.MouseUp, AddressOf GridButtonEdit_MouseUp
                AddHandler myRepository.Validating, AddressOf GridButtonEdit_Validating
                AddHandler myRepository.KeyDown, AddressOf GridButtonEdit_KeyDown
                ' A smart-button spec starts with varSmartBtnAll. A suffix -B, -C, -L or -Z picks
                ' the art style, and lowercase -n, -o, -t or -m turn off New, Open, Recent or
                ' Menu. For example varSmartBtnAll & "-B-n" gives varBtnM with New turned off.
                If strNewValue(7).Substring(5).StartsWith(NTSCLNVariable.varSmartBtnAll) Then
                    myRepository.Buttons(0).Visible = True

                    ' Each suffix test uses StartsWith on a different letter, so at most one of
                    ' these four lines sets SOLNONEXSmartArt.
                    If strNewValue(7).Substring(5).StartsWith(NTSCLNVariable.varSmartBtnAll & "-B") Then .SOLNONEXSmartArt = NTSCLNMaskSmartBtnST.varBtnM
                    If strNewValue(7).Substring(5).StartsWith(NTSCLNVariable.varSmartBtnAll & "-C") Then .SOLNONEXSmartArt = NTSCLNMaskSmartBtnST.varBtnR
                    If strNewValue(7).Substring(5).StartsWith(NTSCLNVariable.varSmartBtnAll & "-L") Then .SOLNONEXSmartArt = NTSCLNMaskSmartBtnST.varBtnA
                    If strNewValue(7).Substring(5).StartsWith(NTSCLNVariable.varSmartBtnAll & "-Z") Then .SOLNONEXSmartArt = NTSCLNMaskSmartBtnST.varBtnSingleValue
                    If strNewValue(7).Substring(5).Contains("-n") Then .SOLNONEXSmartArt_New = False
                    If strNewValue(7).Substring(5).Contains("-o") Then .SOLNONEXSmartArt_Open = False
                    If strNewValue(7).Substring(5).Contains("-t") Then .SOLNONEXSmartArt_Recent = False
                    If strNewValue(7).Substring(5).Contains("-m") Then .SOLNONEXSmartArt_Menu = False

                    AddHandler myRepository.KeyUp, AddressOf GridButtonEdit_KeyUp
                    AddHandler myRepository.ButtonClick, AddressOf GridButtonEdit_ButtonClick
                End If

                If .SOLNONEXTipoColonna = NTSCLNField.Field_Date Then ' Field_Date
                    Dim DtFrmt As String = ""
                    ' The date format depends on the mask in field 8. If no case matches, DtFrmt
                    ' stays empty and that empty string becomes both format strings.
                    Select Case strNewValue(8).Substring(5)
                        Case NTSCLNMaskST.varDD_MM_YY
                            ' ShortDatePattern trova il formato data della impostazione personalizzata di Windows
                            DtFrmt = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
                            ' This makes the day two digits. For example, a culture pattern of
                            ' d/M/yyyy has no "dd", so every "d" is doubled and the format becomes
                            ' dd/M/yyyy.
                            If DtFrmt.IndexOf("dd") = -1 Then DtFrmt = DtFrmt.Replace("d", "dd")
                        Case NTSCLNMaskSmartBtnST.varBtnY
                            DtFrmt = NTSCLNMaskST.varYYYY
                        Case NTSCLNMaskST.varDD_Mmm_YYYY
                            DtFrmt = NTSCLNMaskST.varDD_MM_YYYY
                        Case NTSCLNMaskT.varDD_MM_YY_HH_MM
                            ' ShortDatePattern trova il formato data della impostazione personalizzata di Windows
                            DtFrmt = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
                            If DtFrmt.IndexOf("dd") = -1 Then DtFrmt = DtFrmt.Replace("d", "dd")
                            ' Date-time columns add a 24-hour time after the culture date, for
                            ' example dd/MM/yyyy HH:mm.
                            DtFrmt += " HH:mm"
                    End Select
                    myRepository.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                    myRepository.DisplayFormat.FormatString = DtFrmt
                    myRepository.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                    myRepository.EditFormat.FormatString = DtFrmt
                    ' Field 11 is optional. When it starts with Field_TypeDateTime, the text after
                    ' its 9 characters is stored on the column.
                    If strNewValue.Length > 11 AndAlso strNewValue(11).StartsWith(NTSCLNField.Field_TypeDateTime) Then
                        .SOLNONEXTipoColonnaDateTime = strNewValue(11).Substring(9)
                    End If
                Else
                    ' Columns that are not dates take a numeric display format from field 10,
                    ' after 5 characters, unless that field equals varNumeric. This also applies
                    ' to text columns.
                    If strNewValue.Length > 10 AndAlso strNewValue(10) <> NTSCLNMask.varNumeric Then
                        myRepository.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        myRepository.DisplayFormat.FormatString = strNewValue(10).Substring(5)
                    End If
                End If
                .ColumnEdit = myRepository
            End If
            ' Every column, whatever its editor, reports edit-value changes to
            ' CTRL_ColAttivaNuovaRiga.
            AddHandler .ColumnEdit.EditValueChanging, AddressOf CTRL_ColAttivaNuovaRiga
        End With

        DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).Columns.Add(NewColumn)
        If DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).bColumnfilter Then
            ' A sort field has the form prefix + "position-order". For example "0-1" after the
            ' prefix inserts this column first in SortInfo with ColumnSortOrder 1, which is
            ' Ascending. A position beyond the current sort count makes Insert throw.
            If strNewValue.Length > 9 AndAlso strNewValue(9).Trim <> NTSCLNField.Field_X Then
                strSortOrder = strNewValue(9).Substring(5).Split("-")
                NewColumn.OptionsColumn.AllowSort = DefaultBoolean.True
                Dim Newsort As New DevExpress.XtraGrid.Columns.GridColumnSortInfo(NewColumn, CInt(strSortOrder(1)))
                DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).SortInfo.Insert(CInt(strSortOrder(0)), Newsort)

                ' Called after each sort insertion so the view can record the sort that now
                ' applies.
                DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).MemLastGridSortSend()
            End If
        End If

        ' When the view has a context menu name, empty menus are set on the editor only where it
        ' has none, and right-clicks are routed through MouseUp to GridContext_MouseDown.
        If DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DefaultView, ZALLAVEXGridView).SOLNONEXMenuContext <> "" Then
            If NewColumn.ColumnEdit.ContextMenu Is Nothing Then NewColumn.ColumnEdit.ContextMenu = New ContextMenu
            If NewColumn.ColumnEdit.ContextMenuStrip Is Nothing Then NewColumn.ColumnEdit.ContextMenuStrip = New ContextMenuStrip
            AddHandler NewColumn.ColumnEdit.MouseUp, AddressOf GridContext_MouseDown
        End If

        ' Number columns are Decimal and date columns DateTime; any other type keeps the
        ' DataColumn default, which is String.
        Dim NewDataCol As New System.Data.DataColumn(NewColumn.Name)
        If NewColumn.SOLNONEXTipoColonna = NTSCLNField.Field_Number Then
            NewDataCol.DataType = GetType(System.Decimal)
        End If

        If NewColumn.SOLNONEXTipoColonna = NTSCLNField.Field_Date Then
            NewDataCol.DataType = GetType(System.DateTime)
        End If

        ' DataSource.DataSource is late-bound and must expose Columns and AcceptChanges, as a
        ' DataTable does. AcceptChanges then commits any pending row changes in that table.
        DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DataSource, BindingSource).DataSource.Columns.Add(NewDataCol)
        DirectCast(DirectCast(oCtrl, DevExpress.XtraGrid.GridControl).DataSource, BindingSource).DataSource.AcceptChanges()
    End Sub
#End Region

#Region "Upload File"

    ''' <summary>
    ''' If strDirSBS contains varSep, the text before it is the target directory and the text after
    ''' it is a local file path. That file is uploaded directly with no dialog and no size check.
    ''' Otherwise the user picks files and nMaxMbSize limits each one.
    ''' </summary>
    Public Sub UploadFile(ByVal sender As Object, strDirSBS As String, ByVal nMaxMbSize As Integer)

        Dim strDir As String = ""

        Dim oFileDialog As New OpenFileDialog
        oFileDialog.RestoreDirectory = True
        oFileDialog.Multiselect = True
        oFileDialog.Title = NTSCLNMessage.Msg_SelectFile
        oFileDialog.CheckFileExists = True

        Dim nPosition As Int32 = 0
        Dim strDir__ As String = ""
        Dim strFile As String = ""

        Dim nLen As Integer = 0

        Dim fsSource As FileStream = Nothing
        Try
            Dim strFileName As String
            If strDirSBS.Contains(NTSCLNMask.varSep) Then

                nPosition = strDirSBS.IndexOf(NTSCLNMask.varSep)
                strDir__ = strDirSBS.Substring(0, nPosition)
                strFile = strDirSBS.Substring(nPosition + 1)
                ' The file is opened only to confirm it can be read. A missing or locked file
                ' throws here, and the exception passes to the caller.
                fsSource = File.Open(strFile, FileMode.Open, FileAccess.Read)
                nLen = fsSource.Length
                fsSource.Close()
                fsSource = Nothing

                UploadChunkFileToDB(sender, strFile, strDir__)
                Exit Sub

            Else
                ' DialogResult.OK is 1 and Cancel is 2, so any dialog outcome except OK (or None)
                ' stops the upload.
                If oFileDialog.ShowDialog >= DialogResult.Cancel Then Exit Sub

                If oFileDialog.FileNames.Length = 0 Then Exit Sub

                'Imposto l'accoda file
                Dim nFileCounter As Integer
                nFileCounter = oFileDialog.FileNames.Length

                ' The server is told the full count, including the first file. Only files 1..n-1
                ' go into lstFileInCoda; file 0 is copied directly below.
                SetQueueFile(sender, nFileCounter)

                ' CopyFile drains lstFileInCoda only on a skip. After a successful copy the list is
                ' left as it is here.
                lstFileInCoda.Clear()
                For i As Integer = 1 To oFileDialog.FileNames.Length - 1
                    lstFileInCoda.Add(oFileDialog.FileNames(i))
                Next

                strFile = oFileDialog.FileNames(0)
                ' CopyFile returns "directory<sep>filename" when the server accepted the copy. An
                ' empty result means the file was skipped or the server replied, and CopyFile has
                ' already dealt with what follows.
                strFileName = CopyFile(sender, strFile, strDirSBS, nMaxMbSize)

                If strFileName.Trim = "" Then

                Else
                    UploadChunkFileToDB(sender, strFile, strFileName, nMaxMbSize)
                End If
            End If


            ' On every path that reaches this line fsSource is Nothing, so after a dialog upload
            ' the group-box operations request is sent.
            If fsSource IsNot Nothing Then
                fsSource.Close()
                fsSource = Nothing
            Else
                Dim strRequest As String
                Dim strResult As String
                ' The request is the form name, varSep, the instance id, and then the
                ' varModule_GrpBox_Operations constant, with no separator before it.
                strRequest = DirectCast(sender, NTSUIFORM).Name & NTSCLNMask.varSep & DirectCast(sender, NTSUIFORM).nIstanceID.ToString & NTSCLNVariable.varModule_GrpBox_Operations
                strResult = InviaRicevi(strRequest)
                If strResult <> "" Then
                    ProcessServerMessage(strResult)
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If fsSource IsNot Nothing Then
                fsSource.Close()
                fsSource = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" whenever the file is not copied. On a skip it first handles the next queued file,
    ''' uploading it if accepted, or sends the group-box request when the queue is empty.
    ''' </summary>
    Private Function CopyFile(ByVal FORM As NTSUIFORM, SourceFile As String, Directory As String, ByVal nMaxMbSize As Integer) As String

        Dim fsSource As FileStream = Nothing
        Dim nLen As Integer = 0
        Try
            Try

                fsSource = File.Open(SourceFile, FileMode.Open, FileAccess.Read)
                ' nLen is an Integer, so a file larger than Integer.MaxValue bytes throws on this
                ' conversion. The inner Catch then reports it as a file that could not be opened.
                nLen = fsSource.Length
                fsSource.Close()
                fsSource = Nothing

                ' A limit of zero or less turns off the size check. Sizes use decimal megabytes,
                ' so 12,500,000 bytes gives 12.5, which is over a limit of 10, and the file is
                ' skipped.
                If nMaxMbSize > 0 Then
                    If nLen / 1000000 > nMaxMbSize Then
                        MessageBox.Show(Me, NTSCLNMessage.Msg_Step1MsgMaxSize & vbNewLine & SourceFile & vbNewLine & NTSCLNMessage.Msg_Step2MsgMaxSize & CStr(nMaxMbSize) & NTSCLNMessage.Msg_Step3MsgMaxSize, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        GoTo NextFile
                    End If
                End If

                ' Files over 5,000,000 bytes need confirmation. The size shown divides by
                ' 1,024,000, so 6,144,000 bytes appears as 6.00; answering No skips the file.
                If nLen > 5000000 Then
                    If MessageBox.Show(Me, NTSCLNMessage.Msg_StepLongUpload & vbNewLine & SourceFile & vbNewLine & NTSCLNMessage.Msg_StepLenght & (nLen / 1024000).ToString("##0.00") & NTSCLNMessage.Msg_StepMBDoYouWantContinue, TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        GoTo NextFile
                    End If
                End If

            Catch ex As Exception
                ' Any failure while opening or measuring the file is reported and the file is
                ' skipped rather than thrown.
                MessageBox.Show(Me, NTSCLNMessage.Msg_ErrFileOpenBeforeUpload & vbNewLine & SourceFile & vbNewLine & NTSCLNMessage.Msg_ErrInstallProgram, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GoTo NextFile
            End Try

            Dim strRequest As String = NTSCLNVariable.varNone
            Dim strResult As String = ""
            Dim strFileName As String = Path.GetFileName(SourceFile)

            ' The request is form name, varSep, instance id, varSep, form name joined to the
            ' CopyFileFromClient constant, then directory, file name and full local path separated
            ' by varSep.
            strRequest = FORM.Name & NTSCLNMask.varSep & FORM.nIstanceID.ToString & NTSCLNMask.varSep & FORM.Name & NTSCLNVariable.varModule_CopyFileFromClient & Directory & NTSCLNMask.varSep & strFileName & NTSCLNMask.varSep & SourceFile
            strResult = InviaRicevi(strRequest)
            ' A non-empty server reply is handled here and no chunk upload follows for this file.
            If strResult <> "" Then
                ProcessServerMessage(strResult)
                Return ""
            End If

            ' The non-empty result has the form "directory<sep>filename" and is what UploadChunkFileToDB
            ' receives.
            Return Directory & NTSCLNMask.varSep & strFileName

' Reached only by GoTo from the size, confirmation or open-error checks above.
NextFile:
            If lstFileInCoda.Count > 0 Then
                Dim strNextFile As String = lstFileInCoda(0)
                lstFileInCoda.RemoveAt(0)
                ' Queued files are checked against the same nMaxMbSize. Each run of skipped
                ' files nests one more call deep.
                Dim strNextFileName As String = CopyFile(FORM, strNextFile, Directory, nMaxMbSize)
                If strNextFileName.Trim <> "" Then UploadChunkFileToDB(FORM, strNextFile, strNextFileName, nMaxMbSize)
            Else
                ' With nothing left to try, the group-box operations request is sent, using the
                ' same layout as in UploadFile.
                strRequest = FORM.Name & NTSCLNMask.varSep & FORM.nIstanceID.ToString & NTSCLNVariable.varModule_GrpBox_Operations
                strResult = InviaRicevi(strRequest)
                If strResult <> "" Then ProcessServerMessage(strResult)
            End If
            Return ""

        Catch ex As Exception
            Throw ex
        Finally
            If fsSource IsNot Nothing Then
                fsSource.Close()
                fsSource = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends the form name, instance id and file count to the server before any file is copied. Its
    ''' reply goes to ProcessServerMessage even when empty, unlike the other requests.
    ''' </summary>
    Private Function SetQueueFile(ByVal FORM As NTSUIFORM, ByVal nFileCount As Integer) As Boolean
        Dim strRequest As String = ""
        Dim strResult As String = ""
        Try
            strRequest = FORM.Name & NTSCLNMask.varSep & FORM.nIstanceID.ToString & NTSCLNMask.varSep & FORM.Name & NTSCLNVariable.varModule_SetQueueFile & nFileCount
            strResult = InviaRicevi(strRequest)
            ProcessServerMessage(strResult)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

End Class
