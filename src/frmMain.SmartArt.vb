' Adjusts the main form's controls for high DPI screens and shows a floating "smart art" popup
' beside the focused text box or grid cell. Server requests are pipe-separated messages of form
' name, instance id, control name, an optional grid column and a trailing numeric code; they go
' through InviaRicevi, and the reply is passed to ProcessServerMessage. A "c." command box moves
' focus to a control by name, selecting every enclosing tab page on the way. A pair of functions
' adds and strips random padding characters in a Base64 string at fixed steps, with both sides
' governed by MinLenght and bCRCUsed. The flag fields gate these paths: CallSmartArt is silent
' during form drawing and company switching or updates, and a power notice is never stacked.
Imports SytaVan.CLN__STRS


Partial Public Class frmMain
    Inherits NTSFORM

#Region "Variabili locali"

    ''' <summary>
    ''' With bAziServerSwitchInCorso, this makes CallSmartArt return before building or sending any
    ''' message.
    ''' </summary>
    Private bAziClientUpdateInCorso As Boolean
    Private bAziServerSwitchInCorso As Boolean
    ''' <summary>
    ''' While True, CallSmartArt returns at once so that form setup cannot open a popup.
    ''' </summary>
    Private bDisegnoFormInCorso As Boolean
    ''' <summary>
    ''' While True, CorreggiFontGrandiWindows returns without touching any control.
    ''' </summary>
    Private bNoDisegnoFormInCorso As Boolean
    ''' <summary>
    ''' When set, both padding functions stop after ten chunks and copy the rest unchanged, so
    ''' encoding and decoding must see the same setting.
    ''' </summary>
    Private bCRCUsed As Integer
    ''' <summary>
    ''' The command box handler sets this to True before it moves focus along a control's parent
    ''' chain.
    ''' </summary>
    Private bNOSmartArt As Boolean
    Private TXcal As DevExpress.XtraEditors.DateEdit
    ''' <summary>
    ''' Guards the power notice so a second event arriving while the message box is open does not
    ''' show another one.
    ''' </summary>
    Private bPowerModeChanged As Boolean
#End Region

