Imports System.Globalization
Imports System.Threading
Imports SytaVan

''' <summary>
''' Text entry (issue 9): the number and date boxes' own key rules under it-IT, and, on the Demo
''' session opened through the login, the memo editor, the autocomplete list and the smart-art
''' popup, through frmMain's own code and the server stand-in.
''' </summary>
Public Class TestiTests

    ''' <summary>A text box of the layout type strTipo on a form on screen.</summary>
    Private Shared Function Casella(strTipo As String, frm As Form) As ZALLAVEXTextBox
        Dim txt As New ZALLAVEXTextBox
        txt.setType(strTipo)
        frm.Controls.Add(txt)
        frm.Show()
        Return txt
    End Function

    ''' <summary>Types s into the box as the keyboard does: one WM_CHAR per character, which raises
    ''' KeyPress and then, unless handled, inserts the (possibly changed) character.</summary>
    Private Shared Sub Digita(txt As TextBox, s As String)
        For Each c As Char In s
            Chiama(txt, "WndProc", Message.Create(txt.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
        Next
    End Sub

    ''' <summary>Runs azione under it-IT.</summary>
    Private Shared Sub InItaliano(azione As Action)
        Dim ci As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
        Try
            azione()
        Finally
            Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

    <Fact>
    Public Sub ANumberBoxIsRightAlignedAndTakesTheDotAsACommaUnderItalian()
        InItaliano(Sub()
                       Using frm As New Form
                           Dim txt = Casella("NUMERIC", frm)
                           Digita(txt, "12.5")
                           Assert.Equal("12,5", txt.Text)
                           Assert.Equal(HorizontalAlignment.Right, txt.TextAlign)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub ADateBoxStepsADayWithPlusAndMinusTakesTodayWithTheDotAndStaysIn1900To2099()
        InItaliano(Sub()
                       Using frm As New Form
                           Dim txt = Casella("DATE", frm)
                           txt.Text = "15/03/2024"
                           Digita(txt, "+")
                           Assert.Equal("14/03/2024", txt.Text)
                           Digita(txt, "--")
                           Assert.Equal("16/03/2024", txt.Text)
                           Digita(txt, ".")
                           Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), txt.Text)
                           ' Compared as dates, not as text ("31/12/1899" > "01/01/1900" as text).
                           txt.Text = "31/12/1899"
                           Digita(txt, "+")
                           Assert.Equal("01/01/1900", txt.Text)
                           txt.Text = "01/01/2100"
                           Digita(txt, "-")
                           Assert.Equal("31/12/2099", txt.Text)
                       End Using
                   End Sub)
    End Sub

    ''' <summary>Banco with the Demo session open; its own dialog answerer stopped, since these
    ''' tests answer the program's own dialogs themselves.</summary>
    Private Shared Function Demo() As Banco
        Dim b As New Banco
        b.ApriSessione("1")
        CType(Campo(b, "tm"), Windows.Forms.Timer).Stop()
        Return b
    End Function

    Private Shared Function Ctl(Of T As Control)(b As Banco, strNome As String) As T
        Return CType(b.Frm.pnChild.Controls(0).Controls.Find(strNome, True).Single, T)
    End Function

    <Fact>
    Public Sub AltF1OnAMemoOpensTheEditorWhoseOkWritesBackAndRefusesTextLongerThanTheField()
        Using b As Banco = Demo()
            Dim memo = Ctl(Of ZALLAVEXTextBox)(b, "memNote")
            Dim strNuovo As String = "Nuova nota"
            Dim lstMsg As New List(Of String)
            Dim visti As New HashSet(Of Form)
            ' Each editor that opens gets strNuovo and OK; the refusal's message box gets OK, and
            ' then the editor Annulla.
            Dim tmMemo = QuandoSiApre(Function(f) TypeOf f Is FRM__MEMO AndAlso visti.Add(f),
                                      Sub(f)
                                          CType(f, FRM__MEMO).edMemo.Text = strNuovo
                                          f.BeginInvoke(New Action(AddressOf CType(f, FRM__MEMO).cmdOk.PerformClick))
                                      End Sub)
            Dim tmMsg = QuandoSiApre(AddressOf EMessaggio,
                                     Sub(f)
                                         lstMsg.Add(CStr(Campo(f, "msgbox_text")))
                                         f.Controls.OfType(Of Button).First.PerformClick()
                                         For Each m In Application.OpenForms.OfType(Of FRM__MEMO).ToList
                                             m.BeginInvoke(New Action(AddressOf m.cmdCancel.PerformClick))
                                         Next
                                     End Sub)
            Try
                memo.Focus()
                Chiama(memo, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Alt))
                Assert.Equal("Nuova nota", memo.Text)
                Assert.Empty(lstMsg)
                ' SIZEMEMO=500 in the layout: 501 characters are refused and the text stays.
                Assert.Equal(500, memo.nMaxLen)
                strNuovo = New String("x"c, 501)
                Chiama(memo, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Alt))
                Assert.Equal("Nuova nota", memo.Text)
                Assert.Single(lstMsg)
                Assert.Contains("lunghezza massima", lstMsg(0))
            Finally
                tmMemo.Stop()
                tmMsg.Stop()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TwoLettersInTheAutocompleteBoxShowTheMatchingArticlesAndEnterTakesOne()
        Using b As Banco = Demo()
            Dim txt = Ctl(Of ZALLAVEXTextBox)(b, "txtArticolo")
            txt.Focus()
            txt.Text = "b"
            Assert.False(Banco.Visibile(b.Frm.frmAuto))
            txt.Text = "bu"
            Assert.Equal("frmDemo|1|txtArticolo(-*ntsupdate*-)bu", b.Server.Richieste.Last)
            Assert.True(Banco.Visibile(b.Frm.frmAuto))
            Dim grv = b.Frm.frmAuto.grvData
            Assert.Equal({"A100", "A101"}, Enumerable.Range(0, grv.RowCount).Select(Function(i) CStr(grv.GetRowCellValue(i, "tb_cod"))))
            b.Frm.AutocompletaSpostaGiu()
            Chiama(txt, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal("A101", txt.Text)
            Assert.False(Banco.Visibile(b.Frm.frmAuto))
        End Using
    End Sub

    <Fact>
    Public Sub EnteringASmartArtFieldShowsThePopupAndAltF2AsksTheServerForThePattern()
        Using b As Banco = Demo()
            Dim txt = Ctl(Of ZALLAVEXTextBox)(b, "txtCodice")
            Dim n As Integer = b.Server.Richieste.Count
            txt.Focus()
            Assert.True(b.Frm.frmPopup.Visible)
            Chiama(b.Frm, "frmMain_KeyDown", b.Frm, New KeyEventArgs(Keys.F2 Or Keys.Alt))
            Assert.Equal({"frmDemo|1|frmDemo|1000", "frmDemo|1|frmDemo|1040", "frmDemo@1@txtCodice@GOTFOCUS", "frmDemo|1|txtCodice|1010"},
                         b.Server.Richieste.Skip(n).Where(Function(r) Not r.StartsWith("~")))
            Assert.Equal("A103", txt.Text)
        End Using
    End Sub

    <Fact>
    Public Sub OkOnAReadOnlyHtmlNoteGivesTheNoteBack()
        Dim strNota As String = "<html><body>Nota <b>importante</b></body></html>"
        Using f As New FRM__MEMO
            f.Init()
            f.strIn = strNota
            f.bReadOnly = True
            f.Show()
            f.cmdOk.PerformClick()
            Assert.True(f.bOk)
            Assert.Equal(strNota, f.strOut)
        End Using
    End Sub

    <Fact>
    Public Sub TextDroppedOnTheRichTextBoxReplacesTheSelectionAndKeepsTheFormatting()
        Using frm As New Form
            Dim rt As New ZALLAVEXRichTextBox
            frm.Controls.Add(rt)
            frm.Show()
            rt.Text = "Cliente Rossi"
            rt.Select(0, 7)
            rt.SelectionFont = New Font(rt.Font, FontStyle.Bold)
            rt.Select(8, 5)
            Chiama(rt, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Text, "Bianchi"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
            Assert.Equal("Cliente Bianchi", rt.Text)
            rt.Select(0, 7)
            Assert.True(rt.SelectionFont.Bold)
        End Using
    End Sub
End Class
