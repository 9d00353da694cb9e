' Event handlers of frmMain turn edits, selections, check changes and clicks on hosted controls
' into text requests for InviaRicevi, and most replies go on to ProcessServerMessage. Each request
' starts with the owning form's name, its nIstanceID and the control's name, joined by
' trd_T40.prm_066, then an action marker and a value. Every handler returns early while
' bInCreaChild, bSospendiEventi or bInRebindGrid is set. Combo lists are fetched on entry by
' Combo_CaricaVoci, which raises bInRiempimentoCombo so that its own text restore is not sent
' back. A click builds lvMenuPopup from the reply and caches its icons on disk through
' PercorsoIcona, and lvMenuPopup_MouseMove highlights the row under the pointer.
Imports DevExpress.Utils
Imports System.IO
Imports System.Net.Sockets
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit

Partial Public Class frmMain
    Inherits NTSFORM

#Region "Variabili"
    ''' <summary>
    ''' bInCaricamento, bInChiusura and bInAggiornamento are other names of bInCreaChild (a layout
    ''' being built), bSospendiEventi and bInRebindGrid, which the handlers read; nothing uses these.
    ''' While bInRiempimentoCombo is set, combo selection is not sent.
    ''' </summary>
    Private bInCaricamento As Boolean
    Private bInChiusura As Boolean
    Private bInAggiornamento As Boolean
    ''' <summary>
    ''' Raised only inside Combo_CaricaVoci, around putting back the previous text, and lowered
    ''' right after.
    ''' </summary>
    Private bInRiempimentoCombo As Boolean

    ''' <summary>
    ''' Chooses the popup font and icon size in Controllo_MouseClick: NNFont(14) with NN(27) icons
    ''' when set, and NNFont(12) with NN(25) icons otherwise.
    ''' </summary>
    Private bFontGrande As Boolean
    ''' <summary>
    ''' Holds the popup built by the last Controllo_MouseClick. A new click replaces it, and the
    ''' previous popup's parent becomes the container of the next one.
    ''' </summary>
    Private lvMenuPopup As System.Windows.Forms.ListView

#End Region

#Region "Gestione Eventi"



#Region "TextBox"

    ''' <summary>
    ''' Here e is the sender and m the arguments. The handler turns the control's current value into
    ''' one request, sends it and hands the reply to ProcessServerMessage. Any exception is shown in
    ''' a message box unless the control no longer belongs to a form.
    ''' </summary>
    Private Sub Controllo_LostFocus(ByVal e As System.Object, ByVal m As System.EventArgs)
        Try
            ' These two calls run before the guard checks, so they take effect even while events
            ' are suspended or a layout is being built.
            NascondSmartArt()
            NascondiComboGrid()

            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub

            If Not (frmAuto Is Nothing) Then
                ' When frmAuto is visible and holds the focus, the focus moved into it, so nothing
                ' is sent and frmAuto stays open.
                If frmAuto.Visible Then If frmAuto.ContainsFocus Then Exit Sub
            End If

            ' The runtime type name is compared as text, so only an exact ZALLAVEXTextBox hides
            ' frmAuto and a derived type does not.
            If e.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then If Not frmAuto Is Nothing Then frmAuto.Hide()

            Dim parametri As String = trd_T40.prm_098
            Dim txt As String = ""
            ' For controls whose parent is named trd_T40.prm_101, the control itself supplies the
            ' form part: its own name, and its nIstanceID through the NTSUIFORM cast, which throws
            ' into the Catch for any other type.
            If DirectCast(e, Control).Parent.Name = trd_T40.prm_101 Then
                ' Backslashes are doubled before the other replacements, so any backslash those
                ' replacements bring in is not doubled again. Only Chr(13) is replaced, so a
                ' Chr(10) stays in the text.
                parametri = DirectCast(e, Control).Name & trd_T40.prm_066 & DirectCast(e, NTSUIFORM).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_073 & DirectCast(e, Control).Text.Replace("\", "\\").Replace(Chr(13), trd_T40.prm_038).Replace("""", trd_T40.prm_002)
            Else
                Dim strParent As String = ""
                ' A picture box in edit mode sends its image encoded by IS_ImageToString only if
                ' the image changed. Otherwise it sends prm_044, the same value an unchanged text
                ' box sends.
                If TypeOf (e) Is ZALLAVEXPictureBox AndAlso DirectCast(e, ZALLAVEXPictureBox).SOLNONEXEdit Then
                    If DirectCast(e, ZALLAVEXPictureBox).bEditImageChanged Then
                        txt = IS_ImageToString(DirectCast(e, ZALLAVEXPictureBox).Image)
                    Else
                        txt = trd_T40.prm_044
                    End If

                    ' The flag is cleared after reading, so a later focus loss without a new edit
                    ' sends prm_044 instead of the whole image again.
                    DirectCast(e, ZALLAVEXPictureBox).bEditImageChanged = False
                ElseIf TypeOf (e) Is ZALLAVEXRichTextBox Then
                    txt = DirectCast(e, ZALLAVEXRichTextBox).Rtf
                Else
                    ' Any other sender is cast to ZALLAVEXTextBox, and a control of another type
                    ' throws and ends in the Catch.
                    txt = CType(e, ZALLAVEXTextBox).Text
                End If
                MemorizzaControlloFocus(e)
                If TypeOf (e) Is ZALLAVEXTextBox Then
                    ' A pending barcode read is prefixed once to a non-memo box's text, wrapped in
                    ' prm_096 and prm_097. Resetting strKeyDown and bInReadBarcode keeps the next
                    ' focus loss from repeating it. And does not short-circuit, so all three
                    ' conditions are evaluated.
                    If bInReadBarcode And strKeyDown <> "" And DirectCast(e, ZALLAVEXTextBox).bMemo = False Then
                        txt = trd_T40.prm_096 & strKeyDown & trd_T40.prm_097 & txt
                        strKeyDown = ""
                        bInReadBarcode = False
                    End If
                    ' Text equal to strTextEnter is sent as prm_044 rather than in full. The
                    ' comparison uses txt after any barcode prefix has been added.
                    If CType(e, ZALLAVEXTextBox).strTextEnter = txt Then
                        txt = trd_T40.prm_044
                    ElseIf txt <> "" AndAlso CType(e, ZALLAVEXTextBox).SOLNONEXTipo() = "M" AndAlso (CType(e, ZALLAVEXTextBox).nMaxLen = 0 Or CType(e, ZALLAVEXTextBox).nMaxLen > 100) Then
                        MemorizzaTestoMemo(txt)
                    End If
                End If

                ' FindFormFromControl is called once for the form name and again for nIstanceID.
                ' The escaping is the same as in the branch above.
                parametri = FindFormFromControl(e).Name & trd_T40.prm_066 & FindFormFromControl(e).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_073 & txt.Replace("\", "\\").Replace(Chr(13), trd_T40.prm_038).Replace("""", trd_T40.prm_002)
            End If

            Dim r As String = InviaRicevi(parametri)
            ProcessServerMessage(r)
        Catch ex As Exception
            ' A control already detached from any form ends the handler silently; other failures
            ' are shown to the user.
            If FindFormFromControl(DirectCast(e, Control)) Is Nothing Then
                Exit Sub
            End If

            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region "ComboBox"

    ''' <summary>
    ''' Serves both tab controls and combo boxes, sending marker prm_037. An exact
    ''' ZALLAVEXTabControl sends its selected page's name; any other sender must cast to
    ''' ZALLAVEXComboBox and sends its editor text.
    ''' </summary>
    Private Sub Combo_SelectedIndexChanged(ByVal e As System.Object, ByVal m As System.EventArgs)
        Try
            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub
            ' This extra guard drops the change raised when Combo_CaricaVoci puts back the
            ' previous text after a refill.
            If bInRiempimentoCombo = True Then Exit Sub

            Dim parametri As String = trd_T40.prm_098
            Dim txt As String = ""

            If e.GetType().ToString = "SytaVan.ZALLAVEXTabControl" Then
                parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & FindFormFromControl(DirectCast(e, Control)).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_037 & DirectCast(DirectCast(e, ZALLAVEXTabControl).SelectedTabPage, Control).Name
            Else
                parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & FindFormFromControl(DirectCast(e, Control)).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_037 & DirectCast(CType(e, ZALLAVEXComboBox), DevExpress.XtraEditors.TextEdit).Text
            End If


            Dim r As String = InviaRicevi(parametri)
            ProcessServerMessage(r)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' ChiudiMenuToolbar runs before the guards, so an open toolbar menu closes even when the
    ''' change itself is not sent.
    ''' </summary>
    Private Sub Check_CheckedChanged(ByVal e As System.Object, ByVal m As System.EventArgs)
        Try
            ChiudiMenuToolbar()
            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub

            Dim parametri As String = trd_T40.prm_098
            Dim txt As String = ""

            If e.GetType().ToString = "SytaVan.ZALLAVEXCheckBox" Then
                ' Checked is concatenated as a Boolean, so it goes out after marker prm_171 as the
                ' text True or False.
                parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & FindFormFromControl(DirectCast(e, Control)).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_171 & CType(e, ZALLAVEXCheckBox).Checked
            Else
                ' A radio button reports only when it becomes checked. Switching within a group
                ' therefore sends one request, for the newly checked button, and none for the one
                ' that cleared. A sender that is neither an exact ZALLAVEXCheckBox nor a
                ' ZALLAVEXRadioButton fails the cast and reaches the Catch.
                If CType(e, ZALLAVEXRadioButton).Checked Then
                    parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & FindFormFromControl(DirectCast(e, Control)).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_171 & CType(e, ZALLAVEXRadioButton).Checked
                Else
                    Exit Sub
                End If

            End If

            Dim r As String = InviaRicevi(parametri)
            ProcessServerMessage(r)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub Combo_Enter(ByVal e As System.Object, ByVal m As System.EventArgs)
        Try
            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub

            Dim cbx As ZALLAVEXComboBox = CType(e, ZALLAVEXComboBox)
            ' Items are fetched only when the list holds exactly one entry. An empty list, or one
            ' already holding two or more entries, is left as is.
            If cbx.Properties.Items.Count = 1 Then
                Combo_CaricaVoci(e, m)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Requests the item list with marker prm_172 and refills the combo from the reply. The
    ''' previous text is kept when it is among the new items.
    ''' </summary>
    Private Sub Combo_CaricaVoci(ByVal e As System.Object, ByVal m As System.EventArgs)
        Try
            ChiudiMenuToolbar()
            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub

            Dim parametri As String = trd_T40.prm_098
            Dim txt As String = ""
            Dim cmbDataBase As ZALLAVEXComboBox = CType(e, ZALLAVEXComboBox)
            parametri = FindFormFromControl(cmbDataBase).Name & trd_T40.prm_066 & FindFormFromControl(cmbDataBase).nIstanceID.ToString & trd_T40.prm_066 & DirectCast(cmbDataBase, Control).Name & trd_T40.prm_172
            Dim risp As String = InviaRicevi(parametri)
            If risp <> "" Then
                ' The item list starts 11 characters past where prm_170 begins. If prm_170 is
                ' absent, IndexOf returns -1 and the cut starts at index 10.
                risp = risp.Substring(risp.IndexOf(trd_T40.prm_170) + 11)
                ' For example, "|A|B|" splits into "", "A", "B", "". The blank first entry becomes
                ' prm_099, A and B are added, and the final empty entry is skipped, leaving three
                ' items.
                Dim listaCampi As String() = risp.Split("|")
                Dim strTestoPrima As String
                strTestoPrima = DirectCast(cmbDataBase, DevExpress.XtraEditors.TextEdit).Text
                Dim bTestoTrovato As Boolean = False
                cmbDataBase.Properties.Items.Clear()
                For i As Integer = 0 To listaCampi.Length - 1
                    ' Only the first entry is tested after Trim. A later entry made of spaces is
                    ' still added, because the test below compares untrimmed text.
                    If listaCampi(i).Trim() = "" And i = 0 Then listaCampi(i) = trd_T40.prm_099
                    ' An entry equal to prm_068 ends the list, and entries after it are ignored.
                    If listaCampi(i) = trd_T40.prm_068 Then Exit For
                    If listaCampi(i) <> "" Then
                        ' The match ignores case, but the text put back below keeps the spelling
                        ' it had before the refill.
                        If listaCampi(i).ToUpper = strTestoPrima.ToUpper Then bTestoTrovato = True
                        cmbDataBase.Properties.Items.Add(listaCampi(i))
                    End If
                Next
                ' While the flag is set, Combo_SelectedIndexChanged returns, so the restore is not
                ' sent as a user choice. Old text missing from the new items is not set here.
                bInRiempimentoCombo = True
                If bTestoTrovato Then
                    DirectCast(cmbDataBase, DevExpress.XtraEditors.TextEdit).Text = strTestoPrima
                End If
                bInRiempimentoCombo = False
                Application.DoEvents()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region "ListView"

    ''' <summary>
    ''' Asks for a menu for the clicked control and shows it as a new lvMenuPopup, one row per reply
    ''' entry, with icons taken from the cache or the reply. With m set, the popup opens at the
    ''' control's position; with m as Nothing, it opens near the mouse pointer.
    ''' </summary>
    Private Sub Controllo_MouseClick(ByVal e As Object, ByVal m As MouseEventArgs)
        Try
            If bInCreaChild = True Then Exit Sub
            If bSospendiEventi = True Then Exit Sub
            If bInRebindGrid = True Then Exit Sub

            Dim parametri As String = trd_T40.prm_098
            Dim txt As String = ""
            Dim IconSize As Integer = 0
            Dim shownPanel As Control = Nothing
            Dim listIndexExp As String = ""

            ' The old popup's parent is read before ChiudiMenuToolbar runs and before lvMenuPopup
            ' is replaced, so the new popup opens in the same container.
            If Not lvMenuPopup Is Nothing Then shownPanel = lvMenuPopup.Parent
            Dim frm As NTSUIFORM = FindFormFromControl(e)

            ' When the sender's type name contains prm_072, the sender is treated as a ListView
            ' and its first selected item names the request. With no selection, SelectedItems(0)
            ' throws and the message box shows.
            If e.GetType().ToString.IndexOf(trd_T40.prm_072) > -1 Then
                listIndexExp = CType(e, ListView).SelectedItems(0).Name
                parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & frm.nIstanceID.ToString & trd_T40.prm_066 & CType(e, ListView).SelectedItems(0).Name & trd_T40.prm_069
            Else
                parametri = FindFormFromControl(DirectCast(e, Control)).Name & trd_T40.prm_066 & frm.nIstanceID.ToString & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_069
            End If

            ChiudiMenuToolbar()

            Dim risp As String = InviaRicevi(parametri)
            If risp <> "" Then
                ' Entries start 10 characters past where prm_109 begins and are separated by "|".
                risp = risp.Substring(risp.IndexOf(trd_T40.prm_109) + 10)
                Dim listaCampi As String() = risp.Split("|")
                lvMenuPopup = New ListView
                lvMenuPopup.BackColor = pnChild.BackColor
                lvMenuPopup.ForeColor = pnChild.ForeColor
                lvMenuPopup.HideSelection = False
                lvMenuPopup.Name = trd_T40.prm_100
                lvMenuPopup.HeaderStyle = ColumnHeaderStyle.None
                AddHandler lvMenuPopup.MouseMove, AddressOf lvMenuPopup_MouseMove
                AddHandler lvMenuPopup.MouseUp, AddressOf ToolbarMenu_MouseUp
                lvMenuPopup.View = View.Details
                lvMenuPopup.Columns.Add(New ColumnHeader)
                lvMenuPopup.Columns(0).Width = NN(480)
                If bFontGrande Then
                    lvMenuPopup.Font = New Font(lvMenuPopup.Font.Name, Convert.ToSingle(NNFont(14)))
                    IconSize = NN(27)
                Else
                    lvMenuPopup.Font = New Font(lvMenuPopup.Font.Name, Convert.ToSingle(NNFont(12)))
                    IconSize = NN(25)
                End If
                lvMenuPopup.SmallImageList = New ImageList
                lvMenuPopup.SmallImageList.ImageSize = New Size(IconSize, IconSize)

                If Not shownPanel Is Nothing Then
                    lvMenuPopup.Parent = shownPanel
                Else
                    lvMenuPopup.Parent = FindFormFromControl(DirectCast(e, Control))
                End If
                lvMenuPopup.Width = NN(500)
                For i As Integer = 0 To listaCampi.Length - 1
                    If listaCampi(i).Trim() <> "" Then
                        ' Each entry holds a name, a text and a tag separated by "§", with an
                        ' optional fourth field naming the icon. An entry with fewer than three
                        ' fields throws and ends the handler in the Catch.
                        Dim fields As String() = listaCampi(i).Split("§")
                        ' An entry whose text equals prm_155 ends the list; it and the entries
                        ' after it get no row.
                        If fields(1) = trd_T40.prm_155 Then Exit For
                        Dim lvis As New ListViewItem
                        lvis.Font = lvMenuPopup.Font
                        lvis.Name = fields(0)
                        lvis.Text = fields(1)
                        lvis.Tag = fields(2)
                        If fields(2) = trd_T40.prm_058 Then lvis.ForeColor = Color.Blue
                        If fields.Length > 3 Then
                            If fields(3).Trim() <> "" Then
                                ' Icons are keyed by name in SmallImageList, so a name repeated
                                ' within one popup is fetched and loaded once.
                                If Not lvMenuPopup.SmallImageList.Images.ContainsKey(fields(3)) Then
                                    Dim img As Image = Nothing
                                    Dim strFileIcona As String = PercorsoIcona(fields(3))
                                    ' A missing cache file is requested with marker prm_156 and
                                    ' the item name, using the same list-item or control name as
                                    ' the first request. When PercorsoIcona returns Nothing, both
                                    ' the download and the load are skipped.
                                    If strFileIcona IsNot Nothing AndAlso Not IO.File.Exists(strFileIcona) Then
                                        If e.GetType().ToString.IndexOf(trd_T40.prm_072) > -1 Then
                                            parametri = frm.Name & trd_T40.prm_066 & frm.nIstanceID & trd_T40.prm_066 & listIndexExp & trd_T40.prm_156 & fields(0)
                                        Else
                                            parametri = frm.Name & trd_T40.prm_066 & frm.nIstanceID & trd_T40.prm_066 & DirectCast(e, Control).Name & trd_T40.prm_156 & fields(0)
                                        End If
                                        risp = InviaRicevi(parametri)
                                        ' Image data starts 12 characters past where prm_161
                                        ' begins. A reply without prm_161 leaves img as Nothing,
                                        ' so nothing is saved.
                                        If risp.Contains(trd_T40.prm_161) Then img = IS_StringToImage(risp.Substring(risp.IndexOf(trd_T40.prm_161) + 12))

                                        If Not img Is Nothing Then
                                            ' The copy is saved as PNG at the cache path. A failed
                                            ' save is ignored and leaves the file missing, so the
                                            ' next popup requests it again.
                                            Dim intBitmap As New Bitmap(img)
                                            Try
                                                intBitmap.Save(strFileIcona, Imaging.ImageFormat.Png)
                                            Catch ex As Exception
                                            End Try
                                            intBitmap.Dispose()
                                            intBitmap = Nothing
                                        End If

                                    End If

                                    Try
                                        If strFileIcona IsNot Nothing Then
                                            Dim info As New IO.FileInfo(strFileIcona)
                                            ' The access time is refreshed only when it is older
                                            ' than a day, so a file in daily use is written at
                                            ' most once per day.
                                            If info.LastAccessTime < Date.Now.AddDays(-1) Then
                                                info.LastAccessTime = Date.Now
                                            End If
                                            ' Image.FromFile keeps the file open while the image
                                            ' lives, so the list gets a copy and the loaded image
                                            ' is disposed, leaving the cached file free. Load or
                                            ' add failures are ignored and the item shows no
                                            ' picture.
                                            img = Image.FromFile(strFileIcona)
                                            lvMenuPopup.SmallImageList.Images.Add(fields(3), New Bitmap(img))
                                            img.Dispose()
                                        End If
                                    Catch
                                    End Try
                                End If
                                lvis.ImageKey = fields(3)
                            End If

                        End If
                        lvMenuPopup.Items.Add(lvis)
                    End If
                Next
                ' Height is one IconSize per split entry plus one, capped at pnChild's height; 6
                ' entries with an IconSize of 25 give 175. Blank entries and those after the end
                ' marker are counted too.
                If pnChild.Height < (listaCampi.Length + 1) * IconSize Then
                    lvMenuPopup.Height = pnChild.Height
                Else
                    lvMenuPopup.Height = (listaCampi.Length + 1) * IconSize
                End If
                ' With m set, the popup takes the sender's Left and Top, each clamped to no less
                ' than 0.
                If Not m Is Nothing Then
                    lvMenuPopup.Left = CType(e, Control).Left
                    If lvMenuPopup.Left < 0 Then lvMenuPopup.Left = 0
                    lvMenuPopup.Top = CType(e, Control).Top
                    If lvMenuPopup.Top < 0 Then lvMenuPopup.Top = 0
                Else
                    Dim altezza_media As Integer = CType(lvMenuPopup.Height / 2, Integer)
                    ' Pointer coordinates are made relative to the form, and X also discounts
                    ' pnLeft's width.
                    Dim cur_Y As Integer = Cursor.Position.Y - Me.Top
                    Dim cur_X As Integer = Cursor.Position.X - Me.Left - pnLeft.Width
                    ' By default the popup opens NN(100) above the pointer. If it would pass the
                    ' form's bottom, it moves up to end NN(100) below the pointer, or to 0 when
                    ' the test against Height + NN(100) finds no room. With NN(100) at 100, a form
                    ' 800 high, a popup 300 high and cur_Y 700: 700 + 200 > 800 and 700 - 400 =
                    ' 300, so Top = 500.
                    If cur_Y + (lvMenuPopup.Height - NN(100)) > Me.Height Then
                        '* Cursore + Altezza Lista > Altezza Maxform
                        If cur_Y - (lvMenuPopup.Height + NN(100)) < 0 Then
                            lvMenuPopup.Top = 0
                        Else
                            lvMenuPopup.Top = cur_Y - (lvMenuPopup.Height - NN(100))
                        End If
                    Else

                        lvMenuPopup.Top = cur_Y - NN(100)
                    End If
                    ' The same choice is made horizontally with NN(20). Left is normally cur_X -
                    ' NN(20). When the popup would pass the right edge it becomes cur_X - (Width -
                    ' NN(20)), or 0 when there is no room to the left.
                    If cur_X + (lvMenuPopup.Width - NN(20)) > Me.Width Then
                        If cur_X - (lvMenuPopup.Width + NN(20)) < 0 Then
                            lvMenuPopup.Left = 0
                        Else
                            lvMenuPopup.Left = cur_X - (lvMenuPopup.Width - NN(20))
                        End If
                    Else
                        lvMenuPopup.Left = cur_X - NN(20)

                    End If
                End If


                ' Puts the popup above its sibling controls in the chosen container.
                lvMenuPopup.BringToFront()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Maps an icon name to its cache file under the application folder, built from StartupPath,
    ''' prm_104, the name and prm_191. Returns Nothing when the path cannot be built or falls
    ''' outside the folder of the same path with no name.
    ''' </summary>
    Private Function PercorsoIcona(ByVal nome As String) As String
        Try
            Dim cartella As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(Application.StartupPath & trd_T40.prm_104 & trd_T40.prm_191))
            Dim percorso As String = IO.Path.GetFullPath(Application.StartupPath & trd_T40.prm_104 & nome & trd_T40.prm_191)
            If cartella Is Nothing Then Return Nothing
            ' The prefix ends with a separator, so a sibling folder whose name merely starts with
            ' the same text fails; case is ignored. A name resolving outside cartella, for
            ' instance through .. segments, gets Nothing.
            If Not percorso.StartsWith(cartella.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return percorso
        Catch
            Return Nothing
        End Try
    End Function

#Region "Evidenzia Voce ListView"

    ''' <summary>
    ''' Highlights the row under the pointer and clears the highlight from the others. Rows are
    ''' matched only by their vertical Bounds, and a row's color is assigned only when it differs
    ''' from the target.
    ''' </summary>
    Private Sub lvMenuPopup_MouseMove(ByVal e As System.Object, ByVal m As System.EventArgs)

        Dim Lst As System.Windows.Forms.ListView = CType(e, ListView)
        Dim Positon As Point
        Dim i As Integer
        Positon = Lst.PointToClient(Cursor.Position)

        For i = 0 To Lst.Items.Count - 1
            If Lst.Items(i).Bounds.Top <= Positon.Y And Lst.Items(i).Bounds.Bottom >= Positon.Y Then

                If Lst.Items(i).BackColor = Nothing OrElse Lst.Items(i).BackColor <> Color.FromKnownColor(KnownColor.Highlight) Then
                    Lst.Items(i).BackColor = Color.FromKnownColor(KnownColor.Highlight)
                End If
            Else

                If Lst.Items(i).BackColor = Color.FromKnownColor(KnownColor.Highlight) Then
                    ' Nothing converts to Color.Empty, so the row falls back to the list's own
                    ' background.
                    Lst.Items(i).BackColor = Nothing
                End If
            End If
        Next i
    End Sub

#End Region
#End Region

#End Region

End Class
