''' <summary>
''' A popup list that shows the rows of the first table in dsData, through the dcData BindingSource,
''' in a DevExpress grid beside the control that opened it. Visualizza binds and filters the data
''' and adds the table's extra columns when the table changes. It then sizes the popup from the rows
''' and the screen's working area, places it on whichever side of the control has room, and parks
''' the mouse pointer inside it. MouseDown records the press height, MouseMove with the left button
''' drags the vertical scrollbar, and MouseUp takes a press with little vertical travel as a choice.
''' That choice is read by GetCurrentValue and written into oParent, which may be a text box, a
''' button editor hosted in a grid, or the grid itself; hiding the popup then lets VisibleChanged
''' return the pointer.
''' </summary>
Public Class FRM__AUTO

    ''' <summary>
    ''' Read only by GetCurrentValue; Visualizza decides its special cases from
    ''' dsData.Tables(0).TableName instead, so the two names are kept separately.
    ''' </summary>
    Public strTableName As String = ""
    ''' <summary>
    ''' Only Tables(0) is used and nothing checks that it exists; a dataset without tables makes
    ''' Visualizza throw, and its Catch hides the popup.
    ''' </summary>
    Public dsData As New DataSet
    ''' <summary>
    ''' Kept across calls while the bound table's name stays the same, and replaced by a new
    ''' BindingSource when the name changes.
    ''' </summary>
    Public dcData As New BindingSource
    Public strFiltroQueryIniziale As String = "" 'In caso di query resource, mi permette di rimuovere dalla stringa gli eventuali filtri inseriti di seguito
    ''' <summary>
    ''' True only while grData_MouseUp is writing the chosen value into oParent; it is reset to
    ''' False as soon as that is done.
    ''' </summary>
    Public bSelezionato As Boolean = False
    Public bQuerySempreSuDb As Boolean = False
    ''' <summary>
    ''' Screen Y of the last mouse press on the grid, the anchor both for drag scrolling in
    ''' MouseMove and for the click-or-drag test in MouseUp.
    ''' </summary>
    Dim nStart As Integer = 0
    ''' <summary>
    ''' Receives the chosen value; grData_MouseUp decides how to write it from this control's
    ''' runtime type name.
    ''' </summary>
    Public oParent As Control = Nothing
    Dim pPuntoGrid As Point
    Public oFrmParent As frmMain = Nothing
    ''' <summary>
    ''' Pointer position saved just before Visualizza parks the pointer inside the popup, put back
    ''' by VisibleChanged.
    ''' </summary>
    Dim lPosMouseStXStart As Integer = 0
    Dim lPosMouseStYStart As Integer = 0
    Public nAutocompleteArticoSuCod As Integer = 0

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' nDpi scales the default width, strFilter becomes the BindingSource filter, and the popup's
    ''' top is nTop minus its height. lCtrlLeft and lCtrlWidth give the opening control's horizontal
    ''' extent, compared against the screen width. The incoming lLeft is always replaced before use.
    ''' </summary>
    Public Sub Visualizza(ByVal nDpi As Integer, ByRef ctrlParent As Control, ByVal strFilter As String, ByVal lLeft As Integer, ByVal nTop As Integer, ByVal lCtrlLeft As Integer, ByVal lCtrlWidth As Integer)

        Dim i As Integer = 0
        Dim lWidthForm As Integer = 0
        Dim bForm As Boolean = True
        Dim lTopForm As Integer = 0
        Dim lDefaultAutolookupWidth = 350

        Try
            '********************************************
            'Parte relativa all'aggancio all'evento parent
            oParent = ctrlParent
            ' CInt rounds nDpi / 96 to the nearest even integer at halves. At 120 dpi the factor
            ' is 1.25 and becomes 1, so the width stays 350; at 144 dpi 1.5 becomes 2, giving 700.
            If nDpi > 96 Then
                lDefaultAutolookupWidth = lDefaultAutolookupWidth * CInt(nDpi / 96)
                ' The test on 30 keeps a later call from passing a row height it has already
                ' changed through NN again.
                If grvData.RowHeight = 30 Then
                    grvData.RowHeight = CType(Me.FindForm(), frmMain).NN(grvData.RowHeight)
                End If
            End If
            grvData.OptionsCustomization.AllowRowSizing = False

            With Me
                ' Reopened on the same table, bForm goes False and the column rebuild below is
                ' skipped because those columns are already in the grid. With a different table,
                ' every column except tb_cod and tb_desc is dropped first.
                If dcData.DataSource IsNot Nothing Then
                    grData.DataSource = Nothing
                    If CType(dcData.DataSource, DataTable).TableName <> dsData.Tables(0).TableName Then
                        ' Runs from the last index down, so removing a column does not shift the
                        ' indexes still to be visited.
                        For i = grvData.Columns.Count - 1 To 0 Step -1
                            If grvData.Columns(i).Name <> "tb_cod" And grvData.Columns(i).Name <> "tb_desc" Then
                                grvData.Columns.Remove(grvData.Columns(i))
                            End If
                        Next
                        dcData = New BindingSource
                    Else
                        bForm = False
                    End If
                End If
                ' The filter is cleared before being set, so a filter from the previous call never
                ' applies to the new data. An expression the view rejects throws and lands in the
                ' Catch.
                dcData.DataSource = dsData.Tables(0)
                dcData.Filter = ""
                If strFilter <> "" Then
                    ' The callers pass a whole filter expression (e.g. "code like '%ab%'").
                    dcData.Filter = strFilter
                Else
                    dcData.Filter = ""
                End If

                grData.DataSource = dcData
                .MinimumSize = New Size(0, 0)
                .MaximumSize = New Size(0, 0)

                '*************************************************
                'Parte relativa all'aggiornamento delle colonne
                '*************************************************
                If dsData.Tables(0).TableName <> "XPL_AUTOLOOKUP" And bForm = True Then

                    .tb_desc.Visible = True
                    .tb_cod.Visible = True

                    ' Adds a grid column for each table column except tb_cod and tb_desc, names
                    ' starting with tb_val, tb_file, @ or tb_ext, and Tb_pos, Tb_meas and
                    ' timestamp. The comparisons are case sensitive, so a column named tb_pos
                    ' would still be added.
                    For i = 0 To dsData.Tables(0).Columns.Count - 1
                        If dsData.Tables(0).Columns(i).ColumnName <> "tb_cod" AndAlso dsData.Tables(0).Columns(i).ColumnName <> "tb_desc" AndAlso dsData.Tables(0).Columns(i).ColumnName <> "tb_val" AndAlso
                        Not dsData.Tables(0).Columns(i).ColumnName.StartsWith("tb_val") AndAlso
                        Not dsData.Tables(0).Columns(i).ColumnName.StartsWith("tb_file") AndAlso
                        Not dsData.Tables(0).Columns(i).ColumnName.StartsWith("@") AndAlso
                        Not dsData.Tables(0).Columns(i).ColumnName.StartsWith("tb_ext") AndAlso
                        dsData.Tables(0).Columns(i).ColumnName <> "Tb_pos" AndAlso
                        dsData.Tables(0).Columns(i).ColumnName <> "Tb_meas" AndAlso
                        dsData.Tables(0).Columns(i).ColumnName <> "timestamp" Then
                            Dim objColumn As New DevExpress.XtraGrid.Columns.GridColumn
                            objColumn.Caption = dsData.Tables(0).Columns(i).ColumnName
                            objColumn.FieldName = dsData.Tables(0).Columns(i).ColumnName
                            objColumn.Name = dsData.Tables(0).Columns(i).ColumnName
                            ' A column named UNION is still bound but hidden with zero width.
                            ' Other columns take VisibleIndex from their position in the table, so
                            ' skipped columns only leave gaps in the order.
                            If dsData.Tables(0).Columns(i).ColumnName <> "UNION" Then
                                objColumn.Caption = dsData.Tables(0).Columns(i).ColumnName
                                objColumn.Visible = True
                                objColumn.VisibleIndex = i
                                objColumn.Width = 10
                            Else
                                objColumn.Caption = ""
                                objColumn.Visible = False
                                objColumn.Width = 0
                            End If
                            grvData.Columns.Add(objColumn)
                        End If
                    Next
                End If

                ' The table name here holds query text; tb_cod is hidden only for this exact text
                ' and made visible again for any other table.
                If dsData.Tables(0).TableName = "select tb_cod,'(' + tb_cod + ') ' + substring(tb_desc,1,300) as miodesc,'**' as XPL_CAMPO FROM CLIENTI" Then
                    .grvData.Columns("tb_cod").Visible = False
                Else
                    .grvData.Columns("tb_cod").Visible = True
                End If

                '**************************************************************************
                'Parte relativa all'adattamento della lunghezza e altezza alla tabella
                '**************************************************************************

                ' Aggiusto l'altezza
                .Height = .grvData.RowCount * .grvData.RowHeight + 10
                ' Headers appear only when columns exist beyond the fixed two, and 26 pixels are
                ' added for them. For example, 8 rows of 30 give 8*30+10 = 250, plus 26 = 276. The
                ' result is then capped at half the working-area height.
                If .grvData.Columns.Count > 2 Then
                    .grvData.OptionsView.ShowColumnHeaders = True
                    .Height = .Height + 26
                Else
                    .grvData.OptionsView.ShowColumnHeaders = False
                End If
                If .Height > Screen.PrimaryScreen.WorkingArea.Height / 2 Then
                    .Height = Screen.PrimaryScreen.WorkingArea.Height / 2
                End If

                ' Scopro la larghezza
                lWidthForm = 140 * CInt(nDpi / 96)
                ' Starts at index 1, so the first grid column counts only through the 140 base,
                ' while every other column adds its best width plus 10. The total is raised to
                ' lDefaultAutolookupWidth if smaller and forced to it for XPL_AUTOLOOKUP.
                For i = 1 To .grvData.Columns.Count - 1
                    lWidthForm = lWidthForm + (.grvData.Columns(i).GetBestWidth + 10)
                Next
                If lWidthForm < lDefaultAutolookupWidth Then
                    lWidthForm = lDefaultAutolookupWidth
                End If
                If dsData.Tables(0).TableName = "XPL_AUTOLOOKUP" Then
                    lWidthForm = lDefaultAutolookupWidth
                End If
                Dim lSchermoWidthDx = 0
                Dim lSchermoWidthSx = 0

                ' Room to the right and to the left of the opening control. When the popup fits
                ' neither side, it is narrowed to the larger side minus 1. For example, with a
                ' 1920 screen and the control at 1500 with width 300, the right side has 120 and
                ' the left 1500; a 600 popup goes left at 1500-600 = 900.
                lSchermoWidthDx = Screen.PrimaryScreen.WorkingArea.Width - (lCtrlLeft + lCtrlWidth)
                lSchermoWidthSx = lCtrlLeft
                If lWidthForm > lSchermoWidthDx And lWidthForm > lSchermoWidthSx Then
                    If lSchermoWidthDx > lSchermoWidthSx Then
                        lWidthForm = lSchermoWidthDx - 1
                        .Width = lWidthForm
                    Else
                        lWidthForm = lSchermoWidthSx - 1
                        .Width = lWidthForm
                    End If
                End If
                ' Placement prefers the right side, then the left. The innermost branch is reached
                ' only when the width equals the larger side exactly, and then the popup takes
                ' that whole side.
                If lWidthForm < lSchermoWidthDx Then
                    lLeft = lCtrlLeft + lCtrlWidth
                Else
                    If lWidthForm < lSchermoWidthSx Then
                        lLeft = lCtrlLeft - lWidthForm
                    Else
                        If lSchermoWidthDx > lSchermoWidthSx Then
                            lWidthForm = lSchermoWidthDx
                            lLeft = lCtrlLeft + lCtrlWidth
                        Else
                            lWidthForm = lSchermoWidthSx
                            lLeft = lCtrlLeft - lWidthForm
                        End If
                    End If
                End If
                ' Reads the form's current Left, which the new lLeft has not yet replaced at this
                ' point.
                If .Left < 0 Then
                    .Width = .Width + .Left
                    .Left = 0
                End If

                ' For XPL_AUTOLOOKUP only the description column stays visible.
                If dsData.Tables(0).TableName = "XPL_AUTOLOOKUP" Then
                    For i = 0 To .grvData.Columns.Count - 1
                        If .grvData.Columns(i).Name <> "tb_desc" Then
                            .grvData.Columns(i).Visible = False
                        End If
                    Next
                End If

                '**************************************************************************
                'Parte relativa all'adattamento delll'altezza in base all'altezza dello schermo
                '**************************************************************************
                lTopForm = nTop - .Height
                ' The top is pulled up so the bottom stays on the working area, then held at least
                ' 20 pixels from the screen top. For example, nTop 300 with height 276 gives 24.
                If lTopForm + .Height > Screen.PrimaryScreen.WorkingArea.Height Then
                    lTopForm = Screen.PrimaryScreen.WorkingArea.Height - .Height
                End If
                If lTopForm < 20 Then
                    lTopForm = 20
                End If

                ' An empty filtered list hides the popup and returns before the position, the
                ' pointer or the saved pointer position are touched.
                If .grvData.RowCount = 0 Then
                    .Visible = False
                    Exit Sub
                Else
                    .grvData.FocusedRowHandle = 0

                    .tb_cod.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near

                    '************ MODIFICA 09/06/2011 ALLINEAMENTO DESTRO CODICI NUMERICI****************
                    If .grvData.RowCount > 0 Then

                        ' Right-aligns tb_cod only when the first 11 rows (indexes 0 to 10) all
                        ' hold numeric codes; one non-numeric value keeps it left-aligned.
                        Dim bCodiciNumerici As Boolean = True

                        For i = 0 To .grvData.RowCount - 1
                            If i > 10 Then Exit For
                            If Not IsNumeric(.grvData.GetRowCellValue(i, .tb_cod)) Then
                                bCodiciNumerici = False
                                Exit For
                            End If
                        Next

                        If bCodiciNumerici = True Then
                            .tb_cod.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
                        End If

                    End If
                    '********************** FINE MODIFICA 09/06/2011 ****************

                    .Visible = True
                End If

                'Aggiorno la posizione del form
                .Left = lLeft
                .Width = lWidthForm
                .Top = lTopForm

                ' XPL_AUTOLOOKUP keeps the default width computed above, without best-fitting the
                ' columns.
                If dsData.Tables(0).TableName <> "XPL_AUTOLOOKUP" Then
                    Me.AggiustaLarghezzaColonne()
                End If

                .BringToFront()
                .grData.BringToFront()

                ' Saves the pointer position and then parks the pointer at 5,5 inside the popup
                ' (screen coordinates). VisibleChanged puts it back only if it is still exactly there.
                lPosMouseStXStart = MousePosition.X
                lPosMouseStYStart = MousePosition.Y
                Cursor.Position = Me.PointToScreen(New Point(5, 5))
            End With

        Catch ex As Exception
            ' A failure (e.g. a filter the data view refuses) hides the popup rather than leaving
            ' it half filled, as a list without matches does.
            Nascondi()
        End Try


    End Sub

    ''' <summary>
    ''' Hiding raises VisibleChanged, which may move the pointer back to where it was before the
    ''' popup opened.
    ''' </summary>
    Public Sub Nascondi()
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' A release more than 20 pixels above or below the press point (nStart) counts as a drag
    ''' scroll and selects nothing. For example, a press at 400 and release at 415 selects; a
    ''' release at 430 does not.
    ''' </summary>
    Private Sub grData_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseUp
        Dim lNowPosMouseStY As Integer = Cursor.Position.Y
        Dim strCurrValue As String = ""
        Dim nDefFocusedRowHandle As Integer = -1

        If lNowPosMouseStY > nStart Then
            If lNowPosMouseStY - nStart > 20 Then Exit Sub
        Else
            If nStart - lNowPosMouseStY > 20 Then Exit Sub
        End If

        'Se non c'e' l'autolookup visibile posso ritornare
        If Me.Visible = False Then Exit Sub

        ' A negative handle means no data row is focused, so nothing is written, but the popup is
        ' still hidden at the end.
        If Me.grvData.FocusedRowHandle >= 0 Then
            bSelezionato = True

            ' The host grid's focused row is saved before oParent takes focus and set back
            ' afterwards, so the value goes to the row that was current when the popup opened.
            If oParent.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                nDefFocusedRowHandle = CType(oParent, ZALLAVEXGrid).oView.FocusedRowHandle
            Else
                If oParent.GetType.ToString = "DevExpress.XtraEditors.ButtonEdit" Then
                    ' For a button editor, the grid is its Parent; the editor is closed before the
                    ' grid is refocused.
                    nDefFocusedRowHandle = CType(CType(oParent, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid).oView.FocusedRowHandle
                End If
            End If

            ' Read before oParent.Focus(), while the popup grid's focused row is still the clicked
            ' one.
            strCurrValue = Me.GetCurrentValue
            oParent.Focus()

            If oParent.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                CType(oParent, ZALLAVEXGrid).oView.FocusedRowHandle = nDefFocusedRowHandle
            Else
                If oParent.GetType.ToString = "DevExpress.XtraEditors.ButtonEdit" Then
                    With CType(CType(oParent, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid)
                        .oView.CloseEditor()
                        .Focus()
                        .oView.FocusedRowHandle = nDefFocusedRowHandle
                    End With
                End If
            End If

            ' For a text box, strTextEnter is cleared and the value written, and any control not
            ' named cmbItem then moves on with TAB. If focus is still on oParent or has landed on
            ' a tab control, a second TAB is sent; cmbItem keeps focus.
            If oParent.GetType.ToString.IndexOf("SytaVan.ZALLAVEXTextBox") > -1 Then
                CType(oParent, ZALLAVEXTextBox).strTextEnter = ""
                oParent.Text = strCurrValue
                If oParent.Name <> "cmbItem" Then

                    Me.Visible = False
                    SendKeys.SendWait("{TAB}")
                    Try
                        ' Any failure while finding the focused control is ignored; the value has
                        ' already been written by then.
                        Dim ocontrolseltab As Control = CType(CType(oParent, ZALLAVEXTextBox).FindForm, frmMain).SOLNONEXFindControlFocused(CType(oParent, ZALLAVEXTextBox).FindForm)
                        If Not ocontrolseltab Is Nothing Then
                            If ocontrolseltab.Equals(oParent) OrElse ocontrolseltab.GetType.ToString = "SytaVan.ZALLAVEXTabControl" Then
                                SendKeys.Send("{TAB}")
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End If
            ElseIf oParent.GetType.ToString.IndexOf("DevExpress.XtraEditors.ButtonEdit") > -1 Then
                Me.Visible = False
                ' The value goes into the host grid's focused cell, then focus moves to the next
                ' column.
                CType(CType(CType(oParent, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).SetFocusedValue(strCurrValue)
                CType(CType(CType(oParent, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).SOLNONEXMoveNextColunn()
            Else
                Me.Visible = False
                ' For a grid parent the value is both typed into the cell and set directly, then
                ' focus moves to the next column. SendKeys' special characters are sent in braces,
                ' as themselves.
                SendKeys.SendWait(System.Text.RegularExpressions.Regex.Replace(strCurrValue, "[+^%~(){}[\]]", "{$0}"))
                CType(oParent, ZALLAVEXGrid).oView.SetFocusedValue(strCurrValue)
                CType(oParent, ZALLAVEXGrid).oView.SOLNONEXMoveNextColunn()
            End If
            ' Reset only after every write path has finished.
            bSelezionato = False
        End If
        ' Hides the popup even when no row was chosen.
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Screen coordinates, matching the Cursor.Position values compared against it in MouseMove and
    ''' MouseUp.
    ''' </summary>
    Private Sub grData_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseDown
        nStart = Cursor.Position.Y
    End Sub

    ''' <summary>
    ''' Finds the grid's vertical scrollbar among its child controls by type name; if several match,
    ''' the last one wins. Dragging up more than 5 pixels scrolls down, and dragging down scrolls
    ''' up, by a quarter of the distance from the press point, clamped to 0..Maximum. Because nStart
    ''' is not updated, each move event adds that amount again: a press at 400 held at 360 adds
    ''' CInt(40/4) = 10 per event.
    ''' </summary>
    Friend Sub grData_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grData.MouseMove
        Dim i As Integer = 0
        Dim oScrollBarGen As DevExpress.XtraGrid.Scrolling.VCrkScrollBar = Nothing

        If e.Button = Windows.Forms.MouseButtons.Left Then
            For i = 0 To grData.Controls.Count - 1
                If grData.Controls(i).GetType.ToString.IndexOf("DevExpress.XtraGrid.Scrolling.VCrkScrollBar") > -1 Then
                    oScrollBarGen = grData.Controls(i)
                End If
            Next

            Dim lNowPosMouseStX As Integer = Cursor.Position.X
            Dim lNowPosMouseStY As Integer = Cursor.Position.Y

            If nStart <> lNowPosMouseStY And Not oScrollBarGen Is Nothing Then
                If nStart > lNowPosMouseStY Then
                    If nStart - lNowPosMouseStY > 5 Then
                        If oScrollBarGen.Value < oScrollBarGen.Maximum Then
                            If oScrollBarGen.Maximum < oScrollBarGen.Value + CInt((nStart - lNowPosMouseStY) / 4) Then
                                oScrollBarGen.Value = oScrollBarGen.Maximum
                            Else
                                oScrollBarGen.Value = oScrollBarGen.Value + CInt((nStart - lNowPosMouseStY) / 4)
                            End If
                        End If
                    End If
                Else
                    If lNowPosMouseStY - nStart > 5 Then
                        If oScrollBarGen.Value > 0 Then
                            If oScrollBarGen.Value - CInt((lNowPosMouseStY - nStart) / 4) < 0 Then
                                oScrollBarGen.Value = 0
                            Else
                                oScrollBarGen.Value = oScrollBarGen.Value - CInt((lNowPosMouseStY - nStart) / 4)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Column best widths are measured over at most 100 rows. tb_cod then gets its own best fit
    ''' plus 10 pixels, at least 80.
    ''' </summary>
    Public Overridable Sub AggiustaLarghezzaColonne()
        grvData.BestFitMaxRowCount = 100
        grvData.BestFitColumns()

        Me.tb_cod.BestFit()
        Me.tb_cod.Width += 10
        If tb_cod.Width < 80 Then tb_cod.Width = 80
    End Sub

    ''' <summary>
    ''' A separator row, with an empty tb_cod and a tb_desc starting with sixteen dashes, yields an
    ''' empty string.
    ''' </summary>
    Public Function GetCurrentValue() As String
        Dim strCodice As String = ""

        If Me.grvData.GetRowCellValue(Me.grvData.FocusedRowHandle, "tb_cod").ToString = "" And Me.grvData.GetRowCellValue(Me.grvData.FocusedRowHandle, "tb_desc").ToString.StartsWith("----------------") Then
            strCodice = ""
        Else
            If strTableName = "XPL_AUTOLOOKUP" Then
                strCodice = Me.grvData.GetRowCellValue(Me.grvData.FocusedRowHandle, "tb_desc").ToString
                Dim nPuntoStart As Integer
                Dim nPuntoFine As Integer
                ' For XPL_AUTOLOOKUP the value is tb_desc. The search for the closing quote starts
                ' at nPuntoStart, so it finds the quote that ends the marker text itself. The cut
                ' therefore removes the marker through that opening quote and keeps everything
                ' after it.
                nPuntoStart = strCodice.IndexOf("codice_articolo LIKE '")
                If nPuntoStart > -1 Then
                    nPuntoFine = strCodice.IndexOf("'", nPuntoStart)
                    strCodice = strCodice.Substring(0, nPuntoStart) & strCodice.Substring(nPuntoFine + 1)
                End If
            Else
                strCodice = Me.grvData.GetRowCellValue(Me.grvData.FocusedRowHandle, "tb_cod").ToString
                ' When the bound table's name, upper-cased, is this exact text, a code such as
                ' "A100 - Bolt" is cut at the first " - " to "A100".
                If CType(CType(Me.grvData.DataSource, BindingSource).DataSource, DataTable).TableName.ToUpper = "SELECT TOP 20 CODICE_ARTICOLO AS TB_COD" Then
                    If strCodice.IndexOf(" - ") > -1 Then
                        strCodice = strCodice.Substring(0, strCodice.IndexOf(" - "))
                    End If
                End If
            End If
        End If

        Return strCodice
    End Function

    ''' <summary>
    ''' Raised both on showing and on hiding, and only hiding acts. Moving the pointer here does not
    ''' raise the event again.
    ''' </summary>
    Private Sub FRM__AUTO_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        'La rimetto in posizione precedente
        If Me.Visible = False Then
            Dim lMovedPosMouseStX As Integer = MousePosition.X
            Dim lMovedPosMouseStY As Integer = MousePosition.Y
            ' The pointer is restored only when the user has not moved it since it was parked at
            ' 5,5 inside the popup.
            If New Point(lMovedPosMouseStX, lMovedPosMouseStY) = Me.PointToScreen(New Point(5, 5)) Then
                Cursor.Position = New Point(lPosMouseStXStart, lPosMouseStYStart)
            End If
        End If
    End Sub
End Class
