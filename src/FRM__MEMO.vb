' Edits one text value in a dialog, either as plain text or as HTML, and a checkbox switches
' between the two editors. The caller sets the public fields, calls Init and then shows the form.
' Load picks the starting editor from the input. On OK, the visible editor's text is
' length-checked and copied to strOut with bOk set to True. Cancel leaves bOk False.
Option Strict Off
Option Explicit On


Public Class FRM__MEMO

    Inherits System.Windows.Forms.Form

    Public bReadOnly As Boolean = False
    Public strIn As String = ""
    Public strCaptionForm As String = ""
    ''' <summary>
    ''' Zero means no caller limit. Any other value caps the plain text at that length and hides the
    ''' HTML checkbox.
    ''' </summary>
    Public nMaxLen As Integer = 0
    Public bAllowNull As Boolean = False
    Public bOk As Boolean = False
    Public strOut As String = ""

    ''' <summary>
    ''' Builds the controls. It must run before the form loads, because Load and the handlers use
    ''' them. It always returns True.
    ''' </summary>
    Public Function Init() As Boolean

        InitializeComponent()
        Return True

    End Function

    Private Sub FRM__MEMO_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try

            edTmp.setType("S")
            edMemo.setType("S")
            edMemo.Multiline = True
            edMemo.bMemo = True
            edMemo.ScrollBars = ScrollBars.Vertical
            Me.Text = strCaptionForm
            Me.Height = 400
            Me.Width = 600
            edMemo.TabIndex = 0
            edMemo.Enabled = Not bReadOnly
            edHtml.Enabled = Not bReadOnly
            edHtml.Options.Export.Html.TabMarker = ""

            lbNota.Visible = False

            ' Input whose trimmed start is "<html" or "<!doctype" in any case, such as "
            ' <HTML><body>…", opens in HTML mode, but only when nMaxLen is 0.
            If (strIn.TrimStart().StartsWith("<html", StringComparison.InvariantCultureIgnoreCase) Or
                strIn.TrimStart().StartsWith("<!doctype", StringComparison.InvariantCultureIgnoreCase)) And nMaxLen = 0 Then

                ' Checking the box runs ckHtml_CheckedChanged first, which swaps the editors and
                ' fills edHtml from the still-empty edMemo. strIn is assigned afterwards, so it
                ' replaces that content.
                ckHtml.Checked = True
                edHtml.HtmlText = strIn
                lbNota.Visible = True

            Else

                edMemo.Text = strIn

            End If

            If nMaxLen <> 0 Then
                ckHtml.Visible = False
                ckHtml.Checked = False
            End If

            Me.StartPosition = FormStartPosition.CenterScreen

            ' In read-only mode both editors are disabled, so a zero-size enabled edTmp is placed
            ' at TabIndex 0. Otherwise edTmp is disposed.
            If bReadOnly Then
                ckHtml.Enabled = False
                edTmp.Parent = Me
                edTmp.Top = 0
                edTmp.Left = 0
                edTmp.Height = 0
                edTmp.Width = 0
                edTmp.Visible = True
                edTmp.Text = ""
                edTmp.TabIndex = 0
                edTmp.Enabled = True
            Else
                edTmp.Dispose()
            End If

        Catch ex As Exception

            MessageBox.Show(ex.ToString, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    Private Sub cmdOk_Click(sender As System.Object, e As System.EventArgs) Handles cmdOk.Click

        If ckHtml.Checked And edHtml.Visible Then

            ' HTML allows 500000 characters and plain text 250000, or the field's nMaxLen when it
            ' has one. Over the limit, the dialog stays open and bOk stays False.
            If edHtml.HtmlText.Length > 500000 Then

                MessageBox.Show("Il testo inserito supera la lunghezza massima consentita dalla base dati. nessuna modifica è stata salvata.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            End If
            strOut = edHtml.HtmlText

        Else

            If edMemo.Text.Length > 250000 Or (nMaxLen <> 0 And edMemo.Text.Length > nMaxLen) Then

                MessageBox.Show("Il testo inserito supera la lunghezza massima consentita dalla base dati. nessuna modifica è stata salvata.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            End If
            strOut = edMemo.Text

        End If

        ' This line is reached only after the length check passes, so strOut is set whenever bOk
        ' is True.
        bOk = True
        Me.Close()

    End Sub

    Public Overridable Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click

        Try

            bOk = False
            Me.Close()

        Catch ex As Exception

            MessageBox.Show(ex.ToString, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    ''' <summary>
    ''' This is True only around the re-check below, so the event that the re-check raises returns
    ''' at once instead of rebuilding edHtml from edMemo.
    ''' </summary>
    Public bCancelCheck As Boolean = False
    Private Sub ckHtml_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckHtml.CheckedChanged

        If bCancelCheck Then Exit Sub

        If ckHtml.Checked Then
            ' "&", "<" and ">" are encoded first, so the plain text stays text. CRLF is replaced
            ' before LF and CR alone, so each line break becomes one "<br>" rather than two.
            edHtml.HtmlText = edMemo.Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace(vbCr, "<br>")
            edMemo.Visible = False
            edMemo.Dock = DockStyle.None
            edHtml.Dock = DockStyle.Fill
            edHtml.Visible = True
            lbNota.Visible = True
        Else

            ' HTML longer than 250000 characters can't go back to plain text. The box is checked
            ' again and the HTML editor stays shown.
            If edHtml.HtmlText.Length > 250000 Then

                bCancelCheck = True
                ckHtml.Checked = True
                bCancelCheck = False
                MessageBox.Show("Il testo inserito supera la lunghezza massima consentita dalla base dati. nessuna modifica è stata salvata.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Else
                ' The HTML markup itself, not its rendered text, becomes the plain text.
                edMemo.Text = edHtml.HtmlText
                edHtml.Visible = False
                edHtml.Dock = DockStyle.None
                edMemo.Dock = DockStyle.Fill
                edMemo.Visible = True
                lbNota.Visible = False
            End If

        End If

    End Sub

End Class