#Region "Gestione Font Grandi per l'hardware "

    ''' <summary>
    ''' Runs only at 144 DPI or more and recurses through every descendant of oCtrlStart, so one
    ''' call from the top container covers the whole tree.
    ''' </summary>
    Public Overridable Sub CorreggiFontGrandiWindows(ByVal oCtrlStart As Control)
        If bNoDisegnoFormInCorso Then
            Exit Sub
        End If
        If Me.nDpi >= 144 Then
            Dim nMoltiplicatore As Decimal = 0.1D
            Dim nDeltaTOP As Integer = 0
            Dim oCtrl As Control
            Dim oIterator As IEnumerator
            oIterator = oCtrlStart.Controls.GetEnumerator

            While oIterator.MoveNext
                oCtrl = oIterator.Current

                If (oCtrl.[GetType].ToString = "SytaVan.ZALLAVEXTextBox" Or oCtrl.[GetType].ToString = "SytaVan.ZALLAVEXRichTextBox" Or oCtrl.[GetType].ToString = "SytaVan.ZALLAVEXLabel") Then
                    ' A control docked left, right or fill has its height set by docking, so
                    ' resizing it here would have no lasting effect.
                    If oCtrl.Dock <> DockStyle.Left And oCtrl.Dock <> DockStyle.Right And oCtrl.Dock <> DockStyle.Fill Then
                        If oCtrl.Height > 16 Then
                            ' Each qualifying control grows by 5% of its height and moves up by
                            ' the same amount, so its bottom edge stays put. A height of 30 gives
                            ' CInt(1.5) = 2, so it becomes 32 and Top drops by 2; a height of 20
                            ' gives 1.
                            nDeltaTOP = CInt((CDec(oCtrl.Height) * nMoltiplicatore) / 2)
                            oCtrl.Height += nDeltaTOP
                            oCtrl.Top -= nDeltaTOP
                        End If
                    End If
                End If

                ' Recursion happens for every control that has children, whatever its type, so
                ' labels inside panels and tab pages are reached too.
                If oCtrl.Controls.Count > 0 Then
                    CorreggiFontGrandiWindows(oCtrl)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Below 144 DPI the check box is left unchanged. Above 192 it gets the 4K images and from 144
    ''' to 192 the 2K ones. Style16 is set afterwards so the assigned pictures are what gets drawn.
    ''' </summary>
    Public Sub ImpostaIconaStdCheck(ByRef oCtrl As ZALLAVEXCheckBox)
        If Me.nDpi >= 144 Then
            If Me.nDpi > 192 Then
                oCtrl.Properties.PictureChecked = Global.SytaVan.My.Resources.Resources._4K_ChkY
                oCtrl.Properties.PictureUnchecked = Global.SytaVan.My.Resources.Resources._4K_ChkN
            ElseIf Me.nDpi >= 144 Then
                oCtrl.Properties.PictureChecked = Global.SytaVan.My.Resources.Resources._2K_ChkY
                oCtrl.Properties.PictureUnchecked = Global.SytaVan.My.Resources.Resources._2K_ChkN
            End If
            oCtrl.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style16
        End If
    End Sub

    Public Sub ImpostaIconaStdCheckGrid(ByRef oCtrl As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit)
        If Me.nDpi < 144 Then
            oCtrl.PictureChecked = Global.SytaVan.My.Resources.Resources._720P_GrdY
            oCtrl.PictureUnchecked = Global.SytaVan.My.Resources.Resources._720P_GrdN
        ElseIf Me.nDpi > 192 Then
            oCtrl.PictureChecked = Global.SytaVan.My.Resources.Resources._4K_ChkY
            oCtrl.PictureUnchecked = Global.SytaVan.My.Resources.Resources._4K_ChkN
        ElseIf Me.nDpi >= 144 Then
            oCtrl.PictureChecked = Global.SytaVan.My.Resources.Resources._2K_ChkY
            oCtrl.PictureUnchecked = Global.SytaVan.My.Resources.Resources._2K_ChkN

        End If
    End Sub
#End Region

