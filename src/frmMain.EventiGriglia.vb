' Handles clicks on the main form's popup menu, grid cell changes, a list shown as a drop-down for
' grid columns, and keys on the grid's ButtonEdit and MemoEdit editors. Most handlers build a text
' command from the owning form's Name, its nIstanceID and a control name joined by translated
' separators, send it with InviaRicevi and pass the reply to ProcessServerMessage; the column
' drop-down instead parses its reply itself. The flags bInCreaChild, bSospendiEventi and
' bInRebindGrid make the grid handlers return at once while they are set. bInAttivaNuovaRiga stops
' CTRL_ColAttivaNuovaRiga from running inside itself, and bKeyDownGestito carries "key already
' used" from KeyDown to the KeyUp that follows. The popups lvMenuPopup and lvComboGrid live in
' form fields and are torn down only by ChiudiMenuToolbar and NascondiComboGrid.
Imports DevExpress.XtraBars
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraTab
Imports SytaVan.CLN__STD
Imports SytaVan.CLS_MENU
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports SytaVan.CLS_WORKFLOW

Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>
    ''' True only while CTRL_ColAttivaNuovaRiga is between its guard and its Finally, so any call
    ''' made during that time returns at once.
    ''' </summary>
    Private bInAttivaNuovaRiga As Boolean
    ''' <summary>
    ''' Set by GridButtonEdit_KeyDown only when Down, Up or Enter was used by the visible frmAuto;
    ''' GridButtonEdit_KeyUp clears it and skips its own work for that key.
    ''' </summary>
    Private bKeyDownGestito As Boolean
    ''' <summary>
    ''' Minimum text length before KeyUp calls mEventTextBoxEnter.
    ''' </summary>
    Private nMinLenAutocomplete As Integer = 2

    ''' <summary>
    ''' The selected item's Name is read into the command before ChiudiMenuToolbar clears and
    ''' disposes the list, so the list is already gone when ProcessServerMessage handles the reply.
    ''' </summary>
    Private Sub ToolbarMenu_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs)
        '************************************************************************
        '*** GESTIONE MENU INVIO
        '***
        '*** Invio del PULSANTE selezionato
        '************************************************************************
        Try

            ' A release that leaves no item selected does nothing; reading SelectedItems(0) would
            ' throw otherwise.
            If CType(sender, ListView).SelectedItems.Count = 0 Then Exit Sub

            ' An item whose Tag matches this message opens a submenu: Controllo_MouseClick asks the
            ' server for it and reopens the popup; any other item is sent as the choice.
            If CType(sender, ListView).SelectedItems(0).Tag.ToString = SOLNONEXCore.mdl_Language.TranslateMSG(28898) Then
                Controllo_MouseClick(sender, Nothing)
            Else
                Dim strCmd As String = SOLNONEXCore.mdl_Language.TranslateMSG(14782)

                Dim lstrRisposta As String = ""
                ' Command layout: form Name, separator, nIstanceID, separator, selected item's
                ' Name, closing code.
                strCmd = FindFormFromControl(CType(sender, Control)).Name & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & FindFormFromControl(CType(sender, Control)).nIstanceID.ToString() & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & CType(sender, ListView).SelectedItems(0).Name & SOLNONEXCore.mdl_Language.TranslateMSG(15086)

                ChiudiMenuToolbar()

                '*** Invio MESSAGGIO
                lstrRisposta = InviaRicevi(strCmd)
                '*** Verifica la risposta ricevuta
                ProcessServerMessage(lstrRisposta)

            End If

        Catch Excp As Exception
            ' Any exception, such as a sender that is not a ListView, is shown in a message box
            ' titled TTLMSG instead of leaving the event handler.
            Call System.Windows.Forms.MessageBox.Show(Me, Excp.ToString, TTLMSG, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Can be called at any time: with no popup open it only checks the field and returns.
    ''' </summary>
    Public Sub ChiudiMenuToolbar()
        ' Mono leaves the focus on a removed control, which then takes no keys: it is passed on
        ' first, as .NET does on removal (the next control's Enter may close the list already).
        If lvMenuPopup IsNot Nothing AndAlso lvMenuPopup.Focused Then SelectNextControl(lvMenuPopup, True, True, True, True)
        ' A later call stops here because the field is set to Nothing at the end.
        If lvMenuPopup Is Nothing Then Exit Sub

        lvMenuPopup.Items.Clear()
        ' The list is first detached from its parent, then unhooked, then disposed.
        lvMenuPopup.Parent = Nothing

        ' Both handlers are removed so the disposed list keeps no delegates pointing at this form.
        RemoveHandler lvMenuPopup.MouseMove, AddressOf lvMenuPopup_MouseMove
        RemoveHandler lvMenuPopup.MouseUp, AddressOf ToolbarMenu_MouseUp

        lvMenuPopup.Dispose()
        ' Other code tests this field for Nothing to know whether a popup is open.
        lvMenuPopup = Nothing

    End Sub

    ''' <summary>
    ''' Sends the edited value of one cell to the server, naming form, instance, grid control, row
    ''' handle and column. A change that comes while frmAuto is visible and focused is not sent, and
    ''' a barcode read in progress adds the collected keys in front of the value.
    ''' </summary>
    Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Cambio valore cella
        '************************************************************************

        Try

            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub

            Dim lstrCmd As String = SOLNONEXCore.mdl_Language.TranslateMSG(14782)
            Dim lstrRisposta As String = ""


            ' Each of the three checks must hold; a hidden or unfocused frmAuto lets the change
            ' through.
            If frmAuto IsNot Nothing Then
                If frmAuto.Visible Then
                    If frmAuto.ContainsFocus Then
                        Exit Sub
                    End If
                End If
            End If

            Dim lstrValueToSend As String = ""
            Dim lstrEditValue As String = ""

            ' CType leaves Nothing as Nothing, so a cleared cell gives no edit value here.
            lstrEditValue = CType(e.Value, String)

            ' With an editor open its EditValue replaces e.Value, except in columns of the type
            ' code tested below and when frmAuto reports bSelezionato, where e.Value stays.
            If CType(sender, ZALLAVEXGridView).ActiveEditor IsNot Nothing Then

                If CType(e.Column, ZALLAVEXGridColumn).SOLNONEXTipoColonna <> SOLNONEXCore.mdl_Language.TranslateMSG(8720) Then

                    If Not (frmAuto IsNot Nothing AndAlso frmAuto.bSelezionato) Then
                        lstrEditValue = CType(CType(sender, ZALLAVEXGridView).ActiveEditor.EditValue, String)
                    End If

                End If

            End If

            ' Barcode case, e.g. strKeyDown "ABC" and edit value "X" give TranslateMSG(28468) &
            ' "ABC" & TranslateMSG(28496) & "X"; both barcode fields are then reset so the next
            ' change is sent plain.
            If bInReadBarcode = True AndAlso strKeyDown <> "" AndAlso e.Column IsNot Nothing AndAlso CType(e.Column, ZALLAVEXGridColumn).SOLNONEXTipoColonna <> SOLNONEXCore.mdl_Language.TranslateMSG(6336) Then   'Lettura Barcode
                lstrValueToSend = SOLNONEXCore.mdl_Language.TranslateMSG(28468) & strKeyDown & SOLNONEXCore.mdl_Language.TranslateMSG(28496) & lstrEditValue
                strKeyDown = ""
                bInReadBarcode = False
            Else
                ' A Nothing value leaves lstrValueToSend empty; the command is still sent, ending
                ' with the separator.
                If e.Value IsNot Nothing Then
                    lstrValueToSend = lstrEditValue
                End If
            End If

            Dim bAllowCheckLenght As Boolean = True

            If lstrValueToSend <> "" Then
                ' Contains is a substring match against the listed type codes. Only non-empty
                ' values in columns with nMaxLen 0 or over 100 reach MemorizzaTestoMemo.
                If SOLNONEXCore.mdl_Language.TranslateMSG(28964).Contains(CType(e.Column, ZALLAVEXGridColumn).SOLNONEXTipoColonna) Then
                    If CType(e.Column, ZALLAVEXGridColumn).nMaxLen = 0 Or CType(e.Column, ZALLAVEXGridColumn).nMaxLen > 100 Then
                        MemorizzaTestoMemo(lstrValueToSend)
                    End If
                End If
            End If

            ' The row part comes from GriRowHandle on the same view, so a negative handle is sent
            ' as it is.
            lstrCmd = FindFormFromControl(CType(CType(sender, ZALLAVEXGridView).GridControl, DevExpress.XtraGrid.GridControl)).Name & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & FindFormFromControl(CType(CType(sender, ZALLAVEXGridView).GridControl, DevExpress.XtraGrid.GridControl)).nIstanceID.ToString() & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & CType(CType(sender, ZALLAVEXGridView).GridControl, Control).Name & SOLNONEXCore.mdl_Language.TranslateMSG(28972) & CStr(GriRowHandle(CType(sender, ZALLAVEXGridView), False, 0)) & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & e.Column.Name & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & lstrValueToSend


            '*** Invio MESSAGGIO
            lstrRisposta = InviaRicevi(lstrCmd)
            '*** Verifica la risposta ricevuta
            ProcessServerMessage(lstrRisposta)

        Catch Excp As Exception
            Call System.Windows.Forms.MessageBox.Show(Me, Excp.ToString, TTLMSG, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' Works as a toggle: with a list already open it only closes it. Otherwise it asks the server
    ''' for the focused column's items and shows them in a one-column ListView under the sender,
    ''' widened, height-capped and moved above the cell when it would run off the bottom of the
    ''' form.
    ''' </summary>
    Public Sub CTRL_ColComboBoxGetItem(ByVal sender As Object, ByVal e As System.EventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Visualizza una listView che simula una combo da discesa
        '************************************************************************
        Try

            If lvComboGrid IsNot Nothing Then
                NascondiComboGrid()
                Exit Sub
            End If

            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub

            Dim strCmd As String = SOLNONEXCore.mdl_Language.TranslateMSG(14782)
            Dim strRisposta As String = ""
            ' The cursor position is saved here and put back after the list is placed on the form.
            Dim oMousePos As System.Drawing.Point = System.Windows.Forms.Cursor.Position

            ' The sender's Parent must be a ZALLAVEXGrid; any other parent throws and ends in the
            ' Catch.
            Dim oGrid As ZALLAVEXGrid = CType(CType(sender, System.Windows.Forms.Control).Parent, ZALLAVEXGrid)

            strCmd = FindFormFromControl(oGrid).Name & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & FindFormFromControl(oGrid).nIstanceID.ToString() & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & oGrid.Name & SOLNONEXCore.mdl_Language.TranslateMSG(29012) & oGrid.oView.FocusedColumn.Name
            strRisposta = InviaRicevi(strCmd)

            ' An empty reply opens no list and leaves lvComboGrid Nothing.
            If strRisposta <> "" Then
                ' The items start 11 characters after the first occurrence of the marker; with no
                ' marker IndexOf gives -1 and the cut starts at index 10.
                strRisposta = strRisposta.Substring(strRisposta.IndexOf(SOLNONEXCore.mdl_Language.TranslateMSG(28754)) + 11)

                ' Items are split on "|", e.g. "A|B|C" gives three items; an empty piece becomes
                ' an empty row.
                Dim ArrVoci() As String = strRisposta.Split("|"c)

                lvComboGrid = New ListView
                lvComboGrid.HeaderStyle = ColumnHeaderStyle.None
                lvComboGrid.Columns.Add("")
                lvComboGrid.View = System.Windows.Forms.View.Details
                lvComboGrid.SmallImageList = New System.Windows.Forms.ImageList
                lvComboGrid.Tag = oGrid
                lvComboGrid.Name = SOLNONEXCore.mdl_Language.TranslateMSG(28870)

                Dim ctl As Control

                ' An item ending with the terminator code is added without its last five
                ' characters and ends the list; pieces after it are dropped.
                For I As Integer = 0 To ArrVoci.Length - 1
                    If ArrVoci(I).EndsWith(SOLNONEXCore.mdl_Language.TranslateMSG(28780)) Then
                        lvComboGrid.Items.Add(ArrVoci(I).Substring(0, ArrVoci(I).Length - 5))
                        Exit For
                    Else
                        lvComboGrid.Items.Add(ArrVoci(I))
                    End If
                Next

                lvComboGrid.Text = CType(sender, Control).Text
                ' The first position is relative to the sender's parent; the loop then adds
                ' offsets of ancestors.
                lvComboGrid.Top = CType(sender, Control).Top + CType(sender, Control).Height
                lvComboGrid.Left = CType(sender, Control).Left

                ctl = (CType(sender, Control).Parent)
                ' The loop adds each ancestor's offset until it reaches one whose parent has this
                ' form's Name, and that last one is not added. Example: sender at Top 20, Height
                ' 20, in a grid at Top 100 placed in a panel that sits on the form gives Top 140.
                Do While ctl.Parent.Name <> MyBase.Name
                    lvComboGrid.Top += ctl.Top
                    lvComboGrid.Left += ctl.Left
                    ctl = ctl.Parent
                Loop

                lvComboGrid.Width = (CType(sender, Control).Width)
                lvComboGrid.Scrollable = False

                ' Only widens, never narrows, and stops at the primary screen's working area: Left
                ' 900, preferred width 300, screen width 1024 gives width 124.
                If lvComboGrid.PreferredSize.Width > lvComboGrid.Width Then
                    Dim nWidth As Integer = lvComboGrid.PreferredSize.Width
                    If lvComboGrid.Left + nWidth > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width Then
                        nWidth = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - lvComboGrid.Left
                    End If
                    lvComboGrid.Width = nWidth
                End If

                lvComboGrid.Font = New System.Drawing.Font(lvComboGrid.Font.Name, 10)
                lvComboGrid.SmallImageList.ImageSize = New System.Drawing.Size(1, 12)

                lvComboGrid.Columns(0).Width = lvComboGrid.Width

                ' Each item counts 18 plus one extra row: 10 items give 198 with no scrolling, 11
                ' give 216, so the list scrolls and the value 200 is used instead.
                If (ArrVoci.Length + 1) * 18 > 200 Then
                    lvComboGrid.Scrollable = True
                    lvComboGrid.Height = NN(200)
                Else
                    lvComboGrid.Height = NN((ArrVoci.Length + 1) * 18)
                End If

                ' Parenting to the form comes before the overflow test, which uses the form's
                ' ClientSize.
                lvComboGrid.Parent = Me

                ' Flipped when the bottom plus 40 passes the client height: the list moves up by
                ' its own height plus the sender's height, so it ends just above the cell.
                If lvComboGrid.Top + lvComboGrid.Height + 40 > Me.ClientSize.Height Then
                    lvComboGrid.Top = lvComboGrid.Top - (lvComboGrid.Height) - (CType(sender, Control).Height)
                End If

                System.Windows.Forms.Cursor.Position = oMousePos
                ' This is the only handler attached here; NascondiComboGrid removes it again.
                AddHandler lvComboGrid.SelectedIndexChanged, AddressOf ComboGrid_SelectedIndexChanged

                lvComboGrid.BringToFront()
                lvComboGrid.Focus()
            End If

        Catch Excp As Exception
            Call System.Windows.Forms.MessageBox.Show(Me, Excp.ToString, TTLMSG, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when no list is open; otherwise unhooks, releases the grid held in Tag,
    ''' disposes and clears the field.
    ''' </summary>
    Public Sub NascondiComboGrid()
        If lvComboGrid Is Nothing Then Exit Sub
        RemoveHandler lvComboGrid.SelectedIndexChanged, AddressOf ComboGrid_SelectedIndexChanged
        lvComboGrid.Tag = Nothing

        lvComboGrid.Dispose()
        lvComboGrid = Nothing

    End Sub

    ''' <summary>
    ''' Writes the chosen text into the focused cell of the grid stored in the list's Tag, then
    ''' closes the list and focuses the grid view. If several items are selected the last one wins;
    ''' with none selected the empty string is written.
    ''' </summary>
    Private Sub ComboGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Imposta nella cella il valore scelto dalla combo
        '************************************************************************

        Dim oGrid As ZALLAVEXGrid = Nothing
        Dim oListView As ListView = CType(sender, ListView)
        Dim strValue As String = ""
        ' oLVTemp receives a copy of every item text, and its Tag holds the grid.
        Dim oLVTemp As New ListView

        For Each oLvItem As ListViewItem In oListView.Items
            If oLvItem.Selected Then
                strValue = oLvItem.Text
            End If
            oLVTemp.Items.Add(oLvItem.Text)
        Next
        ' The grid is held in oLVTemp.Tag so it stays reachable even if lvComboGrid is cleared
        ' before the value is written.
        oLVTemp.Tag = CType(lvComboGrid.Tag, ZALLAVEXGrid)

        ' A negative row handle is the new-item row. It is activated first, with e as Nothing so
        ' no editor is opened. mEventGridViewFocusedRowChanged is detached meanwhile so the focus
        ' move doesn't reach it.
        If GriRowHandle(CType(oListView.Tag, ZALLAVEXGrid).oView, False, 0) < 0 Then
            RemoveHandler CType(CType(lvComboGrid.Tag, ZALLAVEXGrid).oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedRowChanged, AddressOf mEventGridViewFocusedRowChanged
            CTRL_ColAttivaNuovaRiga(CType(oListView.Tag, ZALLAVEXGrid), Nothing)
            AddHandler CType(CType(oLVTemp.Tag, ZALLAVEXGrid).oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedRowChanged, AddressOf mEventGridViewFocusedRowChanged
        End If
        ' The grid is taken from oLVTemp after the optional new-row step.
        oGrid = CType(oLVTemp.Tag, ZALLAVEXGrid)

        ' SetFocusedValue writes to the focused row and column, which after the new-row step is
        ' the new data row.
        CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).SetFocusedValue(strValue)

        oLVTemp = Nothing
        strValue = ""
        ' The list is closed only after the value is written, because the grid came from its Tag.
        NascondiComboGrid()

        If Not oGrid Is Nothing Then
            CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.BaseView).Focus()
            oGrid = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Tells the server that editing began on the new-item row, then replays the first change into
    ''' the fresh editor. It is called either from an editor's Changing event, where the sender's
    ''' Parent is the grid, or directly with the grid and e as Nothing; when the focused row already
    ''' has a handle of 0 or more it returns without sending.
    ''' </summary>
    Public Sub CTRL_ColAttivaNuovaRiga(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Attivare la nuova riga
        '************************************************************************

        If Me.bInAttivaNuovaRiga Then Exit Sub

        If bInCreaChild Then Exit Sub
        If bSospendiEventi Then Exit Sub
        If bInRebindGrid Then Exit Sub

        Dim strCmd As String = SOLNONEXCore.mdl_Language.TranslateMSG(14782)
        Dim strRisposta As String = ""
        Dim oCurrentColumn As ZALLAVEXGridColumn = Nothing
        Dim oGrid As ZALLAVEXGrid = Nothing

        ' The e argument decides how the grid is found, so a direct call must pass the grid
        ' itself.
        If e Is Nothing Then
            oGrid = CType(sender, ZALLAVEXGrid)
        Else
            oGrid = CType(CType(sender, System.Windows.Forms.Control).Parent, ZALLAVEXGrid)
        End If

        If GriRowHandle(oGrid.oView, False, 0) >= 0 Then Exit Sub

        Me.bInAttivaNuovaRiga = True
        ' Cleared in Finally also when the round trip, the reply or the editor update throws, so
        ' that later new rows are still announced.
        Try

            ' The column is captured before the round trip so it can be focused again if the reply
            ' moved focus.
            oCurrentColumn = CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn, ZALLAVEXGridColumn)

            strCmd = FindFormFromControl(oGrid).Name & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & FindFormFromControl(oGrid).nIstanceID.ToString() & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & oGrid.Name & SOLNONEXCore.mdl_Language.TranslateMSG(29052)

            '*** Invio MESSAGGIO
            strRisposta = InviaRicevi(strCmd)
            '*** Verifica la risposta ricevuta
            ProcessServerMessage(strRisposta)

            ' A direct call has no pending value to replay and ends after the reply; Finally would
            ' also clear the flag.
            If e Is Nothing Then
                Me.bInAttivaNuovaRiga = False
                Exit Sub
            End If

            ' The editor's type name is then compared as a string to pick how NewValue is placed.
            oGrid.oView.VisualizzaEditor(SOLNONEXCore.mdl_Language.TranslateMSG(9358))

            If CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor IsNot Nothing Then

                If CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor.GetType().ToString() = SOLNONEXCore.mdl_Language.TranslateMSG(3126) Then

                    If oCurrentColumn IsNot Nothing Then
                        If CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn.Name <> oCurrentColumn.Name Then
                            'Brutto Fisso Errore "Ripristina Valori Lavoro Precedenti (GUI Browser)"
                            CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn = oCurrentColumn
                            oGrid.oView.VisualizzaEditor(SOLNONEXCore.mdl_Language.TranslateMSG(9358))

                        End If
                    End If

                    ' Text and caret are set together so typing goes on after the first key:
                    ' NewValue "7" gives Text "7" and SelectionStart 1.
                    CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.ButtonEdit).Text = e.NewValue.ToString()
                    CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.ButtonEdit).SelectionStart = CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.TextEdit).Text.Length

                    ' bInReadBarcode is left False, so Grid_CellValueChanged will not use this
                    ' strKeyDown until a barcode read sets that flag again.
                    strKeyDown = e.NewValue.ToString() & SOLNONEXCore.mdl_Language.TranslateMSG(14874)
                    bInReadBarcode = False

                ElseIf CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor.GetType().ToString() = SOLNONEXCore.mdl_Language.TranslateMSG(29080) Then 'CheckEdit

                    ' Checked only when NewValue's text equals the translated code exactly; any
                    ' other value unchecks.
                    CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.CheckEdit).Checked = IIf(e.NewValue.ToString() = SOLNONEXCore.mdl_Language.TranslateMSG(6330), True, False)

                ElseIf CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor.GetType().ToString() = SOLNONEXCore.mdl_Language.TranslateMSG(8726) Then 'MemoEdit

                    ' Same handling as the ButtonEdit case but strKeyDown is not touched.
                    CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.MemoEdit).Text = e.NewValue.ToString()
                    CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.MemoEdit).SelectionStart = CType(CType(oGrid.oView, DevExpress.XtraGrid.Views.Base.ColumnView).ActiveEditor, DevExpress.XtraEditors.MemoEdit).Text.Length

                End If

            End If

        Finally
            Me.bInAttivaNuovaRiga = False
        End Try

    End Sub

    ''' <summary>
    ''' The casts require the sender's Parent to be a ZALLAVEXGrid with a ZALLAVEXGridColumn
    ''' focused; otherwise they throw, and this handler has no Catch.
    ''' </summary>
    Private Sub GridButtonEdit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Click sul ButtonEdit della griglia
        '************************************************************************

        If CType(CType(CType(CType(sender, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid).oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn, ZALLAVEXGridColumn).SOLNONEXSmartArt = -1 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Name is overwritten on each button press, and GridButtonEdit_KeyUp sets it again to the bare
    ''' column name, so its value depends on which of the two ran last.
    ''' </summary>
    Private Sub GridButtonEdit_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Click sul pulsante del ButtonEdit della griglia
        '************************************************************************
        Dim objButtonEdit As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
        ' The name is set to the prefix plus the focused column before frmMain_MouseUP runs, and
        ' frmMain_MouseUP gets a synthetic single left click at (0,0).
        objButtonEdit.Name = SOLNONEXCore.mdl_Language.TranslateMSG(28552) & CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn.Name

        ' The arguments are button Left, one click, X 0, Y 0 and wheel delta 0.
        frmMain_MouseUP(sender, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))

    End Sub

    ''' <summary>
    ''' Plain Down, Up and Enter go to the owning frmMain's frmAuto while it is visible, and each
    ''' sets bKeyDownGestito. Up and PageUp are also swallowed when the value differs from
    ''' OldEditValue. The grid's form must be a frmMain, or the casts throw.
    ''' </summary>
    Private Sub GridButtonEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Automatica richiesta attiva auto (  frecce su e giù per spostarsi sulla griglia ) 
        '************************************************************************

        Dim objButtonEdit As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
        ' Keys arriving while the editor holds no focus are left alone.
        If objButtonEdit.ContainsFocus = False Then Exit Sub

        If (e.KeyCode = System.Windows.Forms.Keys.Down) And (e.Alt = False) And (e.Control = False) And (e.Shift = False) Then
            ' While the owning frmMain's frmAuto exists and is shown, plain Down and Up move the
            ' autocomplete selection instead of the grid row.
            If CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto IsNot Nothing AndAlso CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto.Visible = True Then
                CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).AutocompletaSpostaGiu()
                e.Handled = True
                Me.bKeyDownGestito = True
                Exit Sub
            End If
        End If

        If (e.KeyCode = System.Windows.Forms.Keys.Up) And (e.Alt = False) And (e.Control = False) And (e.Shift = False) Then
            If CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto IsNot Nothing AndAlso CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto.Visible = True Then
                CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).AutocompletaSpostaSu()
                e.Handled = True
                Me.bKeyDownGestito = True
                Exit Sub
            End If
        End If

        ' Enter copies frmAuto's current value into the editor; if GetCurrentValue throws the text
        ' stays as it was, and frmAuto is hidden either way.
        If (e.KeyCode = System.Windows.Forms.Keys.Enter) And (e.Alt = False) And (e.Control = False) And (e.Shift = False) Then
            If CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto IsNot Nothing AndAlso CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto.Visible = True Then
                Try
                    CType(sender, DevExpress.XtraEditors.ButtonEdit).Text = CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto.GetCurrentValue()
                Catch ex As Exception
                End Try
                If CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm() IsNot Nothing Then
                    CType(CType(objButtonEdit.Parent, ZALLAVEXGrid).FindForm(), frmMain).frmAuto.Hide()
                End If

                e.Handled = True
                '    'NO ENTER!!!

                Me.bKeyDownGestito = True
                ' Moves to the next column only when the text is not blank, so Enter on an empty
                ' value stays in the cell.
                If CType(sender, DevExpress.XtraEditors.ButtonEdit).Text.Trim <> "" Then CType(objButtonEdit.Parent, ZALLAVEXGrid).oView.SOLNONEXMoveNextColunn()

                Exit Sub
            End If
        End If

        ' Also catches Up with modifiers and Up with frmAuto hidden. A Nothing EditValue lets the
        ' key through; "12" against an OldEditValue of "1" marks it handled.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.PageUp Then
            If CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue IsNot Nothing Then
                If CType(sender, DevExpress.XtraEditors.ButtonEdit).EditValue.Equals(CType(sender, DevExpress.XtraEditors.ButtonEdit).OldEditValue) = False Then
                    '*** Inibizione tastiera con bloccaggio pulsante
                    e.Handled = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks for autocomplete suggestions through mEventTextBoxEnter after a key that changes text,
    ''' once the text reaches nMinLenAutocomplete characters.
    ''' </summary>
    Private Sub GridButtonEdit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Rilascio tasto sul ButtonEdit della griglia
        '************************************************************************

        If bKeyDownGestito = True Then
            bKeyDownGestito = False
            Exit Sub
        End If

        Dim ctrlMe As DevExpress.XtraEditors.ButtonEdit = CType(sender, DevExpress.XtraEditors.ButtonEdit)
        If ctrlMe.ContainsFocus = False Then Exit Sub

        ' Name is reset to the focused column's Name before mEventTextBoxEnter is called.
        ctrlMe.Name = CType(CType(ctrlMe.Parent, ZALLAVEXGrid).oView, DevExpress.XtraGrid.Views.Base.ColumnView).FocusedColumn.Name

        ' With nMinLenAutocomplete at 2, "A" stops here and "AB" goes on.
        If Not (ctrlMe.Text.Length < nMinLenAutocomplete) Then
            ' Enter and Backspace pass; other codes below Select (Tab, Space, Escape, arrows,
            ' paging) and F1 to F11 (above Divide, below F12) do not. Neither do keys with Ctrl,
            ' Alt or Shift. For example, "A" (65) calls mEventTextBoxEnter once the length is reached;
            ' Down (40) does not.
            If ((e.KeyData <> System.Windows.Forms.Keys.Enter) And (e.KeyData <> System.Windows.Forms.Keys.Back) And (e.KeyData < System.Windows.Forms.Keys.Select)) Or ((e.KeyData > System.Windows.Forms.Keys.Divide) And (e.KeyData < System.Windows.Forms.Keys.F12)) Or (e.Control = True) Or (e.Alt = True) Or (e.Shift = True) Then
                Exit Sub
            End If

            ' mEventTextBoxEnter gets the editor as sender and no event arguments.
            Call mEventTextBoxEnter(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Every KeyPress is marked handled while the text, ignoring leading spaces and case, starts
    ''' with either of the two translated codes.
    ''' </summary>
    Private Sub GridMemoEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        '************************************************************************
        '*** GESTIONE GRIGLIA
        '***
        '*** Blocco dei tasti sul testo multiriga
        '************************************************************************
        If CType(sender, DevExpress.XtraEditors.MemoEdit).Text.TrimStart().StartsWith(SOLNONEXCore.mdl_Language.TranslateMSG(6466), StringComparison.InvariantCultureIgnoreCase) Or CType(sender, DevExpress.XtraEditors.MemoEdit).Text.TrimStart().StartsWith(SOLNONEXCore.mdl_Language.TranslateMSG(6482), StringComparison.InvariantCultureIgnoreCase) Then
            ' Delete and the arrow keys raise no KeyPress, so they are not blocked here.
            e.Handled = True
            Exit Sub
        End If
    End Sub

End Class
