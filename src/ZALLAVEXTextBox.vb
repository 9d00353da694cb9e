' Extends the WinForms TextBox so that a type chosen through setType drives alignment, drop
' acceptance and key handling. Number fields are right-aligned and turn '.' into ',' under Italian
' culture, date fields step the date with '+', '-' and '.', and memo fields keep Tab and Enter and
' open an enlarged editor on Alt+F1. Entering the box selects the text (except memos), tints the
' box, snapshots the text and resets the form's key buffer, and Leave restores white and
' MaxLength. On frmMain, the arrow keys and Enter drive the form's autocomplete popup frmAuto.
' Drops insert the first file path or the text at the selection, clipped to nMaxLen.
Imports System.ComponentModel

''' <summary>
''' Text box whose behaviour follows the type given to setType: "NTSNUMBER" for numbers, "DataBox"
''' for dates, "M" for memos, "NTSTEXT" otherwise.
''' </summary>
Public Class ZALLAVEXTextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Behaviour type, read back through SOLNONEXTipo. setType writes "NTSNUMBER", "DataBox", "M"
    ''' or "NTSTEXT", and KeyPress tests for "NTSNUMBER" and "DataBox".
    ''' </summary>
    Private _strtipo As String = "NTSTEXT"
    Public oCmdZoom As ZALLAVEXButton = Nothing
    Public SOLNONEXSmartArt As Integer = -1
    Public SOLNONEXSmartArt_New As Boolean = True
    Public SOLNONEXSmartArt_Open As Boolean = True
    Public SOLNONEXSmartArt_Zoom As Boolean = True
    Public SOLNONEXSmartArt_Recent As Boolean = True
    Public SOLNONEXSmartArt_Menu As Boolean = True

    '==========================================================================================================================================
    ' MIA PROPRIETA' AGGIUNTIVA
    '==========================================================================================================================================
    Public strZoomTable As String = ""
    Public strTextEnter As String = ""
    ''' <summary>
    ''' Length limit that Leave copies into MaxLength and DragDrop uses to clip drops; 0 means no
    ''' limit in both places.
    ''' </summary>
    Public nMaxLen As Integer
    ''' <summary>
    ''' Enter arms this flag and the first MouseUp clears it, so only the click that brings focus
    ''' selects the whole text, and later clicks place the caret normally.
    ''' </summary>
    Private bSelectAllOnMouseUp As Boolean = True
    ''' <summary>
    ''' Set by callers and independent of setType's "MEMO". When true, the box keeps Tab and Enter,
    ''' skips select-all and answers Alt+F1.
    ''' </summary>
    Public bMemo As Boolean = False
    Public TipoDatetime As String = "-"
    '==========================================================================================================================================
    ' IMPOSTAZIONE TIPO 
    '==========================================================================================================================================
    Public Sub setType(ByVal strTipo As String)
        ' Every type gets a single-line border. Drop acceptance is decided here from Enabled and
        ' ReadOnly as they are at call time, and it is not revisited if they change later.
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Select Case strTipo
            ' "NUMERIC" is folded into the same code as "NTSNUMBER", and numbers are
            ' right-aligned.
            Case "NTSNUMBER", "NUMERIC"
                _strtipo = "NTSNUMBER"
                Me.TextAlign = HorizontalAlignment.Right
            Case "NTSDATETIME", "DATE"
                ' Date fields store "DataBox", which KeyPress tests to enable the date keys and the
                ' date picker (frmMain_MouseUP) asks SOLNONEXTipo for.
                _strtipo = "DataBox"
                TipoDatetime = "-"
            Case "NTSBARCODE"
                ' Barcodes behave as plain text but accept drops even when read-only.
                _strtipo = "NTSTEXT"
                If Me.Enabled Then Me.AllowDrop = True
            Case Else
                ' "MEMO" switches the type to "M". Any other name leaves the current type as it
                ' was, so after setType("NUMERIC"), a later setType("NTSTEXT") keeps "NTSNUMBER".
                If strTipo = "MEMO" Then _strtipo = "M"
                If Me.Enabled And Not Me.ReadOnly Then Me.AllowDrop = True
        End Select
    End Sub
    '==========================================================================================================================================
    ' TIPO 
    '==========================================================================================================================================
    Public Function SOLNONEXTipo() As String
        Return _strtipo
    End Function
    '==========================================================================================================================================
    ' CAMPO ABILITATO
    '==========================================================================================================================================
    Private Sub ZALLAVEXTextBox_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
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
    '==========================================================================================================================================
    ' ENTER CAMPO 
    '==========================================================================================================================================
    Private Sub ZALLAVEXTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Memos skip select-all, so entering one does not leave its whole text under the next
        ' keystroke.
        If Me.bMemo = False Then Me.SelectAll()
        Me.BackColor = Color.FromArgb(255, 255, 255, 155)
        strTextEnter = Me.Text
        If Not Me.Parent Is Nothing Then
            If Not Me.Parent.Parent Is Nothing Then
                ' The search box txtFind inside the CRIDATI container gets the caret at the end
                ' instead, which undoes the select-all above.
                If Me.Name = "txtFind" And Me.Parent.Parent.Name = "CRIDATI" Then Me.SelectionStart = Me.Text.Length
            End If
        End If

        If Not Me.FindForm Is Nothing Then
            If TypeOf Me.FindForm Is frmMain Then
                CType(Me.FindForm, frmMain).strKeyDown = ""
                CType(Me.FindForm, frmMain).bInReadBarcode = False
            End If
        End If
        If Me.Enabled And Me.Visible Then
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
        ' Re-arms the one-shot select-all for the mouse release that follows a click into the box.
        bSelectAllOnMouseUp = True
    End Sub
    Private Sub SOLNONEXTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Not (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub
    Public Sub SOLNONEXTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If bSelectAllOnMouseUp Then
            ' The click that gave focus has already collapsed the selection to a caret, so the
            ' whole text is selected again here, unless the user dragged out a selection or the
            ' box is a memo.
            If Me.SelectionLength = 0 And Me.bMemo = False Then Me.SelectAll()
            bSelectAllOnMouseUp = False
        End If
        If Me.Enabled And Me.Visible Then
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
    End Sub
    Private Sub ZALLAVEXTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' And binds tighter than Or, so this matches F5 alone, Alt+F2 or Alt+F3, each without
        ' Shift or Control. All three hide the popup and smart-art.
        If e.KeyCode = Keys.F5 And Not e.Shift And Not e.Control And Not e.Alt _
        Or e.KeyCode = Keys.F2 And Not e.Shift And Not e.Control And e.Alt _
        Or e.KeyCode = Keys.F3 And Not e.Shift And Not e.Control And e.Alt Then
            Try
                If Me.FindForm() IsNot Nothing Then
                    CType(Me.FindForm(), frmMain).frmAuto.Hide()
                    CType(Me.FindForm(), frmMain).NascondSmartArt()
                End If
            Catch ex As Exception
            End Try
        End If
        ' Outside frmMain (no form, or the memo editor's own box), only Enter is swallowed on
        ' non-memo fields. The memo editor and autocomplete keys below run only on frmMain.
        ' Swallowing needs SuppressKeyPress: with Handled alone the Enter character still reaches
        ' the (multiline) box as a new line.
        If Not TypeOf Me.FindForm Is frmMain Then
            If e.KeyCode = Keys.Enter And Me.bMemo = False Then
                e.SuppressKeyPress = True
            End If
        Else
            If Me.bMemo AndAlso Me.FindForm Is Nothing = False Then
                ' Alt+F1, without Control, opens the enlarged memo editor.
                If e.Alt AndAlso Not e.Control AndAlso e.KeyCode = Keys.F1 Then
                    e.Handled = True
                    ShowBigBox()
                End If
            End If
            ' Down and Up with no modifiers move the autocomplete highlight only while the popup
            ' is showing. Otherwise they fall through to normal caret movement.
            If e.KeyCode = Keys.Down And Not e.Alt And Not e.Control And Not e.Shift Then
                If CType(Me.FindForm(), frmMain).frmAuto.Visible Then
                    CType(Me.FindForm(), frmMain).AutocompletaSpostaGiu()
                    e.Handled = True
                    Exit Sub
                End If
            End If
            If e.KeyCode = Keys.Up And Not e.Alt And Not e.Control And Not e.Shift Then
                If CType(Me.FindForm(), frmMain).frmAuto.Visible Then
                    CType(Me.FindForm(), frmMain).AutocompletaSpostaSu()
                    e.Handled = True
                    Exit Sub
                End If
            End If
            ' Enter while the popup shows accepts the highlighted value (only if the grid has
            ' rows), closes the popup and swallows the key. Without the popup, non-memo fields
            ' swallow Enter and memos keep it as a new line.
            If e.KeyCode = Keys.Enter And Not e.Alt And Not e.Control And Not e.Shift Then
                If CType(Me.FindForm(), frmMain).frmAuto.Visible Then
                    If CType(Me.FindForm(), frmMain).frmAuto.grvData.RowCount > 0 Then
                        Me.Text = CType(Me.FindForm(), frmMain).frmAuto.GetCurrentValue
                    End If
                    CType(Me.FindForm(), frmMain).frmAuto.Hide()
                    e.SuppressKeyPress = True
                    Exit Sub
                Else
                    If Me.bMemo = False Then
                        e.SuppressKeyPress = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Whatever frmMain.SOLNONEXBigBox returns replaces Text. The fifth argument is True for
    ''' read-only memos and otherwise the inverse of Enabled. The host form has to be a frmMain.
    ''' </summary>
    Public Sub ShowBigBox()
        If Me.bMemo AndAlso Me.ReadOnly Then
            Me.Text = CType(Me.FindForm(), frmMain).SOLNONEXBigBox(Me.Text, "Memo", Me.nMaxLen, True, True, False)
        Else
            Me.Text = CType(Me.FindForm(), frmMain).SOLNONEXBigBox(Me.Text, "Memo", Me.nMaxLen, True, Not Me.Enabled, False)
        End If
    End Sub

    Private Sub ZALLAVEXTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = Color.White
        ' Restores the limit that KeyPress lifts by setting MaxLength to 0.
        If nMaxLen <> 0 Then Me.MaxLength = nMaxLen
    End Sub

    Public Sub ZALLAVEXTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Non-memo fields swallow a typed Tab character.
        If Me.bMemo = False And CStr(e.KeyChar) = vbTab Then
            e.Handled = True
            Exit Sub
        End If
        ' PUNTO->VIRGOLA
        If CStr(e.KeyChar) = "." Then
            ' The '.' becomes ',' only under the it-IT culture, in number fields, and only when
            ' the current text already reads as a number, so in an empty field a leading '.' is
            ' typed as is.
            If System.Threading.Thread.CurrentThread.CurrentCulture.ToString = "it-IT" And IsNumeric(Me.Text) And _strtipo = "NTSNUMBER" Then
                If IsNumeric(Me.Text) Then
                    e.KeyChar = ","c
                End If
            End If
        ElseIf Val(e.KeyChar) = 0 And CStr(e.KeyChar) <> "0" And Asc(e.KeyChar) <> 8 And _strtipo = "NTSNUMBER" Then
            Me.MaxLength = 0
        End If

        If _strtipo = "DataBox" And Me.Enabled And Me.Visible Then
            Select Case e.KeyChar.ToString
                ' In date fields, '+' steps one day back and '-' one day forward, written with the
                ' current culture's short date format. An empty field starts from yesterday or
                ' tomorrow.
                Case "+"
                    If Me.Text.Trim = "" Then
                        Me.Text = Date.Now.AddDays(-1).ToShortDateString
                    ElseIf IsDate(Me.Text) Then
                        ' A date on or before the lower bound coded here is set to that bound, so
                        ' repeated '+' stops there.
                        If CDate(Me.Text) > New Date(1900, 1, 1) Then
                            Me.Text = CDate(Me.Text).AddDays(-1).ToShortDateString
                        Else
                            Me.Text = New Date(1900, 1, 1).ToShortDateString
                        End If
                    Else
                        ' Text that is not a date leaves the key unhandled, so '+' or '-' is typed
                        ' as an ordinary character.
                        Exit Sub
                    End If
                    e.Handled = True
                    Exit Sub
                Case "-"
                    If Me.Text.Trim = "" Then
                        Me.Text = Date.Now.AddDays(1).ToShortDateString
                    ElseIf IsDate(Me.Text) Then
                        ' The same clamp applies at the upper bound for '-'.
                        If CDate(Me.Text) < New Date(2099, 12, 31) Then
                            Me.Text = CDate(Me.Text).AddDays(1).ToShortDateString
                        Else
                            Me.Text = New Date(2099, 12, 31).ToShortDateString
                        End If
                    Else
                        Exit Sub
                    End If
                    e.Handled = True
                    Exit Sub
                ' Whatever the field held, '.' leaves today's date in it, and the dot itself is
                ' not typed.
                Case "."
                    If Me.Text = Date.Now.ToShortDateString Then
                        Me.Text = Date.Now.AddDays(-1).ToShortDateString
                    End If
                    Me.Text = Date.Now.ToShortDateString
                    e.Handled = True
                    Exit Sub
            End Select
        End If
    End Sub
    Private Sub SOLNONEXTextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If SOLNONEXSmartArt <> -1 And Not Me.FindForm() Is Nothing Then
        End If
    End Sub
    Private Sub SOLNONEXTextBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If Me.AllowDrop Then e.Effect = DragDropEffects.Copy
    End Sub
    Private Sub SOLNONEXTextBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Any exception during the drop is swallowed, and the text stays as it was.
        Try
            Dim ResultText As String = ""
            ' The first file path wins; otherwise the dropped text is used, and Nothing is skipped
            ' like an empty string.
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())

            If files IsNot Nothing AndAlso files.Length > 0 Then
                ResultText = files(0)
            Else
                ResultText = CStr(e.Data.GetData(DataFormats.Text))
            End If

            If ResultText <> "" And Me.Enabled Then
                If nMaxLen <> 0 Then
                    ' Clipping works as in the rich box, keeping nMaxLen - Text.Length +
                    ' SelectionLength characters: with a limit of 5, 3 characters and none
                    ' selected, 2 are kept.
                    If Me.Text.Length + ResultText.Length - Me.SelectionLength > nMaxLen Then
                        ResultText = ResultText.Substring(0, nMaxLen - Me.Text.Length + Me.SelectionLength)
                    End If
                End If
                If ResultText.Trim <> "" Then
                    ' Text is rebuilt as prefix, drop and suffix around the selection, so the
                    ' dropped text replaces what was selected. A drop that is only whitespace is
                    ' ignored.
                    Me.Text = Me.Text.Substring(0, Me.SelectionStart) & ResultText &
                    Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
