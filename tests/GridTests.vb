Imports System.IO
Imports SytaVan

''' <summary>
''' The grid as frmMain builds it (view options of CreaChild, columns through SetGridColumns, a
''' BindingSource over a DataTable): sort/filter/totals modes, exports, keyboard moves, groups.
''' </summary>
Public Class GridTests
    Implements IDisposable

    Private ReadOnly frm As New frmMain
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "gridtests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' As frmMain's Shown does: the grid hides the autocomplete popup when it is hidden.
        frm.frmAuto = New FRM__AUTO With {.Visible = False, .Parent = frm}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Dispose()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>A grid on frmMain with its side menu: cod, des, qta (Number), a hidden column, prz (Number).</summary>
    Private Function Griglia(righe As Integer, Optional colonne As Boolean = True) As ZALLAVEXGrid
        Dim g As New ZALLAVEXGrid With {.Name = "grRighe", .Bounds = New Rectangle(0, 0, 600, 300)}
        frm.Controls.Add(g)
        g.oView = New ZALLAVEXGridView With {.Name = "grvRighe"}
        g.MainView = g.oView
        g.oView.GridControl = g
        g.oView.OptionsView.ColumnAutoWidth = False
        g.oView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        g.oView.OptionsView.ShowGroupPanel = False
        g.oView.IndicatorWidth = 16
        g.DataSource = New BindingSource With {.DataSource = New DataTable("Righe")}
        g.oMenuVert = New SOLNONEXGrMenuVert With {.Parent = g, .grvParent = g.oView, .Top = 24, .Width = 16}
        g.oMenuVert.RiposizionaControlli(22)
        If colonne Then
            For Each c In {"S;NAME=cod;INDEX=0;WIDTH=80;TEXT=Codice", "S;NAME=des;INDEX=1;WIDTH=200;TEXT=Descrizione", "Number;NAME=qta;INDEX=2;WIDTH=90;TEXT=Quantita",
                           "S;NAME=hid;INDEX=3;WIDTH=90;TEXT=Nascosta", "Number;NAME=prz;INDEX=3;WIDTH=90;TEXT=Prezzo"}
                frm.SetGridColumns(g, c & ";ENABLE=True;VIS=" & (Not c.Contains("hid")).ToString() & ";SMRT=;MLEN=20")
            Next
        End If
        Dim dt = DirectCast(DirectCast(g.DataSource, BindingSource).DataSource, DataTable)
        For i = 1 To righe
            dt.Rows.Add("A" & (i Mod 2), "Articolo " & i & If(i = 2, ";bis", ""), CDec(i * 1.5), "h" & i, CDec(10 + i))
        Next
        Return g
    End Function

    ''' <summary>Runs azione and returns the texts of the message boxes it opened (each is closed).</summary>
    Private Function Messaggi(azione As Action) As List(Of String)
        Dim testi As New List(Of String)
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If f.Modal Then
                                        testi.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                        f.Close()
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
        azione()
        tm.Stop()
        Return testi
    End Function

    <Fact>
    Public Sub SortFilterButtonAllowsSortAndCheckedListFilterAndHidesNewRow()
        Dim g = Griglia(3)
        g.oView.AbilidaDisabilitaSortFilter(False)
        Assert.True(g.oView.bColumnfilter)
        Assert.False(g.oView.bColumnfilterTotal)
        Dim qta = g.oView.Columns("qta")
        Assert.Equal(DevExpress.Utils.DefaultBoolean.True, qta.OptionsColumn.AllowSort)
        Assert.Equal(DevExpress.XtraGrid.Columns.FilterPopupMode.CheckedList, qta.OptionsFilter.FilterPopupMode)
        Assert.Equal(DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None, g.oView.OptionsView.NewItemRowPosition)
        qta.SortOrder = DevExpress.Data.ColumnSortOrder.Descending
        Assert.Equal(4.5D, g.oView.GetRowCellValue(0, qta))
    End Sub

    <Fact>
    Public Sub TotalsButtonSumsNumberColumnsAndPressedAgainTurnsAllOff()
        Dim g = Griglia(3)
        g.oView.AbilidaDisabilitaSortFilter(True)
        Assert.True(g.oView.OptionsView.ShowFooter)
        Assert.True(g.oView.OptionsView.ShowAutoFilterRow)
        Assert.Equal(DevExpress.Data.SummaryItemType.Sum, g.oView.Columns("qta").SummaryItem.SummaryType)
        Assert.Equal(DevExpress.Data.SummaryItemType.None, g.oView.Columns("des").SummaryItem.SummaryType)
        Dim file = Path.Combine(dir, "t.html")
        g.oView.SOLNONEXExportHTML(file, False)
        Assert.Contains("<td>" & (CDec(1.5) + CDec(3.0) + CDec(4.5)).ToString() & "</td>", System.IO.File.ReadAllText(file))
        g.oView.AbilidaDisabilitaSortFilter(True)
        Assert.False(g.oView.bColumnfilter)
        Assert.False(g.oView.OptionsView.ShowFooter)
        Assert.Equal(DevExpress.Utils.DefaultBoolean.False, g.oView.Columns("qta").OptionsColumn.AllowSort)
        Assert.Equal(DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom, g.oView.OptionsView.NewItemRowPosition)
    End Sub

    <Fact>
    Public Sub DisableThenEnableClearsTheFilterAndRestoresTheUserSort()
        Dim g = Griglia(3)
        ' A column whose Name is not its FieldName, as a designer names it.
        g.oView.Columns("cod").Name = "colCod"
        g.oView.EnableColumnSortFilter()
        g.oView.Columns("cod").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        g.oView.Columns("qta").SortOrder = DevExpress.Data.ColumnSortOrder.Descending
        g.oView.ActiveFilterString = "[cod] = 'A1'"
        g.oView.DisableColumnSortFilter()
        Assert.Equal("", g.oView.ActiveFilterString)
        Assert.Equal(0, g.oView.SortedColumns.Count)
        Assert.Equal(3, g.oView.RowCount)
        g.oView.EnableColumnSortFilter()
        Assert.Equal(DevExpress.Data.ColumnSortOrder.Ascending, g.oView.Columns("cod").SortOrder)
        Assert.Equal(DevExpress.Data.ColumnSortOrder.Descending, g.oView.Columns("qta").SortOrder)
    End Sub

    <Fact>
    Public Sub CsvHoldsEveryFieldOfTheTableWithSemicolonsReplaced()
        Dim g = Griglia(2)
        Dim file = Path.Combine(dir, "r.csv")
        Assert.Empty(Messaggi(Sub() g.oView.SOLNONEXExportCSV(file, False)))
        Assert.Equal({"cod;des;qta;hid;prz;", "A1;Articolo 1;" & (1.5D).ToString() & ";h1;11;", "A0;Articolo 2,bis;3;h2;12;"}, System.IO.File.ReadAllLines(file))
    End Sub

    <Theory>
    <InlineData(3)>
    <InlineData(4)>
    <InlineData(9)>
    <InlineData(10)>
    <InlineData(12)>
    Public Sub EmptyGridExportsAFileWithoutError(tipo As Integer)
        Dim g = Griglia(0, False)
        Dim file = Path.Combine(dir, "vuota." & tipo)
        Assert.Empty(Messaggi(Sub() Esegui(g.oView, {"", "", "", "SOLNONEXExportXLS", "SOLNONEXExportHTML", "", "", "", "", "SOLNONEXExportRTF", "SOLNONEXExportPDF", "", "SOLNONEXExportCSV"}(tipo), file, False)))
        Assert.True(System.IO.File.Exists(file))
    End Sub

    <Theory>
    <InlineData("SOLNONEXExportXLS")>
    <InlineData("SOLNONEXExportHTML")>
    <InlineData("SOLNONEXExportRTF")>
    <InlineData("SOLNONEXExportPDF")>
    Public Sub ExportWritesAFileOfItsKindWithTheRows(metodo As String)
        Dim g = Griglia(2)
        Dim file = Path.Combine(dir, "r.out")
        Assert.Empty(Messaggi(Sub() Esegui(g.oView, metodo, file, False)))
        Dim contenuto = System.Text.Encoding.UTF8.GetString(System.IO.File.ReadAllBytes(file))
        Select Case metodo
            Case "SOLNONEXExportXLS"
                Using fs = System.IO.File.OpenRead(file)
                    Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheetAt(0)
                    Assert.Equal("Quantita", sheet.GetRow(0).GetCell(2).StringCellValue)
                    Assert.Equal("Articolo 2;bis", sheet.GetRow(2).GetCell(1).StringCellValue)
                    Assert.Equal(3.0, sheet.GetRow(2).GetCell(2).NumericCellValue)
                End Using
            Case "SOLNONEXExportHTML"
                Assert.Contains("<th>Descrizione</th>", contenuto)
                Assert.Contains("<td>Articolo 2;bis</td>", contenuto)
            Case "SOLNONEXExportRTF"
                Assert.StartsWith("{\rtf1", contenuto)
                Assert.Contains("Articolo 2;bis\cell", contenuto)
            Case "SOLNONEXExportPDF"
                Assert.StartsWith("%PDF-", contenuto)
                Assert.Contains("%%EOF", contenuto)
        End Select
        Assert.DoesNotContain("Nascosta", contenuto)
    End Sub

    <Fact>
    Public Sub EnterOnTheLastVisibleColumnWrapsToTheFirstWithHiddenColumns()
        Dim g = Griglia(2)
        g.oView.FocusedColumn = g.oView.Columns("prz")
        g.oView.SOLNONEXMoveNextColunn()
        Assert.Equal(0, g.oView.FocusedColumn.VisibleIndex)
    End Sub

    <Fact>
    Public Sub FirstNumberReceivedSetsTheColumnDecimals()
        Dim g = Griglia(0)
        frm.AggiustaFormatCella(g, "qta", "3,25")
        Assert.Equal("1.50", (1.5D).ToString(g.oView.Columns("qta").ColumnEdit.DisplayFormat.FormatString, Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub GroupingMovesTheSideMenuBelowTheGroupPanelAndBack()
        Dim g = Griglia(3)
        g.oView.Columns("cod").Group()
        Assert.Equal(1, g.oView.GroupCount)
        Assert.Equal(24 + 21, g.oMenuVert.Top)
        g.oView.ClearGrouping()
        Assert.Equal(24, g.oMenuVert.Top)
    End Sub

    Private Shared Function Esegui(obj As Object, nome As String, ParamArray args() As Object) As Object
        Return CallByName(obj, nome, CallType.Method, args)
    End Function

    <Fact>
    Public Sub TotalsOnAndOffLeaveAGridWithoutNewRowWithoutIt()
        Dim g = Griglia(3)
        g.oView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        g.oView.AbilidaDisabilitaSortFilter(True)
        g.oView.AbilidaDisabilitaSortFilter(True)
        Assert.False(g.oView.bColumnfilter)
        Assert.Equal(DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None, g.oView.OptionsView.NewItemRowPosition)
    End Sub

    <Fact>
    Public Sub AGridHiddenBeforeTheAutocompletePopupExistsHides()
        ' frmMain makes the popup in its Shown event.
        frm.frmAuto = Nothing
        Dim g = Griglia(1)
        g.Visible = False
        Assert.False(g.Visible)
    End Sub
End Class
