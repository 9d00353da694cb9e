' Turns editing, grid focus, filter and column-width events into "|"-separated messages that pass
' through InviaRicevi, and hands each reply to ProcessServerMessage. Shared flags such as
' bInCreaChild, bSospendiEventi and bInRebindGrid make the handlers return before sending. The
' text handler either refilters the list already shown by frmAuto through Visualizza, or builds an
' update message. ControlloGotFocus chains GridFilter and then the row-change handler.
' frmMain_Load_Eventi replays the width of each visible column through GridColumnWidthChanged.
Imports DevExpress.XtraEditors

Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>When set, grid row and filter changes are not sent; nothing sets it.</summary>
    Dim bNoInvioRigaFiltro As Boolean
    ''' <summary>When set, the autocomplete list is never filtered locally; nothing sets it.</summary>
    Dim bNoFiltroLocale As Boolean

    ''' <summary>
    ''' Handles an ZALLAVEXTextBox or a grid ButtonEdit editor. Each branch either refilters frmAuto
    ''' locally, hides it, does nothing, or fills strControlToSend. At most one message is sent, at
    ''' the end, and only when strControlToSend is non-empty.
    ''' </summary>
    Private Sub mEventTextBoxEnter(e As Object, m As System.EventArgs)
        Try
            ' While any of these flags is set, frmAuto is neither refiltered nor hidden, and
            ' nothing is sent.
            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub

            Dim mess As String = "entrato in mEventTextBoxEnterTastierino"
            Dim answer As String

            Dim strControlToSend As String = ""
            Dim strControlState As String = ""
            Dim strTableZoom As String = ""
            Dim strTesto As String = ""

            Dim y As Integer
            Dim x As Integer

            Dim nwidth As Integer
            Dim nheigth As Integer
            Dim formcontrol As Control

            ' The type is matched by its full name, so only an exact ZALLAVEXTextBox qualifies, not a
            ' subclass. In the condition below, And binds tighter than Or: the box qualifies when
            ' it has a zoom command, or is txtPRESTA in cmbRISC, txtcdcntgs in cmbPIANCONTO, or
            ' cncntcd in cmbCODCONTOGRDATESTU.
            If e.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then
                'caso speciale textbox
                If CType(e, ZALLAVEXTextBox).Text.Length >= nMinLenAutocomplete And CType(e, ZALLAVEXTextBox).ContainsFocus And ((Not CType(e, ZALLAVEXTextBox).oCmdZoom Is Nothing Or CType(e, ZALLAVEXTextBox).Name = "txtPRESTA" And CType(e, ZALLAVEXTextBox).Parent.Name = "cmbRISC") Or (CType(e, ZALLAVEXTextBox).Name = "txtcdcntgs" And CType(e, ZALLAVEXTextBox).Parent.Name = "cmbPIANCONTO") Or (CType(e, ZALLAVEXTextBox).Name = "cncntcd" And CType(e, ZALLAVEXTextBox).Parent.Name = "cmbCODCONTOGRDATESTU")) Then
                    ' An empty strZoomTable falls back to "artico", so the code-based filters
                    ' below can still apply.
                    strTableZoom = CType(e, ZALLAVEXTextBox).strZoomTable
                    If strTableZoom = "" Then
                        strTableZoom = "artico"
                    End If

                    strTesto = CType(e, TextBox).Text
                    ' The outer test allows length >= nMinLenAutocomplete but local filtering needs
                    ' strictly more. With nMinLenAutocomplete = 3, three characters go to the server and a
                    ' fourth filters locally, if the list is visible.
                    If Not bInReadBarcode AndAlso strTesto.Length > nMinLenAutocomplete AndAlso frmAuto.Visible AndAlso Not bNoFiltroLocale AndAlso Not strTesto.Contains("in Visualizza .4-A9z") And Not "CONTAINS STRINGHE TABELLE".Contains("<" + strTableZoom + "<") Then
                        ' The list is refiltered only while the text still starts with the query
                        ' that filled it, ignoring case. The length test guards Substring. For
                        ' example, initial "ABC" and text "abcd" match, but with text "ABD"
                        ' nothing happens and no message is sent.
                        If frmAuto.strFiltroQueryIniziale.Length <= strTesto.Length AndAlso frmAuto.strFiltroQueryIniziale.ToUpper = strTesto.Substring(0, frmAuto.strFiltroQueryIniziale.Length).ToUpper Then
                            ' The loaded list must come from the same zoom table, so the first
                            ' table's name is compared with strTableZoom.
                            If frmAuto.dsData.Tables.Count > 0 AndAlso strTableZoom = frmAuto.dsData.Tables(0).TableName Then
                                nwidth = 0
                                nheigth = 0
                                x = 0
                                y = 0
                                ' The four values are zeroed before the call, then passed to
                                ' Visualizza in the order height, width, x, y.
                                AutocompleteCalcTopLeft(CType(e, Control), nwidth, nheigth, x, y)

                                ' nAutocompleteArticoSuCod only matters for artico, vocimag and
                                ' CITTAREL. A value of -1 matches code; 2 matches code,
                                ' description or complementdesc; any other non-zero value matches
                                ' code or complementdesc. Zero, or any other table, matches
                                ' source. Each pattern wraps the text in %, so "ab" becomes code
                                ' like CStrSQL("%ab%").
                                If frmAuto.nAutocompleteArticoSuCod <> 0 And (strTableZoom = "artico" Or strTableZoom = "vocimag" Or strTableZoom = "CITTAREL") Then
                                    If frmAuto.nAutocompleteArticoSuCod = -1 Then
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    ElseIf frmAuto.nAutocompleteArticoSuCod = 2 Then
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%") + " or description like " + CStrSQL("%" + strTesto + "%") + " or complementdesc like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    Else
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%") + " or complementdesc like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    End If
                                Else
                                    frmAuto.Visualizza(nDpi, CType(e, Control), "source like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                End If
                            End If
                        End If
                    Else
                        ' Nothing is sent while frmAuto.bSelezionato is set or a barcode is being
                        ' read. A box whose SOLNONEXTipo is "manualcontroll" also sends nothing.
                        If Not frmAuto.bSelezionato And Not bInReadBarcode Then
                            If CType(e, ZALLAVEXTextBox).SOLNONEXTipo = "manualcontroll" Then
                            Else
                                ' The message is the form name, instance id and control name,
                                ' joined by "|", then the marker and the text, for example
                                ' "frmOrd|2|txtCode(-*ntsupdate*-)ABC".
                                strControlToSend = FindFormFromControl(CType(e, Control)).Name + "|" + FindFormFromControl(CType(e, Control)).nIstanceID.ToString + "|" + CType(e, Control).Name + "(-*ntsupdate*-)" + CType(e, TextBox).Text
                            End If
                        End If
                    End If
                Else
                    ' This runs when the text is shorter than nMinLenAutocomplete, the box lacks
                    ' focus, or it has neither a zoom command nor one of the three named
                    ' placements.
                    frmAuto.Nascondi()
                End If
            End If


            ' The editor's Parent is cast to ZALLAVEXGrid with an ZALLAVEXGridView, and the zoom table
            ' comes from the focused column. There is no "artico" fallback here.
            If e.GetType().ToString = "DevExpress.XtraEditors.ButtonEdit" Then
                If CType(e, ButtonEdit).Text.Length >= nMinLenAutocomplete And CType(e, ButtonEdit).ContainsFocus Then
                    ' If the editor's Parent is not an ZALLAVEXGrid, the cast throws and the Catch
                    ' shows the exception.
                    strTableZoom = CType(CType(CType(CType(e, ButtonEdit).Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).strZoomTable
                    strTesto = CType(e, ButtonEdit).Text

                    ' Unlike the text box branch, bInReadBarcode does not block local filtering
                    ' here. And is used in place of AndAlso, so every part of the condition is
                    ' evaluated.
                    If strTesto.Length > nMinLenAutocomplete And frmAuto.Visible And Not bNoFiltroLocale And Not strTesto.Contains("in Visualizza .4-A9z") And Not "CONTAINS STRINGHE TABELLE".Contains("<" + strTableZoom + "<") Then
                        If frmAuto.strFiltroQueryIniziale.Length <= strTesto.Length AndAlso frmAuto.strFiltroQueryIniziale.ToUpper = strTesto.Substring(0, frmAuto.strFiltroQueryIniziale.Length).ToUpper Then
                            If frmAuto.dsData.Tables.Count > 0 AndAlso strTableZoom = frmAuto.dsData.Tables(0).TableName Then
                                nwidth = 0
                                nheigth = 0
                                x = 0
                                y = 0
                                AutocompleteCalcTopLeft(CType(e, Control), nwidth, nheigth, x, y)

                                If frmAuto.nAutocompleteArticoSuCod <> 0 And (strTableZoom = "artico" Or strTableZoom = "vocimag" Or strTableZoom = "CITTAREL") Then
                                    If frmAuto.nAutocompleteArticoSuCod = -1 Then
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    ElseIf frmAuto.nAutocompleteArticoSuCod = 2 Then
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%") + " or description like " + CStrSQL("%" + strTesto + "%") + " or complementdesc like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    Else
                                        frmAuto.Visualizza(nDpi, CType(e, Control), "code like " + CStrSQL("%" + strTesto + "%") + " or complementdesc like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                    End If
                                Else
                                    frmAuto.Visualizza(nDpi, CType(e, Control), "source like " + CStrSQL("%" + strTesto + "%"), nheigth, nwidth, x, y)
                                End If
                            End If
                        End If
                    Else
                        If Not frmAuto.bSelezionato And Not bInReadBarcode Then
                            ' Here the grid's name comes before the marker, and the editor name
                            ' and text follow it, split by "|". For example:
                            ' "frmOrd|2|grdRighe(-*ntsupdate*-)edCode|ABC".
                            strControlToSend = FindFormFromControl(CType(e, Control)).Name + "|" + FindFormFromControl(CType(e, Control)).nIstanceID.ToString + "|" + CType(e, ButtonEdit).Parent.Name + "(-*ntsupdate*-)" + CType(e, Control).Name + "|" + CType(e, TextEdit).Text
                        End If
                    End If
                Else
                    frmAuto.Nascondi()
                End If
            End If

            If strControlToSend <> "" Then
                ' The reply always reaches ProcessServerMessage. Before that, frmAuto is hidden
                ' unless the reply contains "SINTASSI VALIDA".
                answer = InviaRicevi(strControlToSend)
                If Not answer.Contains("SINTASSI VALIDA") Then
                    frmAuto.Nascondi()
                End If
                ProcessServerMessage(answer)
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box with its full text instead of propagating.
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The hiding steps at the top run before the suppression flags are checked, so they happen on
    ''' every column change, even when nothing is sent.
    ''' </summary>
    Private Sub mEventGridViewFocusedColumnChanged(e As Object, m As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs)

        Try
            ChiudiMenuToolbar()
            ' FindForm is Nothing for a grid not placed on a form. If the form is not an frmMain,
            ' the CType throws and the Catch reports it.
            If CType(e, ZALLAVEXGridView).GridControl.FindForm IsNot Nothing Then
                If CType(CType(e, ZALLAVEXGridView).GridControl.FindForm, frmMain).frmAuto IsNot Nothing Then CType(CType(e, ZALLAVEXGridView).GridControl.FindForm, frmMain).frmAuto.Nascondi()
            End If


            NascondSmartArt()
            NascondiComboGrid()
            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub

            If bInRebindGrid Then Exit Sub

            Dim strControlToSend As String = ""
            Dim strControlState As String = ""

            Dim frm As NTSUIFORM = FindFormFromControl(CType(e, ZALLAVEXGridView).GridControl)
            ' Only grids whose form is contained in pnChild send a column change.
            If Not pnChild.Contains(frm) Then Exit Sub

            MemorizzaControlloFocus(e)
            ' For example "frmOrd|2|grdRighe<-*gridcolc*->colQty", where the last part is the
            ' newly focused column's name.
            strControlToSend = frm.Name + "|" + frm.nIstanceID.ToString + "|" + CType(e, ZALLAVEXGridView).GridControl.Name + "<-*gridcolc*->" + CType(e, ZALLAVEXGridView).FocusedColumn.Name

            Dim answer As String = InviaRicevi(strControlToSend)

            ProcessServerMessage(answer)
            ' VisualizzaSmartArt runs only after a message is processed. NascondSmartArt at the
            ' top runs on every column change.
            VisualizzaSmartArt(CType(e, ZALLAVEXGridView).GridControl)

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Called both as the grid's row-change handler and from ControlloGotFocus, which passes m as
    ''' Nothing.
    ''' </summary>
    Private Sub mEventGridViewFocusedRowChanged(e As Object, m As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
        Try
            ChiudiMenuToolbar()
            NascondiComboGrid()
            ' With bInRipristinoForm set, the move is undone. bInChangeRow stops the reset of
            ' FocusedRowHandle from re-entering here. With m Nothing, as from ControlloGotFocus,
            ' nothing is undone.
            If bInRipristinoForm Then
                If Not CType(e, ZALLAVEXGridView).bInChangeRow Then
                    If Not m Is Nothing Then
                        CType(e, ZALLAVEXGridView).bInChangeRow = True
                        CType(e, ZALLAVEXGridView).FocusedRowHandle = m.PrevFocusedRowHandle
                        CType(e, ZALLAVEXGridView).bInChangeRow = False
                    End If
                End If
                Exit Sub
            End If

            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub

            If bInRebindGrid Then Exit Sub

            ' bNoInvioRigaFiltro is checked only after the undo branch, so it never stops a row
            ' from being reset.
            If bNoInvioRigaFiltro Then Exit Sub


            Dim strControlToSend As String = ""
            Dim strControlState As String = ""


            Dim frm As NTSUIFORM = FindFormFromControl(CType(e, ZALLAVEXGridView).GridControl)
            ' Row changes on a form that does not contain focus are dropped, not queued.
            If frm.ContainsFocus() Then
                ' The text after the "[]" marker is whatever GriRowHandle returns for this view
                ' with False and 0.
                strControlToSend = frm.Name + "|" + frm.nIstanceID.ToString + "|" + CType(e, ZALLAVEXGridView).GridControl.Name + "[]" & GriRowHandle(CType(e, ZALLAVEXGridView), False, 0)

                Dim answer As String = InviaRicevi(strControlToSend)
                ProcessServerMessage(answer)
                VisualizzaSmartArt(CType(e, ZALLAVEXGridView).GridControl)

            End If


        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the current filter first and the row second. Passing m as Nothing means a pending row
    ''' undo is skipped.
    ''' </summary>
    Private Sub ControlloGotFocus(e As Object, m As System.EventArgs)
        Try
            If bInRebindGrid Then Exit Sub
            NascondiComboGrid()
            ' Clearing bSospendiEventi first keeps it from stopping the two calls below.
            bSospendiEventi = False
            GridFilter(e, Nothing)
            mEventGridViewFocusedRowChanged(e, Nothing)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the view's filter only when it differs from strLastFilterSend. There is no Try here,
    ''' so exceptions reach the caller, for example the Catch in ControlloGotFocus.
    ''' </summary>
    Private Sub GridFilter(e As Object, m As System.EventArgs)
        ChiudiMenuToolbar()
        NascondiComboGrid()
        If bInCreaChild Then Exit Sub
        If bSospendiEventi Then Exit Sub

        If bInRebindGrid Then Exit Sub

        If bNoInvioRigaFiltro Then Exit Sub

        Dim strControlToSend As String = ""
        Dim strControlState As String = ""
        Dim strFiltro As String = ""
        strFiltro = CType(e, ZALLAVEXGridView).ActiveFilterString
        ' A disabled filter counts as empty, so turning it off is reported even though
        ' ActiveFilterString keeps its text.
        If Not CType(e, ZALLAVEXGridView).ActiveFilterEnabled Then
            strFiltro = ""
        Else
            strFiltro = CType(e, ZALLAVEXGridView).ActiveFilterString
        End If
        If CType(e, ZALLAVEXGridView).strLastFilterSend = strFiltro Then Exit Sub

        Dim oGrid As ZALLAVEXGrid = Nothing


        oGrid = CType(CType(e, ZALLAVEXGridView).GridControl, ZALLAVEXGrid)

        Dim _Filtro As String = ""
        ' Only when bColumnfilter is set is the filter text sent. Otherwise the marker goes out
        ' with an empty payload.
        If CType(e, ZALLAVEXGridView).bColumnfilter Then _Filtro = strFiltro


        ' For example "frmOrd|2|grdRighe<-*gridfilter*->[Qty] > 5".
        strControlToSend = FindFormFromControl(oGrid).Name + "|" + FindFormFromControl(oGrid).nIstanceID.ToString + "|" + oGrid.Name + "<-*gridfilter*->" + _Filtro

        Dim answer As String = InviaRicevi(strControlToSend)
        ' The stored value is _Filtro, not strFiltro: with bColumnfilter off, the empty string is
        ' stored. It is recorded after InviaRicevi returns, so if that call throws, the next call
        ' sends again.
        CType(e, ZALLAVEXGridView).strLastFilterSend = _Filtro
        ProcessServerMessage(answer)

    End Sub


    ''' <summary>
    ''' Reports the starting width of each visible column, one message per column, through
    ''' GridColumnWidthChanged with a new ColumnEventArgs. Hidden columns are skipped. The sender
    ''' must be an ZALLAVEXGridView, and the suppression flags still apply to each call.
    ''' </summary>
    Private Sub frmMain_Load_Eventi(sender As Object, e As EventArgs)
        ChiudiMenuToolbar()
        NascondiComboGrid()
        For Each col As ZALLAVEXGridColumn In CType(sender, ZALLAVEXGridView).Columns
            If col.Visible Then
                GridColumnWidthChanged(sender, New DevExpress.XtraGrid.Views.Base.ColumnEventArgs(col))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sends a column's name and current width, for example
    ''' "frmOrd|2|grdRighe&lt;-*grid_event*-&gt;gridcolumnwidthchanged|colQty|120". Without a Try,
    ''' exceptions go to the caller.
    ''' </summary>
    Private Sub GridColumnWidthChanged(e As Object, m As DevExpress.XtraGrid.Views.Base.ColumnEventArgs)
        ChiudiMenuToolbar()
        NascondiComboGrid()
        If bInCreaChild Then Exit Sub
        If bSospendiEventi Then Exit Sub

        If bInRebindGrid Then Exit Sub

        Dim strControlToSend As String = ""
        Dim strControlState As String = ""
        Dim oGrid As ZALLAVEXGrid = Nothing


        ' The view's GridControl must be an ZALLAVEXGrid, otherwise the cast throws before
        ' anything is sent.
        oGrid = CType(CType(e, ZALLAVEXGridView).GridControl, ZALLAVEXGrid)

        strControlToSend = FindFormFromControl(oGrid).Name + "|" + FindFormFromControl(oGrid).nIstanceID.ToString + "|" + oGrid.Name + "<-*grid_event*->gridcolumnwidthchanged|" + m.Column.Name + "|" + m.Column.Width.ToString

        Dim answer As String = InviaRicevi(strControlToSend)
        ProcessServerMessage(answer)

    End Sub


End Class