#Region "Smart-Art"

    ''' <summary>
    ''' Hides any open popup and then reads the smart art code from the text box or from the grid's
    ''' focused column. After that it places and shows the popup to the right of the field or cell,
    ''' and finally gives focus back to the field.
    ''' </summary>
    Public Sub VisualizzaSmartArt(ByVal ctrlIn As Control)
        Try
            NascondSmartArt()
            Dim nSmartart As Integer = -1
            Dim ctrlTemp As Control, nLeft As Integer, nTop As Integer
            ' NascondSmartArt has already run, so a hidden control simply leaves the popup closed.
            If ctrlIn.Visible = False Then Exit Sub
            If ctrlIn.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then
                nSmartart = (CType(ctrlIn, ZALLAVEXTextBox)).SOLNONEXSmartArt
            End If
            If ctrlIn.GetType().ToString = "SytaVan.ZALLAVEXGrid" Then
                If (CType(ctrlIn, ZALLAVEXGrid)).oView.FocusedColumn IsNot Nothing Then
                    nSmartart = (CType(CType(ctrlIn, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn).SOLNONEXSmartArt)
                End If
            End If
            ' Any other control type, or a grid with no focused column, keeps -1 and shows
            ' nothing.
            If nSmartart = -1 Then Exit Sub
            ' The popup's image is requested from the server only while it has none. Code 1000
            ' goes first, then 1040; an empty reply to 1040 makes the popup use SetImage2015
            ' instead.
            If frmPopup.lbNew.Image Is Nothing Then
                Dim sMSG As String
                Dim strRet As String = ""
                sMSG = "konoscf.DOMANDAEXISTS"
                Dim tmpControl As Control
                tmpControl = ctrlIn.Parent
                ' Climbs parents until the first NTSUIFORM, whose name and instance id identify
                ' the request.
                While tmpControl.[GetType]().ToString <> "SytaVan.NTSUIFORM"
                    tmpControl = tmpControl.Parent
                End While

                sMSG = tmpControl.Name & "|" & CType(tmpControl, NTSUIFORM).nIstanceID.ToString & "|" & tmpControl.Name & "|1000"
                strRet = InviaRicevi(sMSG)
                ProcessServerMessage(strRet)
                sMSG = tmpControl.Name & "|" & CType(tmpControl, NTSUIFORM).nIstanceID.ToString & "|" & tmpControl.Name & "|1040"
                strRet = InviaRicevi(sMSG)
                If strRet = "" Then
                    frmPopup.SetImage2015()
                Else
                    ProcessServerMessage(strRet)
                End If
            End If

            ctrlTemp = ctrlIn
            nLeft = NN(30)
            nTop = NN(10)
            frmPopup.Init(ctrlIn, Me)
            frmPopup.TopMost = True
            nLeft += ctrlIn.Width
            ' Adds the Left and Top of the control and of each ancestor that has a parent, giving
            ' its offset from the main form. Me.Left and Me.Top are added at the end.
            Do While ctrlTemp.Parent IsNot Nothing
                nLeft += ctrlTemp.Left
                nTop += ctrlTemp.Top
                ctrlTemp = ctrlTemp.Parent
            Loop
            ''sono sul controllo attuale per singolo campo
            If ctrlIn.GetType().ToString = "SytaVan.ZALLAVEXGrid" Then
                ' For a grid, the control's own width and Top are removed again, because the
                ' horizontal position is rebuilt from column widths and the vertical one from row
                ' positions.
                nLeft -= ctrlIn.Width

                nTop -= ctrlIn.Top

                Dim GridView As ZALLAVEXGridView = (CType(ctrlIn, ZALLAVEXGrid)).oView

                ' Sums the widths of visible columns (VisibleIndex above -1) up to and including
                ' the focused one, so nLeft reaches the right edge of the focused cell. LeftCoord
                ' then removes the part scrolled out of view.
                For PP = 0 To GridView.Columns.Count - 1
                    If (GridView.Columns(PP).VisibleIndex <= GridView.FocusedColumn.VisibleIndex) And (GridView.Columns(PP).VisibleIndex > -1) Then

                        nLeft += GridView.Columns(PP).Width
                    End If
                Next

                nLeft -= GridView.LeftCoord ' scrolling


                Dim nCurrRow As Integer
                nCurrRow = GridView.FocusedRowHandle
                ' A negative handle, such as the new-item row, is treated as the last data row.
                If nCurrRow < 0 Then
                    nCurrRow = GridView.RowCount - 1
                End If

                nTop += GridView.ColumnPanelRowHeight

                ' The row pitch depends on RowHeight. With 20 it is 21 px, so focused row 5 with
                ' TopRowIndex 2 adds 3 × 21 = 63. Heights 18 and 17 both give 20 px, and anything
                ' under 17 adds 6, so 16 gives 22.
                If GridView.RowHeight >= 19 Then
                    nTop += (nCurrRow - GridView.TopRowIndex) * (GridView.RowHeight + 1)
                ElseIf GridView.RowHeight = 18 Then
                    nTop += (nCurrRow - GridView.TopRowIndex) * (GridView.RowHeight + 2)
                ElseIf GridView.RowHeight = 17 Then
                    nTop += (nCurrRow - GridView.TopRowIndex) * (GridView.RowHeight + 3)
                Else
                    nTop += (nCurrRow - GridView.TopRowIndex) * (GridView.RowHeight + 6)
                End If

            End If
            frmPopup.Left = Me.Left + nLeft
            frmPopup.Top = Me.Top + nTop

            ' The mode passed is 0 for an enabled field and 2 for a disabled one.
            frmPopup.Visualizza(CInt(IIf(ctrlIn.Enabled = True, 0, 2)), ctrlIn)

            ' Gives focus back to the field after the popup is shown (activating the main window,
            ' which the popup may have taken), and for a grid also to its editor.
            Me.Activate()
            ctrlIn.Focus()
            If ctrlIn.GetType().ToString = "SytaVan.ZALLAVEXGrid" Then
                ' With no active editor, one is opened using the focused column's
                ' SOLNONEXTipoColonna; otherwise the existing editor gets focus.
                If (CType(ctrlIn, ZALLAVEXGrid)).oView.ActiveEditor Is Nothing Then CType(ctrlIn, ZALLAVEXGrid).oView.VisualizzaEditor(CType(CType(ctrlIn, ZALLAVEXGrid).oView.FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna) Else CType(ctrlIn, ZALLAVEXGrid).oView.ActiveEditor.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when frmPopup has not been created.
    ''' </summary>
    Public Sub NascondSmartArt()
        If Not (frmPopup Is Nothing) Then
            frmPopup.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Hides the popup and sends one request about oCtrlIn. For the pattern request the code is
    ''' 1010; otherwise strAsk itself becomes the last field. A grid adds the focused column name,
    ''' so form frmA, instance 3, grid grd1 and column colX give "frmA|3|grd1|colX|1010".
    ''' oFocusedColumn is only read, and only for grids.
    ''' </summary>
    Public Sub CallSmartArt(ByVal oCtrlIn As Control, ByRef oFocusedColumn As ZALLAVEXGridColumn, ByVal strAsk As String)
        Try
            ''evita di aprire uno smart art inizializzazione
            If bDisegnoFormInCorso Then Exit Sub

            ' During a company switch or a client update the request is dropped without any
            ' message.
            If bAziServerSwitchInCorso Then Exit Sub
            If bAziClientUpdateInCorso Then Exit Sub

            Dim sMSG As String
            Dim strRet As String = ""
            sMSG = ""
            NascondSmartArt()
            Dim oForm As NTSUIFORM = FindFormFromControl(oCtrlIn)
            If strAsk = ConstSmartArt.CONSTRICHIEDIPATTERN Then
                If oCtrlIn.GetType().ToString = "SytaVan.ZALLAVEXGrid" Then
                    sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & oCtrlIn.Name & "|" & oFocusedColumn.Name & "|1010"
                Else
                    sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & oCtrlIn.Name & "|1010"
                End If
            Else
                If oCtrlIn.GetType().ToString = "SytaVan.ZALLAVEXGrid" Then
                    sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & oCtrlIn.Name & "|" & oFocusedColumn.Name & "|" & strAsk
                Else
                    sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & oCtrlIn.Name & "|" & strAsk
                End If
            End If
            ' The reply is always passed on, even when it is empty.
            strRet = InviaRicevi(sMSG)
            ProcessServerMessage(strRet)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The number of leading Base64 characters copied as they are; the character at this index also
    ''' sets the chunk length.
    ''' </summary>
    Const MinLenght = 20

    ''' <summary>
    ''' input byte[] from file.readALLBytes
    ''' </summary>
    Private Function XOR_EncryptDecrypt64(ByVal bytesFromFile() As Byte) As Byte()
        ' Encodes the bytes as Base64 and keeps the first 20 characters. The code of the character
        ' at index 20 becomes the chunk length n, and each n characters from there are followed by
        ' one random padding character. If that character is 'A', n is 65. The first chunk starts
        ' at index 20, so the length character stays where the decoder reads it.
        Dim i As Int32 = 0
        Dim paddingSeed As String = "§%&/()=!_:;,.-<>°+"
        Dim rnd As Random = New Random()
        Dim currChar As Int32 = 0

        Try
            If bytesFromFile.Length = 0 Then Return bytesFromFile  'do nothing vuoto 

            Dim strFromFileBase64 As String = Convert.ToBase64String(bytesFromFile)
            ' Input whose Base64 is shorter than 20 characters comes back as the original bytes,
            ' not as Base64 text.
            If strFromFileBase64.Length < MinLenght Then Return bytesFromFile  '' messaggio minimo
            ' When the Base64 is exactly 20 characters long, index 20 is out of range. The catch
            ' then shows the error and the function returns Nothing.
            currChar = Asc(strFromFileBase64(MinLenght))
            Dim encrypted As New Text.StringBuilder(strFromFileBase64.Substring(0, MinLenght))
            Dim padding As Int32 = 0
            For i = MinLenght To strFromFileBase64.Length - currChar Step currChar
                padding += 1
                If padding > 10 And bCRCUsed = True Then Exit For
                encrypted.Append(strFromFileBase64.Substring(i, currChar))
                ' The padding characters are random on each call; decoding never reads them, since
                ' it only skips one character per step.
                encrypted.Append(paddingSeed(rnd.[Next](0, paddingSeed.Length)))
            Next
            encrypted.Append(strFromFileBase64.Substring(i))


            ' Two of the padding characters are non-ASCII and become two bytes each in UTF-8.
            ' Decoding turns the bytes back into a string first, so character positions still line
            ' up.
            Return System.Text.Encoding.UTF8.GetBytes(encrypted.ToString())
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & vbCrLf & ex.StackTrace, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Undoes XOR_EncryptDecrypt64. It decodes UTF-8, keeps the first 20 characters, reads n at
    ''' index 20, takes n characters and skips one padding character on each step, appends the tail
    ''' and decodes Base64. With n = 65, chunks start at 20, 86, 152 and so on.
    ''' </summary>
    Private Function XOR_DeCrypt64(ByVal bytesFromFile() As Byte) As Byte()
        Dim i As Int32 = 0
        Dim keyLen As Int32 = 0

        Dim min As Int32 = MinLenght

        Try
            If bytesFromFile.Length = 0 Then Return bytesFromFile  'do nothing 

            Dim strdecryp As String = System.Text.Encoding.UTF8.GetString(bytesFromFile)

            If strdecryp.Length < min Then Return bytesFromFile  '' messaggio minimo

            keyLen = Asc(strdecryp(min)) ' lo leggo dopo min

            Dim encrypted As New Text.StringBuilder(strdecryp.Substring(0, min))

            Dim c As Int32 = 0

            ' The bound requires n + 1 characters to remain, one chunk plus its padding, so the
            ' unpadded tail left by encoding is never treated as a chunk.
            For i = min To strdecryp.Length - keyLen - 1 Step keyLen + 1
                c += 1
                If c > 10 And bCRCUsed = True Then Exit For

                encrypted.Append(strdecryp.Substring(i, keyLen))

            Next
            encrypted.Append(strdecryp.Substring(i))


            ' If the chunk length or the ten-chunk limit differs from the encoding side, this
            ' decode throws and the function returns Nothing.
            Dim bytesKey() As Byte = Convert.FromBase64String(encrypted.ToString())

            Return bytesKey


        Catch ex As Exception
            MessageBox.Show(Me, ex.Message & vbCrLf & ex.StackTrace, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return Nothing
    End Function

#End Region

#Region "Scorciatoia per ricerca campo nome-campo/nome-grid.nome-campo"

    Private Sub ctrlTextBoxOmniBox(sender As Object, e As System.EventArgs)
        Dim ctrlsearch As Control = Nothing
        Dim ctrlSearchFocus As Control = Nothing
        Dim strSearch As String = ""
        Dim strSearchColum As String = ""

        Dim nPoint As Integer = -1
        Dim sMSG As String = ""
        Dim sMSG1 As String = ""

        Try
            If CType(sender, ZALLAVEXTextBox).Text.StartsWith("c.") Then
                ' Everything after the "c." prefix is the name to search. An optional "|"
                ' separates a grid column name.
                strSearch = CType(sender, ZALLAVEXTextBox).Text.Substring(2)
                nPoint = strSearch.IndexOf("|")
                If nPoint > -1 Then
                    strSearchColum = strSearch.Substring(nPoint + 1)
                    strSearch = strSearch.Substring(0, nPoint)
                End If

                ' A name starting with "&" is sent with code 10146 for the child form in pnChild
                ' that currently holds focus. With no such form nothing happens, and in this
                ' branch the command text is not cleared.
                If strSearch.StartsWith("&") Then  'cerca forms
                    Dim oForm As NTSUIFORM = Nothing
                    Dim oIterator As IEnumerator
                    oIterator = Me.pnChild.Controls.GetEnumerator
                    While oIterator.MoveNext
                        Dim oCtrl As Control = oIterator.Current
                        If oCtrl.[GetType].ToString = "SytaVan.NTSUIFORM" Then
                            If oCtrl.ContainsFocus Then
                                oForm = oCtrl
                                Exit While
                            End If
                        End If
                    End While
                    If oForm Is Nothing Then
                        Exit Sub
                    End If

                    sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & strSearch & "|10146"
                    ProcessServerMessage(InviaRicevi(sMSG))

                Else
                    ' A name not found on the main form is sent to the server with
                    ' "verifcarecontrollo". Each "^"-separated item of the reply is then checked
                    ' for a name before "|", and the first one found in the focused form is
                    ' selected as a tab page, after which the name is searched again.
                    ctrlsearch = SOLNONEXFindControlByName(Me, strSearch)

                    If ctrlsearch Is Nothing Then
                        Dim oForm As NTSUIFORM = Nothing
                        Dim oIterator As IEnumerator
                        oIterator = Me.pnChild.Controls.GetEnumerator
                        While oIterator.MoveNext
                            Dim oCtrl As Control = oIterator.Current
                            If oCtrl.[GetType].ToString = "SytaVan.NTSUIFORM" Then
                                If oCtrl.ContainsFocus Then
                                    oForm = oCtrl
                                    Exit While
                                End If
                            End If
                        End While
                        If oForm Is Nothing Then
                            Exit Sub
                        End If

                        sMSG = oForm.Name & "|" & oForm.nIstanceID.ToString & "|" & strSearch & "|verifcarecontrollo|" & strSearch

                        sMSG1 = InviaRicevi(sMSG)

                        If sMSG1.Trim <> "" Then
                            Dim aRispSrv As String() = sMSG1.Split(CChar("^"))
                            For Each sTmp As String In aRispSrv
                                If sTmp.Contains("|") Then
                                    Dim oCtr = SOLNONEXFindControlByName(oForm, sTmp.Substring(0, sTmp.IndexOf("|")))
                                    If oCtr IsNot Nothing Then
                                        ' The found item is cast to a tab page; any other type
                                        ' throws into the outer catch.
                                        CType(oCtr, ZALLAVEXTabPage).TabControl.SelectedTabPage = CType(oCtr, ZALLAVEXTabPage)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                    End If

                    ctrlsearch = SOLNONEXFindControlByName(Me, strSearch)
                    If Not ctrlsearch Is Nothing Then
                        ' The list holds the found control followed by its ancestors up to, and
                        ' not including, the enclosing NTSUIFORM.
                        Dim aCtrlTNP As New List(Of Control)
                        aCtrlTNP.Add(ctrlsearch)
                        ctrlSearchFocus = ctrlsearch
                        ' A control of the main form itself has no NTSUIFORM above it: the walk
                        ' ends at the form, which is not added.
                        Do While ctrlSearchFocus.Parent IsNot Nothing AndAlso (TypeOf ctrlSearchFocus.Parent IsNot NTSUIFORM)
                            aCtrlTNP.Add(ctrlSearchFocus)
                            ctrlSearchFocus = ctrlSearchFocus.Parent
                        Loop
                        ctrlSearchFocus = Nothing
                        bNOSmartArt = True ''to de activated
                        Dim nL As Integer = aCtrlTNP.Count - 1
                        ' Walked from the outermost entry inward, so each tab page is selected
                        ' before the controls inside it are activated. The found control becomes
                        ' ActiveControl last.
                        For nScroll As Integer = nL To 0 Step -1

                            If aCtrlTNP(nScroll).[GetType].ToString = "SytaVan.ZALLAVEXTabPage" Then
                                ' Every page of the tab control is compared.
                                For ppt As Integer = 0 To CType(CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Parent, ZALLAVEXTabControl).TabPages.Count - 1
                                    ' The page is matched by name among its tab control's pages,
                                    ' and the same index is stored in nLastPage.
                                    If CType(CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Parent, ZALLAVEXTabControl).TabPages(ppt).Name = CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Name Then
                                        CType(CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Parent, ZALLAVEXTabControl).SelectedTabPageIndex = ppt
                                        CType(CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Parent, ZALLAVEXTabControl).nLastPage = CType(CType(aCtrlTNP(nScroll), ZALLAVEXTabPage).Parent, ZALLAVEXTabControl).SelectedTabPageIndex
                                        Exit For
                                    End If
                                Next
                            Else
                                Me.ActiveControl = aCtrlTNP(nScroll)
                            End If
                        Next
                        aCtrlTNP.Clear()
                        aCtrlTNP = Nothing
                        ' The part after "|" selects a grid column by name. If the active control
                        ' is not a grid or has no such column, the error is ignored.
                        If strSearchColum <> "" Then
                            Try
                                CType(CType(Me.ActiveControl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).FocusedColumn = CType(CType(Me.ActiveControl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).Columns(strSearchColum)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    CType(sender, ZALLAVEXTextBox).Text = ""
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Writes the value of dtEdit into the text box or grid cell that hosts sender, then gives the
    ''' host focus. sender is detached from its host first, and the handler reads dtEdit rather than
    ''' sender.
    ''' </summary>
    Private Sub TXcall_EditValueChanged(sender As Object, e As System.EventArgs)
        If TypeOf CType(sender, Control).Parent Is ZALLAVEXTextBox Then
            Dim oTextBox As ZALLAVEXTextBox = CType(sender, Control).Parent
            CType(sender, Control).Parent = Nothing
            If oTextBox Is Nothing Then Exit Sub
            ' A blank value is copied as it is; any other value must parse with CDate and is
            ' written as a short date in the current culture.
            If dtEdit.Text.Trim = "" Then
                oTextBox.Text = dtEdit.Text
            Else
                oTextBox.Text = CDate(dtEdit.Text).ToShortDateString
            End If
            oTextBox.Focus()
        ElseIf TypeOf CType(sender, Control).Parent Is ZALLAVEXGrid Then
            Dim GridView As ZALLAVEXGridView = CType(CType(sender, Control).Parent, ZALLAVEXGrid).oView
            CType(sender, Control).Parent = Nothing
            If GridView Is Nothing Then Exit Sub
            If dtEdit.Text.Trim = "" Then
                GridView.EditingValue = dtEdit.Text
            Else
                GridView.EditingValue = CDate(dtEdit.Text).ToShortDateString
            End If
            GridView.GridControl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Finds the window handle under the cursor and returns the control that owns it.
    ''' Control.FromHandle returns Nothing for windows that are not .NET controls.
    ''' </summary>
    Public Function RitornaControlloPosizioneMouse() As Control
        Dim hwnd As IntPtr = WindowFromPoint(MousePosition)
        If hwnd <> IntPtr.Zero Then
            Return Control.FromHandle(hwnd)
        End If
        Return Nothing
    End Function

    Public Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        Select Case e.Mode
            ' Battery and power-status changes are ignored, and only suspend and resume show a
            ' notice.
            Case Microsoft.Win32.PowerModes.StatusChange
                Exit Sub
            Case Else
        End Select
        If bPowerModeChanged = True Then Exit Sub
        bPowerModeChanged = True
        MessageBox.Show(Me, " Power mode changed to " & e.Mode.ToString() & vbCrLf, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Information)
        bPowerModeChanged = False
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that handlers can be attached with Handles clauses.
    ''' </summary>
    Public WithEvents icoTcp As NotifyIcon

End Class
