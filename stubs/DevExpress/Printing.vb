' Stand-in for DevExpress built on plain Windows Forms: the grid exports and the printing classes.
' Every export takes the visible columns and the rows as the grid shows them: HTML and RTF are
' written as text, XLS (Excel 97-2003) with NPOI and PDF with PdfSharpCore; printing and its preview
' go through System.Drawing.Printing.
Imports System.Net
Imports System.Drawing.Printing

Namespace DevExpress.XtraExport

    ''' <summary>Destination of a grid export.</summary>
    Public Interface IExportProvider
        ReadOnly Property FileName As String
    End Interface

    Public Class ExportHtmlProvider
        Implements IExportProvider

        Public Sub New(fileName As String)
            _fileName = fileName
        End Sub

        Private ReadOnly _fileName As String

        Public ReadOnly Property FileName As String Implements IExportProvider.FileName
            Get
                Return _fileName
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Export

    ''' <summary>The visible columns and the rows of a view, as shown (texts) and as stored (values).</summary>
    Friend Class ExportTable
        Friend Headers As String() = {}
        Friend Widths As Integer() = {}
        Friend ReadOnly Texts As New List(Of String())
        Friend ReadOnly Values As New List(Of Object())
        ''' <summary>The footer's totals, when the view shows a footer with summaries; else Nothing.</summary>
        Friend FooterTexts As String()
        Friend FooterValues As Object()

        ''' <summary>Header row, rows, and the totals row if any.</summary>
        Friend Function AllTexts() As List(Of String())
            Dim rows As New List(Of String()) From {Headers}
            rows.AddRange(Texts)
            If FooterTexts IsNot Nothing Then rows.Add(FooterTexts)
            Return rows
        End Function
    End Class

    ''' <summary>Writes the rows of a grid view to an export provider.</summary>
    Public Class GridViewExportLink
        Private ReadOnly _view As Views.Base.ColumnView
        Private ReadOnly _provider As DevExpress.XtraExport.IExportProvider

        Friend Sub New(view As Views.Base.ColumnView, provider As DevExpress.XtraExport.IExportProvider)
            _view = view
            _provider = provider
        End Sub

        Public Property ExportCellsAsDisplayText As Boolean = True
        Public Property ExportAll As Boolean = True

        ''' <summary>Writes an HTML table of the visible columns and all rows, as displayed.</summary>
        Public Sub ExportTo(createFile As Boolean)
            If TypeOf _provider IsNot DevExpress.XtraExport.ExportHtmlProvider Then
                Throw New NotSupportedException("Only HTML export is available.")
            End If
            Dim rows = _view.GetDisplayTable().AllTexts()
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("<html><head><meta charset=""utf-8""></head><body><table border=""1"" cellspacing=""0"" cellpadding=""2"">")
            For r = 0 To rows.Count - 1
                Dim tag = If(r = 0, "th", "td")
                sb.Append("<tr>")
                For Each c In rows(r)
                    sb.Append("<" & tag & ">").Append(WebUtility.HtmlEncode(c)).Append("</" & tag & ">")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            System.IO.File.WriteAllText(_provider.FileName, sb.ToString(), System.Text.Encoding.UTF8)
        End Sub
    End Class

    ''' <summary>The XLS, RTF and PDF writers of the grid exports.</summary>
    Friend Module ExportWriters

        Private Function IsNumber(v As Object) As Boolean
            Return TypeOf v Is Decimal OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse
                   TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is UInteger OrElse TypeOf v Is ULong OrElse TypeOf v Is UShort OrElse TypeOf v Is SByte
        End Function

        ''' <summary>An Excel 97-2003 workbook: header row, one row per grid row (numbers and dates as such), the totals.</summary>
        Friend Sub WriteXls(t As ExportTable, path As String)
            Dim wb As New NPOI.HSSF.UserModel.HSSFWorkbook()
            Dim sheet = wb.CreateSheet("Sheet1")
            Dim boldFont = wb.CreateFont()
            boldFont.IsBold = True
            Dim bold = wb.CreateCellStyle()
            bold.SetFont(boldFont)
            Dim dateStyle = wb.CreateCellStyle()
            dateStyle.DataFormat = wb.CreateDataFormat().GetFormat("dd/mm/yyyy")
            Dim dateTimeStyle = wb.CreateCellStyle()
            dateTimeStyle.DataFormat = wb.CreateDataFormat().GetFormat("dd/mm/yyyy hh:mm")
            Dim header = sheet.CreateRow(0)
            For c = 0 To t.Headers.Length - 1
                Dim cell = header.CreateCell(c)
                cell.SetCellValue(t.Headers(c))
                cell.CellStyle = bold
                sheet.SetColumnWidth(c, Math.Min(255 * 256, (t.Widths(c) \ 7 + 2) * 256))
            Next
            Dim rows = t.Values.Count
            For r = 0 To rows + If(t.FooterValues Is Nothing, 0, 1) - 1
                Dim row = sheet.CreateRow(r + 1)
                Dim values = If(r < rows, t.Values(r), t.FooterValues)
                Dim texts = If(r < rows, t.Texts(r), t.FooterTexts)
                For c = 0 To t.Headers.Length - 1
                    Dim v = values(c)
                    Dim cell = row.CreateCell(c)
                    If IsNumber(v) Then
                        cell.SetCellValue(Convert.ToDouble(v))
                    ElseIf TypeOf v Is Boolean Then
                        cell.SetCellValue(DirectCast(v, Boolean))
                    ElseIf TypeOf v Is Date Then
                        cell.SetCellValue(DirectCast(v, Date))
                        cell.CellStyle = If(DirectCast(v, Date).TimeOfDay = TimeSpan.Zero, dateStyle, dateTimeStyle)
                    ElseIf texts(c) <> "" Then
                        cell.SetCellValue(texts(c))
                    End If
                    If r >= rows Then cell.CellStyle = bold
                Next
            Next
            Using fs As New System.IO.FileStream(path, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                wb.Write(fs)
            End Using
        End Sub

        Private Function RtfText(s As String) As String
            Dim sb As New System.Text.StringBuilder
            For Each ch In s
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case ChrW(13)
                    Case ChrW(10) : sb.Append("\line ")
                    Case Else
                        If AscW(ch) > 127 OrElse AscW(ch) < 0 Then
                            sb.Append("\u").Append(If(AscW(ch) > 32767, AscW(ch) - 65536, AscW(ch))).Append("?")
                        Else
                            sb.Append(ch)
                        End If
                End Select
            Next
            Return sb.ToString()
        End Function

        ''' <summary>A Rich Text Format document holding one table: header row, the rows, the totals.</summary>
        Friend Sub WriteRtf(t As ExportTable, path As String)
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fswiss Arial;}}\uc1\pard\f0\fs18")
            Dim rows = t.AllTexts()
            If t.Headers.Length > 0 Then
                For r = 0 To rows.Count - 1
                    sb.Append("\trowd\trgaph60")
                    Dim x = 0
                    For c = 0 To t.Headers.Length - 1
                        x += Math.Max(300, t.Widths(c) * 15)
                        sb.Append("\clbrdrt\brdrs\brdrw10\clbrdrl\brdrs\brdrw10\clbrdrb\brdrs\brdrw10\clbrdrr\brdrs\brdrw10\cellx").Append(x)
                    Next
                    sb.AppendLine()
                    sb.Append("\pard\intbl")
                    Dim bold = r = 0 OrElse (t.FooterTexts IsNot Nothing AndAlso r = rows.Count - 1)
                    For Each cellText In rows(r)
                        sb.Append(If(bold, "\b ", " ")).Append(RtfText(cellText)).Append(If(bold, "\b0", "")).Append("\cell")
                    Next
                    sb.AppendLine("\row")
                Next
            End If
            sb.AppendLine("\pard\par}")
            System.IO.File.WriteAllText(path, sb.ToString(), System.Text.Encoding.ASCII)
        End Sub

        ''' <summary>A PDF document (A4, landscape when the columns need it) with the table, its header on every page.</summary>
        Friend Sub WritePdf(t As ExportTable, path As String, font As Font)
            Dim doc As New PdfSharpCore.Pdf.PdfDocument()
            Dim size = font.SizeInPoints
            Dim regular, bold As PdfSharpCore.Drawing.XFont
            Try
                regular = New PdfSharpCore.Drawing.XFont(font.FontFamily.Name, size)
                bold = New PdfSharpCore.Drawing.XFont(font.FontFamily.Name, size, PdfSharpCore.Drawing.XFontStyle.Bold)
            Catch ex As Exception
                ' A family PdfSharpCore does not find among the installed fonts: the generic sans serif.
                regular = New PdfSharpCore.Drawing.XFont(FontFamily.GenericSansSerif.Name, size)
                bold = New PdfSharpCore.Drawing.XFont(FontFamily.GenericSansSerif.Name, size, PdfSharpCore.Drawing.XFontStyle.Bold)
            End Try
            Const margin As Double = 36
            Dim total = t.Widths.Sum() * 0.75
            Dim rowH = regular.GetHeight() * 1.6
            Dim rows = t.AllTexts()
            Dim r = 1
            Do
                Dim page = doc.AddPage()
                page.Size = PdfSharpCore.PageSize.A4
                If total > page.Width.Point - 2 * margin Then page.Orientation = PdfSharpCore.PageOrientation.Landscape
                Using gfx = PdfSharpCore.Drawing.XGraphics.FromPdfPage(page)
                    Dim usable = page.Width.Point - 2 * margin
                    Dim scale = If(total > usable, usable / total, 1.0)
                    Dim y = margin
                    Dim line = 0
                    Do
                        Dim cells = If(line = 0, rows(0), rows(r))
                        Dim f = If(line = 0 OrElse (t.FooterTexts IsNot Nothing AndAlso r = rows.Count - 1), bold, regular)
                        Dim x = margin
                        For c = 0 To cells.Length - 1
                            Dim w = t.Widths(c) * 0.75 * scale
                            Dim rect As New PdfSharpCore.Drawing.XRect(x, y, w, rowH)
                            If line = 0 Then gfx.DrawRectangle(PdfSharpCore.Drawing.XBrushes.LightGray, rect)
                            gfx.DrawRectangle(PdfSharpCore.Drawing.XPens.Gray, rect)
                            Dim text = cells(c)
                            Do While text <> "" AndAlso gfx.MeasureString(text & If(text = cells(c), "", "…"), f).Width > w - 4
                                text = text.Substring(0, text.Length - 1)
                            Loop
                            If text <> cells(c) Then text &= "…"
                            gfx.DrawString(text, f, PdfSharpCore.Drawing.XBrushes.Black, New PdfSharpCore.Drawing.XRect(x + 2, y, Math.Max(1, w - 4), rowH), PdfSharpCore.Drawing.XStringFormats.CenterLeft)
                            x += w
                        Next
                        y += rowH
                        If line > 0 Then r += 1
                        line += 1
                    Loop While r < rows.Count AndAlso y + rowH <= page.Height.Point - margin
                End Using
            Loop While r < rows.Count
            doc.Save(path)
        End Sub
    End Module

End Namespace

Namespace DevExpress.XtraPrinting

    Public Enum BrickAlignment
        None = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Class XlsExportOptionsEx
        Public Property ExportType As DevExpress.Export.ExportType = DevExpress.Export.ExportType.Default
    End Class

    Public Class PageHeaderArea
        Public Sub New(content As String(), font As Font, lineAlignment As BrickAlignment)
            Me.Content = content
            Me.Font = font
            Me.LineAlignment = lineAlignment
        End Sub

        Friend ReadOnly Property Content As String()
        Friend ReadOnly Property Font As Font
        Friend ReadOnly Property LineAlignment As BrickAlignment
    End Class

    Public Class PageFooterArea
        Inherits PageHeaderArea

        Public Sub New(content As String(), font As Font, lineAlignment As BrickAlignment)
            MyBase.New(content, font, lineAlignment)
        End Sub
    End Class

    Public Class PageHeaderFooter
        Public Sub New(header As PageHeaderArea, footer As PageFooterArea)
            Me.Header = header
            Me.Footer = footer
        End Sub

        Friend ReadOnly Property Header As PageHeaderArea
        Friend ReadOnly Property Footer As PageFooterArea
    End Class

    Public Class LinkCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Public Sub AddRange(links As Object())
            For Each l In links
                Add(l)
            Next
        End Sub
    End Class

    Public Class PrintingSystem
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Links As New LinkCollection
    End Class

    ''' <summary>
    ''' Prints a grid: the page header and footer areas and the table of its rows (its header row on
    ''' every page) on a System.Drawing.Printing document.
    ''' </summary>
    Public Class PrintableComponentLink
        Inherits System.ComponentModel.Component

        Public Property Component As Object
        Public Property PageHeaderFooter As Object
        Public Property Margins As Margins
        Public Property Landscape As Boolean
        Public Property PaperKind As PaperKind
        Public Property PrintingSystem As PrintingSystem

        Private _table As DevExpress.XtraGrid.Export.ExportTable
        Private _font As Font
        Private _doc As PrintDocument
        Private _paper As PaperSize
        Private _row As Integer

        ''' <summary>Takes the component's rows as they are now and sets up the pages.</summary>
        Public Sub CreateDocument()
            Dim grid = TryCast(Component, DevExpress.XtraGrid.GridControl)
            _table = If(grid?.DefaultView Is Nothing, New DevExpress.XtraGrid.Export.ExportTable, grid.DefaultView.GetDisplayTable())
            _font = If(grid Is Nothing, Control.DefaultFont, grid.Font)
            _doc = New PrintDocument With {.DocumentName = If(grid?.Name, "")}
            _doc.DefaultPageSettings.Landscape = Landscape
            If Margins IsNot Nothing Then _doc.DefaultPageSettings.Margins = Margins
            Dim paper As PaperSize = Nothing
            Try
                paper = _doc.PrinterSettings.PaperSizes.Cast(Of PaperSize)().FirstOrDefault(Function(p) p.Kind = PaperKind)
            Catch ex As InvalidPrinterException
                ' With no printer installed its paper sizes are unknown.
            End Try
            If paper Is Nothing AndAlso PaperKind = PaperKind.A4 Then paper = New PaperSize("A4", 827, 1169)
            If paper IsNot Nothing Then _doc.DefaultPageSettings.PaperSize = paper
            _paper = If(paper, New PaperSize("A4", 827, 1169))
            AddHandler _doc.BeginPrint, Sub() _row = 1
            AddHandler _doc.PrintPage, AddressOf PrintPage
        End Sub

        ''' <summary>
        ''' Shows the pages in a preview window, drawn on bitmaps (100 per inch) so that the preview
        ''' needs no printer; its Print button prints on the default printer.
        ''' </summary>
        Public Sub ShowPreview()
            If _doc Is Nothing Then CreateDocument()
            Dim ps = _doc.DefaultPageSettings
            Dim page = If(Landscape, New Rectangle(0, 0, _paper.Height, _paper.Width), New Rectangle(0, 0, _paper.Width, _paper.Height))
            Dim m = If(Margins, New Margins(100, 100, 100, 100))
            Dim marginBounds = Rectangle.FromLTRB(m.Left, m.Top, page.Width - m.Right, page.Height - m.Bottom)
            Dim pages As New List(Of Bitmap)
            _row = 1
            Dim more = True
            Do While more AndAlso pages.Count < 1000
                Dim bmp As New Bitmap(page.Width, page.Height)
                bmp.SetResolution(100, 100)
                Using g = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    Dim e As New PrintPageEventArgs(g, marginBounds, page, ps)
                    PrintPage(_doc, e)
                    more = e.HasMorePages
                End Using
                pages.Add(bmp)
            Loop
            Using form As New PreviewForm(pages, Sub() Print(New PrinterSettings().PrinterName))
                form.ShowDialog()
            End Using
            For Each p In pages
                p.Dispose()
            Next
        End Sub

        ''' <summary>Prints on the named printer; with no printer installed it throws InvalidPrinterException.</summary>
        Public Sub Print(printerName As String)
            If _doc Is Nothing Then CreateDocument()
            _doc.PrinterSettings.PrinterName = printerName
            _doc.Print()
        End Sub

        ''' <summary>The preview window: the pages one at a time, page buttons and Print.</summary>
        Private Class PreviewForm
            Inherits Form

            Private ReadOnly _pages As List(Of Bitmap)
            Private ReadOnly _picture As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = SystemColors.AppWorkspace}
            Private ReadOnly _label As New ToolStripLabel
            Private _index As Integer

            Friend Sub New(pages As List(Of Bitmap), print As Action)
                _pages = pages
                Text = "Print Preview"
                Size = New Size(1000, 720)
                StartPosition = FormStartPosition.CenterScreen
                ShowInTaskbar = False
                Dim bar As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden}
                bar.Items.Add(New ToolStripButton("Print", Nothing, Sub()
                                                                       Try
                                                                           print()
                                                                       Catch ex As InvalidPrinterException
                                                                           MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                                       End Try
                                                                   End Sub))
                bar.Items.Add(New ToolStripSeparator)
                bar.Items.Add(New ToolStripButton("◀", Nothing, Sub() ShowPage(_index - 1)))
                bar.Items.Add(_label)
                bar.Items.Add(New ToolStripButton("▶", Nothing, Sub() ShowPage(_index + 1)))
                bar.Items.Add(New ToolStripSeparator)
                bar.Items.Add(New ToolStripButton("Close", Nothing, Sub() Close()))
                Controls.Add(_picture)
                Controls.Add(bar)
                ShowPage(0)
            End Sub

            Private Sub ShowPage(index As Integer)
                _index = Math.Max(0, Math.Min(index, _pages.Count - 1))
                _picture.Image = _pages(_index)
                _label.Text = String.Format("Page {0} of {1}", _index + 1, _pages.Count)
            End Sub
        End Class

        Private Shared Sub DrawArea(g As Graphics, area As PageHeaderArea, bounds As Rectangle)
            If area Is Nothing Then Return
            For i = 0 To Math.Min(2, area.Content.Length - 1)
                Using sf As New StringFormat With {.Alignment = CType(i, StringAlignment), .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                    g.DrawString(area.Content(i), area.Font, Brushes.Black, bounds, sf)
                End Using
            Next
        End Sub

        ' One page: header and footer areas in the top and bottom margins, the header row, then as
        ' many rows as fit; columns beyond the right margin are cut.
        Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
            Dim g = e.Graphics
            Dim b = e.MarginBounds
            Dim hf = TryCast(PageHeaderFooter, PageHeaderFooter)
            If hf IsNot Nothing Then
                DrawArea(g, hf.Header, New Rectangle(b.Left, b.Top - hf.Header.Font.Height - 8, b.Width, hf.Header.Font.Height + 4))
                DrawArea(g, hf.Footer, New Rectangle(b.Left, b.Bottom + 4, b.Width, hf.Footer.Font.Height + 4))
            End If
            Dim t = _table
            Dim rows = t.AllTexts()
            Dim rowH = _font.Height + 6
            Dim y = b.Top
            Dim line = 0
            g.SetClip(b)
            Using bold As New Font(_font, FontStyle.Bold), sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
                Do While t.Headers.Length > 0 AndAlso (line = 0 OrElse _row < rows.Count) AndAlso y + rowH <= b.Bottom
                    Dim cells = If(line = 0, rows(0), rows(_row))
                    Dim isBold = line = 0 OrElse (t.FooterTexts IsNot Nothing AndAlso _row = rows.Count - 1)
                    Dim x = b.Left
                    For c = 0 To cells.Length - 1
                        ' Screen pixels (96 per inch) to hundredths of an inch.
                        Dim rect As New Rectangle(x, y, t.Widths(c) * 100 \ 96, rowH)
                        If line = 0 Then g.FillRectangle(Brushes.Gainsboro, rect)
                        g.DrawRectangle(Pens.Gray, rect)
                        g.DrawString(cells(c), If(isBold, bold, _font), Brushes.Black, New RectangleF(rect.X + 2, rect.Y, rect.Width - 4, rect.Height), sf)
                        x += rect.Width
                    Next
                    y += rowH
                    If line > 0 Then _row += 1
                    line += 1
                Loop
            End Using
            g.ResetClip()
            e.HasMorePages = t.Headers.Length > 0 AndAlso _row < rows.Count
        End Sub
    End Class

End Namespace
