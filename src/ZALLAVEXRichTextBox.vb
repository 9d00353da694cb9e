''' <summary>
''' Rich text box with a Font and Color context menu, drop support and the same focus handling as
''' ZALLAVEXTextBox.
''' </summary>
Public Class ZALLAVEXRichTextBox
    Inherits RichTextBox

    ''' <summary>
    ''' Text as it was when the box last gained focus; Enter overwrites it each time.
    ''' </summary>
    Public strTextEnter As String = ""

    ''' <summary>
    ''' The context menu holds Font at index 0 and Color at index 1, and the handlers are wired by
    ''' index, so reordering the Add calls swaps what each item opens. AllowDrop is on from the
    ''' start, which DragEnter needs before it will offer a copy.
    ''' </summary>
    Public Sub New()
        AllowDrop = True
        Me.ContextMenu = New ContextMenu()
        Me.ContextMenu.MenuItems.Add("Font")
        Me.ContextMenu.MenuItems.Add("Color")
        AddHandler Me.ContextMenu.MenuItems(0).Click, AddressOf Font_Click
        AddHandler Me.ContextMenu.MenuItems(1).Click, AddressOf Color_Click
    End Sub

    Private Sub Color_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using col As New ZALLAVEXColorDialog()
            ' The dialog opens on the selection's current colour, and Cancel leaves the selection
            ' untouched.
            col.Color = Me.SelectionColor
            If col.ShowDialog() = DialogResult.OK Then
                Me.SelectionColor = col.Color
            End If
        End Using
    End Sub

    Private Sub Font_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using fnt As New ZALLAVEXFontDialog()
            ' The dialog opens on the selection's font. Only OK applies the choice, to the
            ' selected text or, with nothing selected, to new typing at the caret.
            fnt.Font = Me.SelectionFont
            fnt.ShowApply = True
            If fnt.ShowDialog() = DialogResult.OK Then
                Me.SelectionFont = fnt.Font
            End If
        End Using
        ' Focus returns to the box after the dialog closes, whether it was accepted or cancelled.
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Shadows the base Rtf so callers can assign any string. RichTextBox rejects malformed RTF
    ''' with an exception, and the catch then shows the value as plain text: for example, "abc"
    ''' becomes the visible text instead of failing.
    ''' </summary>
    Public Shadows Property Rtf As String
        Get
            Return MyBase.Rtf
        End Get
        Set(ByVal value As String)
            Try
                MyBase.Rtf = value
            Catch ex As Exception
                MyBase.Text = value
            End Try
        End Set
    End Property

    Private Sub ZALLAVEXRichTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        ' When the box is disabled, the owning form's autocomplete popup and smart-art are hidden.
        ' If the host is not a frmMain the cast throws, and the empty catch lets it pass.
        If Not Me.Enabled Then
            Try
                If Me.FindForm() IsNot Nothing Then
                    CType(Me.FindForm(), frmMain).frmAuto.Hide()
                    CType(Me.FindForm(), frmMain).NascondSmartArt()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub ZALLAVEXRichTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Pale yellow (full red and green, blue 155) marks the focused box, and Leave sets it back
        ' to white.
        Me.BackColor = Color.FromArgb(255, 255, 255, 155)
        strTextEnter = Me.Text
        If Not Me.FindForm Is Nothing Then
            If TypeOf Me.FindForm Is frmMain Then
                ' Clears the form's key buffer and barcode-reading flag, and only when the host
                ' really is a frmMain.
                CType(Me.FindForm(), frmMain).strKeyDown = ""
                CType(Me.FindForm(), frmMain).bInReadBarcode = False
            End If
        End If
        If Me.Enabled And Me.Visible Then
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
    End Sub
    ''' <summary>
    ''' The keyboard check runs again on release, so a click into a box that already has focus,
    ''' which raises no Enter, still brings the keyboard up.
    ''' </summary>
    Public Sub ZALLAVEXRichTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Me.Enabled And Me.Visible Then
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
    End Sub

    ' MIA PROPRIETA' AGGIUNTIVA
    Public nMaxLen As Integer
    ''' <summary>
    ''' Any key, including navigation keys, hides the form's autocomplete popup and smart-art.
    ''' </summary>
    Private Sub ZALLAVEXRichTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If Me.FindForm() IsNot Nothing Then
                CType(Me.FindForm(), frmMain).frmAuto.Hide()
                CType(Me.FindForm(), frmMain).NascondSmartArt()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ZALLAVEXRichTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = Color.White
        ' An nMaxLen of 0 means no limit, and MaxLength is then left as it is. Otherwise the limit
        ' is reapplied on every Leave.
        If nMaxLen <> 0 Then Me.MaxLength = nMaxLen
    End Sub

    Private Sub ZALLAVEXRichTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Copy is offered only while AllowDrop is set. Otherwise the effect stays None and the
        ' drop is refused.
        If Me.AllowDrop Then e.Effect = DragDropEffects.Copy
    End Sub
    ''' <summary>
    ''' Same drop rules as ZALLAVEXTextBox: first file path or text, trimmed to fit nMaxLen, replacing
    ''' the selection, and ignored if only whitespace.
    ''' </summary>
    Private Sub ZALLAVEXRichTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Any exception during the drop is swallowed, leaving the text unchanged.
        Try
            Dim ResultText As String = ""
            ' A file drop yields an array of paths, and the first path wins. Anything else is read
            ' as text, and a missing text format gives Nothing, which Visual Basic compares equal
            ' to "" and so skips.
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())

            If files IsNot Nothing AndAlso files.Length > 0 Then
                ResultText = files(0)
            Else
                ResultText = CStr(e.Data.GetData(DataFormats.Text))
            End If

            If ResultText <> "" And Me.Enabled Then
                If nMaxLen <> 0 Then
                    ' Worked example: with 8 characters, 2 of them selected, and nMaxLen 10,
                    ' dropping 6 characters gives 8 + 6 - 2 = 12, which is over 10, so only the
                    ' first 10 - 8 + 2 = 4 are kept.
                    If Me.Text.Length + ResultText.Length - Me.SelectionLength > nMaxLen Then
                        ResultText = ResultText.Substring(0, nMaxLen - Me.Text.Length + Me.SelectionLength)
                    End If
                End If
                If ResultText.Trim <> "" Then
                    ' Only the selection is replaced, so the rest keeps its fonts and colours.
                    Me.SelectedText = ResultText
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ZALLAVEXRichTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        ' If Ctrl and Shift are held and Alt is not when the button goes down, the box is handed
        ' to frmMain.CtrlShiftClick. The cast assumes the host form is a frmMain.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Not (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub
End Class
