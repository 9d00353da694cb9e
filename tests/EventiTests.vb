Imports SytaVan
Imports SytaVanServer

''' <summary>
''' A screen's events go to the server and its answers change the screen (issue 7): the Demo
''' session opened through the login, each event raised on the control as the user's action
''' raises it, so that frmMain's own handlers send it and apply the answer of the server stand-in.
''' </summary>
Public Class EventiTests
    Implements IDisposable

    Private ReadOnly b As New Banco
    Private ReadOnly frm As NTSUIFORM
    Private ReadOnly nDialoghi As Integer

    Public Sub New()
        b.ApriSessione("1")
        frm = CType(b.Frm.pnChild.Controls(0), NTSUIFORM)
        nDialoghi = b.Dialoghi.Count
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        b.Dispose()
    End Sub

    Private Function Ctl(Of T As Control)(strNome As String) As T
        Return CType(frm.Controls.Find(strNome, True).Single, T)
    End Function

    ''' <summary>The requests the server received while azione ran.</summary>
    Private Function Richieste(azione As Action) As List(Of String)
        Dim n As Integer = b.Server.Richieste.Count
        azione()
        Return b.Server.Richieste.Skip(n).ToList
    End Function

    ''' <summary>The user types in the name and moves to the next field.</summary>
    Private Sub Scrivi(strTesto As String)
        Dim txt = Ctl(Of ZALLAVEXTextBox)("txtNome")
        txt.Focus()
        txt.Text = strTesto
        Ctl(Of ZALLAVEXTextBox)("numImporto").Focus()
    End Sub

    ''' <summary>A left click released on a button, once the 500 ms after a build are over.</summary>
    Private Sub Clic(Optional strNome As String = "cmdSalva")
        Dim cmd As Control = b.Frm.pnChild.Controls(0).Controls.Find(strNome, True).Single
        cmd.Focus()
        Threading.Thread.Sleep(600)
        ClicSu(cmd)
    End Sub

    <Fact>
    Public Sub LeavingTheNameSendsItsValue()
        Dim lst = Richieste(Sub() Scrivi("Anna ""Verdi"""))
        Assert.Equal({"frmDemo" & trd_T40.prm_066 & "1" & trd_T40.prm_066 & "txtNome" & trd_T40.prm_073 & "Anna " & trd_T40.prm_002 & "Verdi" & trd_T40.prm_002}, lst)
        Assert.Equal(nDialoghi, b.Dialoghi.Count)
    End Sub

    <Fact>
    Public Sub TheClickPutsTheLastNameInUpperCaseInTheLabelAndInANewGridRow()
        Scrivi("Anna Verdi")
        ' The grid's focus events raised while the reply refills it are not sent.
        Assert.Equal({"frmDemo@1@cmdSalva@CLICK"}, Richieste(AddressOf Clic))
        Assert.Equal("ANNA VERDI", Ctl(Of ZALLAVEXLabel)("lbEsito").Text)
        Dim dt = CType(CType(Ctl(Of ZALLAVEXGrid)("grRighe").DataSource, BindingSource).DataSource, DataTable)
        Assert.Equal({"1", "ANNA VERDI"}, {CStr(dt.Rows.Cast(Of DataRow).Single()("cod")), CStr(dt.Rows(0)("descr"))})
        Assert.Equal(nDialoghi, b.Dialoghi.Count)
    End Sub

    <Fact>
    Public Sub AnEmptyNameIsSentEmptyAndTheLabelShowsEmpty()
        Dim lst = Richieste(Sub() Scrivi(""))
        Assert.EndsWith("txtNome" & trd_T40.prm_073, lst.Single)
        Clic()
        Assert.Equal("", Ctl(Of ZALLAVEXLabel)("lbEsito").Text)
    End Sub

    <Fact>
    Public Sub TheCheckBoxHidesAndShowsTheGroupBox()
        Dim ck = Ctl(Of ZALLAVEXCheckBox)("ckAttivo")
        ck.Checked = False
        Assert.False(Banco.Visibile(Ctl(Of ZALLAVEXGroupBox)("grpIndirizzo")))
        ck.Checked = True
        Assert.True(Banco.Visibile(Ctl(Of ZALLAVEXGroupBox)("grpIndirizzo")))
        Assert.EndsWith("ckAttivo" & trd_T40.prm_171 & "True", b.Server.Richieste.Last)
    End Sub

    <Fact>
    Public Sub TheComboGetsItsItemsFromTheServerAndItsChoiceSetsTheCity()
        Dim cb = Ctl(Of ZALLAVEXComboBox)("cbProvincia")
        Chiama(cb, "OnClick", EventArgs.Empty)
        Assert.Equal({"Roma", "Torino", "Milano", "Napoli", "Firenze", "Milano"}, cb.Properties.Items.Cast(Of Object).Select(Function(o) o.ToString).Concat({cb.Text}))
        cb.SelectedIndex = 3
        Assert.EndsWith("cbProvincia" & trd_T40.prm_037 & "Napoli", b.Server.Richieste.Last)
        Assert.Equal("Napoli", Ctl(Of ZALLAVEXTextBox)("txtCitta").Text)
    End Sub

    <Fact>
    Public Sub TheTreeIsFilledByTheServerAndAClickRenamesTheNode()
        Dim tv = Ctl(Of ZALLAVEXTreeView)("tvArchivio")
        Assert.Equal({"Clienti", "Fornitori"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Dim nodo As TreeNode = tv.Nodes(0).Nodes(1)
        Assert.Equal("Bianchi Srl", nodo.Text)
        Chiama(tv, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(nodo, MouseButtons.Left, 1, 100, 5))
        Assert.Equal("frmDemo|1|tvArchivio|CLICK|cli2|Left", b.Server.Richieste.Last)
        Assert.Equal("Bianchi Srl (1)", nodo.Text)
        Chiama(tv, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(nodo, MouseButtons.Left, 1, 100, 5))
        Assert.Equal("Bianchi Srl (2)", nodo.Text)
    End Sub

    <Fact>
    Public Sub AShortcutOfTheScreenUnderTheMouseIsSentAndAKeyItDoesNotDefineIsNot()
        Scrivi("Anna Verdi")
        Cursor.Position = frm.PointToScreen(New Point(5, frm.Height - 5))
        Assert.Empty(Richieste(Sub() Chiama(b.Frm, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.D))))
        Dim lst = Richieste(Sub() Chiama(b.Frm, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.S)))
        Assert.Equal("frmDemo" & Chr(22) & "1" & Chr(22) & "Salva(", lst.Last)
        Assert.Equal("ANNA VERDI", Ctl(Of ZALLAVEXLabel)("lbEsito").Text)
    End Sub

    <Fact>
    Public Sub EscClosesTheScreen()
        Ctl(Of ZALLAVEXTextBox)("txtNome").Focus()
        Chiama(b.Frm, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.Contains("frmDemo" & Chr(22) & "1" & Chr(22) & "frmDemo" & Chr(22) & "unload", b.Server.Richieste)
        Assert.Empty(b.Frm.pnChild.Controls)
        Assert.Equal("CONDISCONNETTI", b.Server.Richieste.Last)
    End Sub

    <Fact>
    Public Sub EnterInTheNameSendsItsTextAndTheServerMovesToTheNextField()
        Dim txt = Ctl(Of ZALLAVEXTextBox)("txtNome")
        txt.Focus()
        txt.Text = "Anna"
        Assert.Equal("frmDemo@1@txtNome@KEYPRESS={ENTER}@TEXT=Anna", Richieste(Sub() Chiama(b.Frm, "OnKeyUp", New KeyEventArgs(Keys.Enter)))(0))
        Assert.Equal("numImporto", b.Frm.SOLNONEXFindControlFocused(b.Frm.pnChild).Name)
    End Sub

    <Fact>
    Public Sub EnterInTheGridIsSentAndTheKeyboardStaysInTheGrid()
        ' A row from the server (Salva), and its first cell focused.
        Clic()
        Dim gr = Ctl(Of ZALLAVEXGrid)("grRighe")
        gr.Focus()
        Assert.Equal({"frmDemo@1@grRighe@KEYPRESS={ENTER}@TEXT="}, Richieste(Sub() Chiama(b.Frm, "OnKeyUp", New KeyEventArgs(Keys.Enter))))
        Assert.Same(gr, b.Frm.SOLNONEXFindControlFocused(b.Frm))
        ' The grid's Enter leaves Salva's count of rows alone: the next row is the second.
        Clic()
        Dim dt = CType(CType(gr.DataSource, BindingSource).DataSource, DataTable)
        Assert.Equal({"1", "2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("cod"))))
    End Sub

    <Fact>
    Public Sub LeavingTheNameWhileTheServerBuildsAnotherScreenSendsNothing()
        Dim txt = Ctl(Of ZALLAVEXTextBox)("txtNome")
        txt.Focus()
        txt.Text = "Anna"
        Dim strLayout As String = b.Server.Rispondi(New ServerApplicativo.Connessione, "LAYOUT? 2").Substring(2)
        Dim lst = Richieste(Sub() b.Frm.ProcessServerMessage(strLayout))
        Assert.NotEqual("frmDemo", b.Frm.pnChild.Controls(0).Name)
        Assert.DoesNotContain(lst, Function(r) r.Contains("txtNome"))
    End Sub

    <Fact>
    Public Sub AClickOnAGrdButtonNamesTheFieldWithoutThePrefix()
        b.Frm.ProcessServerMessage("CTRL=FORM;PARENT=;NAME=frmProva|FORMNISTANCEID=7|TEXT=Prova|CTRL=TEXTBOX;PARENT=frmProva;NAME=txtData|CTRL=BUTTON;PARENT=frmProva;NAME=GRD_txtData|LOCATION=0;200|ADDEVENT=CLICK")
        Assert.Equal("frmProva@7@txtData@CLICK", Richieste(Sub() Clic("GRD_txtData")).Single)
    End Sub

    <Fact>
    Public Sub AComboTextSetByTheServerIsNotSentBackAsAChoice()
        Dim lst = Richieste(Sub() b.Frm.ProcessServerMessage("frmDemo|1|cbProvincia|TEXT=Torino"))
        Assert.Equal("Torino", Ctl(Of ZALLAVEXComboBox)("cbProvincia").Text)
        Assert.Empty(lst)
    End Sub

    <Fact>
    Public Sub AClickOnALabelMovesTheFocusToFocusInternoAndIsSent()
        b.Frm.ProcessServerMessage("CTRL=FORM;PARENT=;NAME=frmProva|FORMNISTANCEID=7|TEXT=Prova|CTRL=TEXTBOX;PARENT=frmProva;NAME=FOCUSINTERNO|CTRL=LABEL;PARENT=frmProva;NAME=lbVai|LOCATION=40;0|ADDEVENT=CLICK")
        Dim lst = Richieste(Sub() Clic("lbVai"))
        Assert.Equal({"frmProva@7@lbVai@CLICK5@5"}, lst)
        Assert.True(b.Frm.pnChild.Controls(0).Controls("FOCUSINTERNO").Focused)
    End Sub

    <Fact>
    Public Sub TheNewRowIsSentAgainAfterItsRoundTripFailedAndTheUserLoggedInAgain()
        ' The server stops: the new row's round trip fails, and so does the reconnection.
        Dim nPorta As Integer = b.Server.Porta
        b.Server.Ferma()
        Assert.ThrowsAny(Of IO.IOException)(Sub() b.Frm.CTRL_ColAttivaNuovaRiga(Ctl(Of ZALLAVEXGrid)("grRighe"), Nothing))
        Dim oNuovo As New ServerApplicativo(IO.Path.Combine(Application.StartupPath, "layouts"), {"demo:secret"}, IO.TextWriter.Null)
        oNuovo.Avvia(nPorta)
        ' It is back: the user disconnects, logs in again and starts a new row.
        Try
            Chiama(b.Frm, "cmdDisconnetti_Click", b.Frm.cmdDisconnetti, EventArgs.Empty)
            b.ApriSessione("1")
            Dim gr = CType(b.Frm.pnChild.Controls(0).Controls.Find("grRighe", True).Single, ZALLAVEXGrid)
            Dim n As Integer = oNuovo.Richieste.Count
            b.Frm.CTRL_ColAttivaNuovaRiga(gr, Nothing)
            Assert.Equal({"frmDemo" & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & "1" & SOLNONEXCore.mdl_Language.TranslateMSG(3328) & "grRighe" & SOLNONEXCore.mdl_Language.TranslateMSG(29052)}, oNuovo.Richieste.Skip(n))
        Finally
            oNuovo.Ferma()
        End Try
    End Sub

    <Fact>
    Public Sub ACellTheServerUpdatesWhileTheUserEditsItTakesTheNewValueAndTheKeyboardStaysInTheGrid()
        Scrivi("Anna Verdi")
        Clic()
        Dim gr = Ctl(Of ZALLAVEXGrid)("grRighe")
        gr.Focus()
        gr.oView.FocusedColumn = gr.oView.Columns("descr")
        gr.oView.VisualizzaEditor("")
        gr.oView.ActiveEditor.Text = "Anna"
        b.Frm.ProcessServerMessage("frmDemo|1|grRighe|" & ConstSession.BreakNotifyKey & "00009#CELL00009:0|descr:BIANCHI")
        Assert.Equal("BIANCHI", CStr(gr.oView.GetRowCellValue(0, "descr")))
        Assert.True(gr.ContainsFocus)
    End Sub
End Class
