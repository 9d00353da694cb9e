' Stand-in for DevExpress built on plain Windows Forms: grid export (HTML) and the printing
' classes. Printing and the XLS, RTF and PDF exports come in a later version of the stand-in.
Imports System.Net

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
            Dim table = _view.GetDisplayTable()
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("<html><head><meta charset=""utf-8""></head><body><table border=""1"" cellspacing=""0"" cellpadding=""2"">")
            sb.Append("<tr>")
            For Each h In table.Headers
                sb.Append("<th>").Append(WebUtility.HtmlEncode(h)).Append("</th>")
            Next
            sb.AppendLine("</tr>")
            For Each r In table.Rows
                sb.Append("<tr>")
                For Each c In r
                    sb.Append("<td>").Append(WebUtility.HtmlEncode(c)).Append("</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            System.IO.File.WriteAllText(_provider.FileName, sb.ToString(), System.Text.Encoding.UTF8)
        End Sub
    End Class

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

    ''' <summary>Prints a component; printing comes in a later version of the stand-in.</summary>
    Public Class PrintableComponentLink
        Inherits System.ComponentModel.Component

        Public Property Component As Object
        Public Property PageHeaderFooter As Object
        Public Property Margins As System.Drawing.Printing.Margins
        Public Property Landscape As Boolean
        Public Property PaperKind As System.Drawing.Printing.PaperKind
        Public Property PrintingSystem As PrintingSystem

        Public Sub CreateDocument()
        End Sub

        Public Sub ShowPreview()
            Throw New NotSupportedException("Print preview is not available yet.")
        End Sub

        Public Sub Print(printerName As String)
            Throw New NotSupportedException("Printing is not available yet.")
        End Sub
    End Class

End Namespace
