' Stand-in for DevExpress built on plain Windows Forms: rich text editor on RichTextBox. HtmlText
' is kept as HTML and shown as text (tags removed, <br> and paragraphs as line breaks).
Imports System.Text.RegularExpressions

Namespace DevExpress.XtraRichEdit

    Public Enum RichEditViewType
        Simple = 0
        Draft = 1
        PrintLayout = 2
    End Enum

    Public Enum DocumentCapability
        [Default] = 0
        Disabled = 1
        Enabled = 2
        Hidden = 3
    End Enum

    Public Class BehaviorOptions
        Public Property CreateNew As DocumentCapability = DocumentCapability.Default
    End Class

    Public Class CopyPasteOptions
        Public Property MaintainDocumentSectionSettings As Boolean = True
    End Class

    Public Class FieldOptions
        Public Property UpdateDocVariablesBeforeCopy As Boolean
        Public Property UpdateDocVariablesBeforePrint As Boolean
        Public Property UseCurrentCultureDateTimeFormat As Boolean = True
    End Class

    Public Class MailMergeOptions
        Public Property KeepLastParagraph As Boolean = True
    End Class

    Public Class HtmlExportOptions
        ''' <summary>Text written for a tab character when HtmlText is produced.</summary>
        Public Property TabMarker As String = vbTab
    End Class

    Public Class ExportOptions
        Public ReadOnly Property Html As New HtmlExportOptions
    End Class

    Public Class RichEditControlOptions
        Public ReadOnly Property Behavior As New BehaviorOptions
        Public ReadOnly Property CopyPaste As New CopyPasteOptions
        Public ReadOnly Property Fields As New FieldOptions
        Public ReadOnly Property MailMerge As New MailMergeOptions
        Public ReadOnly Property Export As New ExportOptions
    End Class

    Public Class RichEditView
        Private ReadOnly _owner As RichEditControl
        Private _padding As DevExpress.Portable.PortablePadding

        Friend Sub New(owner As RichEditControl)
            _owner = owner
        End Sub

        ''' <summary>Space between the control border and the text.</summary>
        Public Property Padding As DevExpress.Portable.PortablePadding
            Get
                Return _padding
            End Get
            Set(value As DevExpress.Portable.PortablePadding)
                _padding = value
                _owner.Padding = value.ToPadding()
            End Set
        End Property
    End Class

    Public Class RichEditViewRepository
        Friend Sub New(owner As RichEditControl)
            DraftView = New RichEditView(owner)
            SimpleView = New RichEditView(owner)
        End Sub

        Public ReadOnly Property DraftView As RichEditView
        Public ReadOnly Property SimpleView As RichEditView
    End Class

    Public Class RichEditControl
        Inherits RichTextBox

        Private ReadOnly _options As New RichEditControlOptions
        Private ReadOnly _views As RichEditViewRepository
        Private _html As String = ""
        Private _htmlShownText As String = ""

        Public Sub New()
            _views = New RichEditViewRepository(Me)
        End Sub

        Public Property ActiveViewType As RichEditViewType = RichEditViewType.Simple
        Public Property EnableToolTips As Boolean

        Public ReadOnly Property Options As RichEditControlOptions
            Get
                Return _options
            End Get
        End Property

        Public ReadOnly Property Views As RichEditViewRepository
            Get
                Return _views
            End Get
        End Property

        ''' <summary>
        ''' The document as HTML. Text set through HtmlText comes back unchanged until the user edits
        ''' it; edited text is returned as simple HTML.
        ''' </summary>
        Public Property HtmlText As String
            Get
                If Text = _htmlShownText Then Return _html
                Dim body = System.Net.WebUtility.HtmlEncode(Text).Replace(vbTab, _options.Export.Html.TabMarker)
                body = body.Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace(vbCr, "<br>")
                Return "<html><body>" & body & "</body></html>"
            End Get
            Set(value As String)
                _html = If(value, "")
                Dim t = Regex.Replace(_html, "<(head|style|script)[^>]*>.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                t = Regex.Replace(t, "<br\s*/?>|</p\s*>|</div\s*>|</li\s*>|</tr\s*>", vbLf, RegexOptions.IgnoreCase)
                t = Regex.Replace(t, "<[^>]+>", "")
                t = Regex.Replace(t, "[\r\n]+$", "")
                Text = System.Net.WebUtility.HtmlDecode(t)
                _htmlShownText = Text
            End Set
        End Property
    End Class

End Namespace
