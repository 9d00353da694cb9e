' Stand-in for DevExpress built on plain Windows Forms: tab control and tab pages on TabControl and
' TabPage. A hidden page (PageVisible = False) is taken out of the tab strip and put back at its
' place when shown again.
Namespace DevExpress.XtraTab

    Public Class TabPageChangedEventArgs
        Inherits EventArgs

        Public Sub New(page As XtraTabPage)
            Me.Page = page
        End Sub

        Public ReadOnly Property Page As XtraTabPage
    End Class

    Public Class PageAppearance
        Public ReadOnly Property Header As New DevExpress.Utils.AppearanceObject
    End Class

    Public Class XtraTabControl
        Inherits TabControl

        Private ReadOnly _appearancePage As New PageAppearance

        Public Sub New()
            AddHandler _appearancePage.Header.Changed, AddressOf HeaderAppearanceChanged
        End Sub

        ''' <summary>Appearance of the tab headers; Header.Font is the font of the captions.</summary>
        Public ReadOnly Property AppearancePage As PageAppearance
            Get
                Return _appearancePage
            End Get
        End Property

        ' The captions are drawn with the header font, so the pages keep their own font.
        Private Sub HeaderAppearanceChanged(sender As Object, e As EventArgs)
            Dim header = _appearancePage.Header
            If Not header.Options.UseFont Then Return
            DrawMode = TabDrawMode.OwnerDrawFixed
            Dim w = 20
            For Each p As TabPage In TabPages
                w = Math.Max(w, TextRenderer.MeasureText(p.Text, header.Font).Width + 12)
            Next
            ItemSize = New Size(w, header.Font.Height + 8)
            Invalidate()
        End Sub

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            MyBase.OnDrawItem(e)
            If e.Index < 0 OrElse e.Index >= TabPages.Count Then Return
            Dim page = TabPages(e.Index)
            Dim font = If(_appearancePage.Header.Options.UseFont, _appearancePage.Header.Font, Me.Font)
            e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds)
            TextRenderer.DrawText(e.Graphics, page.Text, font, e.Bounds, If(page.Enabled, SystemColors.ControlText, SystemColors.GrayText),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub

        Public Event SelectedPageChanged As EventHandler(Of TabPageChangedEventArgs)

        ' Every page ever added, in order, including hidden ones.
        Private ReadOnly _allPages As New List(Of XtraTabPage)

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso TabPages.Contains(value) Then SelectedTab = value
            End Set
        End Property

        Public Property SelectedTabPageIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value < TabPages.Count Then SelectedIndex = value
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page = TryCast(e.Control, XtraTabPage)
            If page Is Nothing Then Return
            page.Owner = Me
            If Not _allPages.Contains(page) Then _allPages.Add(page)
            If Not page.PageVisible Then TabPages.Remove(page)
        End Sub

        Protected Overrides Sub OnSelecting(e As TabControlCancelEventArgs)
            MyBase.OnSelecting(e)
            Dim page = TryCast(e.TabPage, XtraTabPage)
            If page IsNot Nothing AndAlso Not page.PageEnabled Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(SelectedTabPage))
        End Sub

        Friend Sub SetPageVisible(page As XtraTabPage, visible As Boolean)
            If visible Then
                If TabPages.Contains(page) Then Return
                ' Put the page back after the nearest earlier page that is still shown.
                Dim insertAt = 0
                For Each p In _allPages
                    If p Is page Then Exit For
                    If TabPages.Contains(p) Then insertAt = TabPages.IndexOf(p) + 1
                Next
                TabPages.Insert(insertAt, page)
            Else
                If TabPages.Contains(page) Then TabPages.Remove(page)
            End If
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Private _visible As Boolean = True
        Friend Owner As XtraTabControl

        ''' <summary>The tab control the page belongs to, shown or hidden.</summary>
        Public ReadOnly Property TabControl As XtraTabControl
            Get
                Return If(TryCast(Parent, XtraTabControl), Owner)
            End Get
        End Property

        Public Property PageVisible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                TabControl?.SetPageVisible(Me, value)
            End Set
        End Property

        Public Property PageEnabled As Boolean
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property
    End Class

End Namespace
