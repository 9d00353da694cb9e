Imports System.IO
Imports SytaVan
Imports SytaVanServer

''' <summary>Layouts become screens (issue 6): CreaChild, the sessions of the server stand-in, ChiudiChild.</summary>
Public Class LayoutTests
    Private Shared Function Ctl(Of T As Control)(frm As Control, strNome As String) As T
        Return Assert.IsType(Of T)(frm.Controls.Find(strNome, True).Single)
    End Function

    <Fact>
    Public Sub TheDemoLayoutBuildsEveryControlPlacedAndSizedAsItSays()
        Using b As New Banco
            Dim strLayout As String = b.Server.Rispondi(New ServerApplicativo.Connessione, "LAYOUT? 1").Substring(2)
            Assert.True(b.Frm.CreaChild(strLayout, Nothing, False, Nothing))
            Assert.Empty(b.Dialoghi)
            Dim frm As NTSUIFORM = Assert.IsType(Of NTSUIFORM)(b.Frm.pnChild.Controls.Cast(Of Control).Single)
            Assert.Equal("frmDemo", frm.Name)
            Dim Posto = Function(nTop As Integer, nLeft As Integer, nH As Integer, nW As Integer) New Rectangle(b.Frm.NN(nLeft), b.Frm.NN(nTop), b.Frm.NN(nW), b.Frm.NN(nH))

            Assert.Equal(Posto(50, 150, 24, 250), Ctl(Of ZALLAVEXTextBox)(frm, "txtNome").Bounds)
            Dim num = Ctl(Of ZALLAVEXTextBox)(frm, "numImporto")
            Assert.Equal({"NTSNUMBER", "1250,50"}, {num.SOLNONEXTipo, num.Text})
            Assert.Equal(HorizontalAlignment.Right, num.TextAlign)
            Assert.Equal("DataBox", Ctl(Of ZALLAVEXTextBox)(frm, "dtData").SOLNONEXTipo)
            Dim memo = Ctl(Of ZALLAVEXTextBox)(frm, "memNote")
            Assert.True(memo.Multiline And memo.bMemo)
            Assert.Equal(Posto(155, 150, 80, 250), memo.Bounds)
            Dim pwd = Ctl(Of ZALLAVEXTextBox)(frm, "pwdChiave")
            Assert.Equal("*"c, pwd.PasswordChar)
            Assert.False(pwd.Multiline)
            Assert.True(Ctl(Of ZALLAVEXCheckBox)(frm, "ckAttivo").Checked)
            Assert.True(Ctl(Of ZALLAVEXRadioButton)(frm, "rbPrivato").Checked)
            Assert.Equal(Posto(315, 280, 24, 120), Ctl(Of ZALLAVEXRadioButton)(frm, "rbAzienda").Bounds)
            Dim cb = Ctl(Of ZALLAVEXComboBox)(frm, "cbProvincia")
            Assert.Equal({"Roma", "Torino", "Milano", "Milano"}, cb.Properties.Items.Cast(Of Object).Select(Function(o) o.ToString).Concat({cb.Text}))
            Assert.Equal("Verde", CStr(Ctl(Of ZALLAVEXListBox)(frm, "liColori").SelectedItem))
            Dim grp = Ctl(Of ZALLAVEXGroupBox)(frm, "grpIndirizzo")
            Assert.Equal(Posto(490, 20, 130, 380), grp.Bounds)
            Assert.Same(grp, Ctl(Of ZALLAVEXTextBox)(frm, "txtVia").Parent)
            Assert.Equal(Posto(35, 100, 24, 260), Ctl(Of ZALLAVEXTextBox)(frm, "txtVia").Bounds)
            ' SETFOCUS names a tab page: the tab control shows it.
            Dim tab = Ctl(Of ZALLAVEXTabControl)(frm, "tabDati")
            Assert.Equal({"tpGenerale", "tpAltro"}, tab.TabPages.Cast(Of Control).Select(Function(p) p.Name))
            Assert.Equal("tpAltro", tab.SelectedTabPage.Name)
            Assert.Equal(Posto(265, 440, 210, 200), Ctl(Of ZALLAVEXTreeView)(frm, "tvArchivio").Bounds)
            Assert.Equal(Color.FromArgb(255, 220, 235, 250), Ctl(Of ZALLAVEXPanel)(frm, "pnRiquadro").BackColor)
            Assert.Equal(Posto(375, 660, 100, 200), Ctl(Of ZALLAVEXPictureBox)(frm, "picLogo").Bounds)
            Assert.Equal(Posto(490, 440, 30, 120), Ctl(Of ZALLAVEXButton)(frm, "cmdSalva").Bounds)
            Dim gr = Ctl(Of ZALLAVEXGrid)(frm, "grRighe")
            Assert.Equal(Posto(640, 20, 220, 840), gr.Bounds)
            Assert.Equal({"S", "S", "Number", "DataBox", "checkbox", "button", "memo"}, gr.oView.Columns.Cast(Of ZALLAVEXGridColumn).Select(Function(c) c.SOLNONEXTipoColonna))
            ' NTSD: the form's shortcut row.
            Dim dw As DataRow = frm.dttShortCuts.Rows(0)
            Assert.Equal({"Salva", "S", "True", "False"}, {CStr(dw("TESTO")), CStr(dw("CODICE")), dw("CTL").ToString, dw("ALT").ToString})
            Assert.Equal("Demo" & Space(100) & "[frmDemo|1", CStr(b.Frm.liChilds.Items(0)))
        End Using
    End Sub

    <Fact>
    Public Sub OneSessionIsOfferedAndItsLayoutOpens()
        Dim strCartella As String = Path.Combine(Path.GetTempPath(), "sytavan-una-sessione")
        Directory.CreateDirectory(strCartella)
        File.Copy(Path.Combine(Application.StartupPath, "layouts", "Demo.txt"), Path.Combine(strCartella, "Demo.txt"), True)
        ' A picture already kept beside the program is not asked for again.
        File.Delete(Path.Combine(Application.StartupPath, "logo" & cIMMAGINE_EXT))
        Using b As New Banco(strCartella)
            b.Risposte.Enqueue("Sì")
            b.Scegli(0)
            Assert.Equal({"MSG:" & SOLNONEXPrompt2_Conferma_Settore_Key}, b.Dialoghi)
            Assert.Equal("Connesso a: Demo", b.Frm.lbStato.Text)
            Assert.Equal("frmDemo", b.Frm.pnChild.Controls(0).Name)
            Assert.Contains("frmDemo|1|picLogo|IMAGE?|", b.Server.Richieste)
        End Using
    End Sub

    <Fact>
    Public Sub TheWheelScrollsThePanelUnderThePointerButNotOverItsGrid()
        Using b As New Banco
            b.ApriSessione("2")
            Dim pn = Ctl(Of ZALLAVEXPanel)(b.Frm.pnChild, "pnRecapiti")
            ' Mono sends the wheel message to the control with the focus, which passes it up.
            Dim Rotella = Sub(c As Control, nDelta As Integer)
                              Cursor.Position = c.PointToScreen(New Point(20, 5))
                              Dim txt = Ctl(Of ZALLAVEXTextBox)(b.Frm.pnChild, "txtCliente")
                              Chiama(txt, "WndProc", Message.Create(txt.Handle, &H20A, New IntPtr(nDelta << 16), IntPtr.Zero))
                          End Sub
            Rotella(pn, -120)
            Rotella(Ctl(Of ZALLAVEXLabel)(pn, "lbEmail"), -120)
            Assert.Equal(-80, pn.AutoScrollPosition.Y)
            Rotella(Ctl(Of ZALLAVEXGrid)(pn, "grContatti"), -120)
            Assert.Equal(-80, pn.AutoScrollPosition.Y)
            Rotella(pn, 120)
            Assert.Equal(-40, pn.AutoScrollPosition.Y)
        End Using
    End Sub

    <Fact>
    Public Sub TheUserPicksTheSessionWhoseTwoFormsAreListedAndClosingTheLastLogsOut()
        Using b As New Banco
            b.ApriSessione("2")
            Assert.Equal({"MSG:" & SOLNONEXPrompt2_Scelta_Settore__Key, "INPUT:Seleziona il numero della sessione da connettere." & vbCrLf & vbCrLf & "1 - Demo" & vbCrLf & "2 - Ordini" & vbCrLf & vbCrLf}, b.Dialoghi)
            Assert.Equal({"Ordini", "Clienti"}, b.Frm.liChilds.Items.Cast(Of String).Select(Function(s) s.Substring(0, s.IndexOf(" "))))
            Assert.Equal("frmClienti", b.Frm.pnChild.Controls.Cast(Of Control).Single.Name)
            ' Closing the front screen brings back the one under it, then closing that one logs out.
            b.Frm.ChiudiChild(b.Frm.pnChild.Controls(0), True, False)
            Assert.Equal("frmOrdini", b.Frm.pnChild.Controls.Cast(Of Control).Single.Name)
            Assert.DoesNotContain("CONDISCONNETTI", b.Server.Richieste)
            b.Frm.ChiudiChild(b.Frm.pnChild.Controls(0), True, False)
            Assert.Equal("CONDISCONNETTI", b.Server.Richieste.Last)
            Assert.Empty(b.Frm.liChilds.Items)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectingToASessionWhoseLayoutBuildsAnswersTrue()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            b.Scegli(0)
            Assert.True(b.Frm.CONNETTI_A_SESSIONE(1))
            Assert.Equal("frmDemo", b.Frm.pnChild.Controls.Cast(Of Control).Single.Name)
        End Using
    End Sub

    <Fact>
    Public Sub ALocationFromTheServerIsTakenInTheContentOfTheScrolledPanel()
        Using b As New Banco
            b.ApriSessione("2")
            Dim pn = Ctl(Of ZALLAVEXPanel)(b.Frm.pnChild, "pnRecapiti")
            pn.AutoScrollPosition = New Point(0, 80)
            b.Frm.ProcessServerMessage("frmClienti|2|lbEmail|LOCATION=10;20")
            Assert.Equal(-80, pn.AutoScrollPosition.Y)
            Assert.Equal(New Point(b.Frm.NN(20), b.Frm.NN(10) - 80), Ctl(Of ZALLAVEXLabel)(pn, "lbEmail").Location)
        End Using
    End Sub

    <Fact>
    Public Sub APanelOnAFormOtherThanTheMainOneScrollsWithoutAMessage()
        Using frm As New Form With {.Name = csXForceDialog}
            Dim pn As New ZALLAVEXPanel With {.AutoScroll = True, .Bounds = New Rectangle(0, 0, 100, 100)}
            pn.Controls.Add(New Label With {.Top = 300})
            frm.Controls.Add(pn)
            frm.Show()
            Dim lstMsg As New List(Of String)
            Dim tm = QuandoSiApre(AddressOf EMessaggio, Sub(f)
                                                            lstMsg.Add(TestoDi(f))
                                                            f.Controls.OfType(Of Button).First.PerformClick()
                                                        End Sub)
            Try
                ' What the panel's scroll bar raises when the user drags it.
                Chiama(pn, "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, 0, 40, ScrollOrientation.VerticalScroll))
            Finally
                tm.Stop()
            End Try
            Assert.Empty(lstMsg)
        End Using
    End Sub
End Class
