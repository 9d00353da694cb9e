Imports SytaVan
Imports SytaVan.SOLNONEXCore.mdl_Language

''' <summary>
''' Context menus, toolbars and the timers (issue 11): the Demo session opened through the login,
''' the user's actions raised on the controls, so that frmMain's own code asks the server stand-in
''' and applies its answers.
''' </summary>
Public Class MenuTests
    Implements IDisposable

    Private ReadOnly b As New Banco
    Private ReadOnly frm As NTSUIFORM

    Public Sub New()
        b.ApriSessione("1")
        frm = CType(b.Frm.pnChild.Controls(0), NTSUIFORM)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        b.Dispose()
    End Sub

    Private Function Ctl(strNome As String) As Control
        Return frm.Controls.Find(strNome, True).Single
    End Function

    Private Function Popup() As ListView
        Return CType(Campo(b.Frm, "lvMenuPopup"), ListView)
    End Function

    Private Function Voci() As String()
        Return Popup().Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    ''' <summary>A left click released on the control (the demo's SUBMENU button by default).</summary>
    Private Sub Clic(Optional c As Control = Nothing)
        ClicSu(If(c, Ctl("cmdAzioni")))
    End Sub

    ''' <summary>The user picks the entry of the open popup named strVoce.</summary>
    Private Sub Scegli(strVoce As String)
        Dim lv As ListView = Popup()
        lv.Items(strVoce).Selected = True
        Clic(lv)
    End Sub

    <Fact>
    Public Sub TheSubmenuButtonOpensTheServersMenuWithIconsCachedBesideTheProgram()
        Dim strIcona = Function(v As String) Application.StartupPath & trd_T40.prm_104 & v & trd_T40.prm_191
        For Each v In {"nuovo", "duplica", "altro"}
            IO.File.Delete(strIcona(v))
        Next
        Dim n As Integer = b.Server.Richieste.Count
        Clic()
        Assert.Equal({"Nuovo ordine", "Duplica ordine", "Altre azioni"}, Voci())
        Assert.Equal(3, Popup().SmallImageList.Images.Count)
        Assert.Equal("frmDemo" & trd_T40.prm_066 & "1" & trd_T40.prm_066 & "cmdAzioni" & trd_T40.prm_069, b.Server.Richieste(n))
        Assert.Equal(3, b.Server.Richieste.Skip(n).Count(Function(r) r.Contains(trd_T40.prm_156)))
        Assert.True(IO.File.Exists(strIcona("altro")))
        ' The second time the icons come from the cache: only the menu is asked.
        n = b.Server.Richieste.Count
        Clic()
        Assert.Single(b.Server.Richieste.Skip(n))
        Assert.Equal(3, Popup().SmallImageList.Images.Count)
    End Sub

    <Fact>
    Public Sub AChoiceReachesTheServerAndItsAnswerShows()
        Clic()
        Scegli("duplica")
        Assert.Equal("frmDemo" & TranslateMSG(3328) & "1" & TranslateMSG(3328) & "duplica" & TranslateMSG(15086), b.Server.Richieste.Last)
        Assert.Equal("Scelta n. 1: Duplica ordine", Ctl("lbScelta").Text)
        Assert.Null(Popup())
    End Sub

    <Fact>
    Public Sub ASubmenuEntryOpensTheNextLevel()
        Clic()
        Scegli("altro")
        Assert.Equal({"Esporta in Excel", "Stampa", "Archivio"}, Voci())
        Scegli("archivio")
        Assert.Equal({"Ordini 2023", "Ordini 2024"}, Voci())
        Scegli("anno2024")
        Assert.Equal("Scelta n. 1: Ordini 2024", Ctl("lbScelta").Text)
    End Sub

    <Fact>
    Public Sub Timer1PollsTheServerOnlyAfterFiveIdleSecondsAndShowsItsAnswer()
        Dim fi = GetType(frmMain).GetField("dtLastCommand", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim n As Integer = b.Server.Richieste.Count
        fi.SetValue(b.Frm, Now)
        Chiama(b.Frm.Timer1, "OnTick", EventArgs.Empty)
        Assert.Equal(n, b.Server.Richieste.Count)
        fi.SetValue(b.Frm, Now.AddSeconds(-6))
        Chiama(b.Frm.Timer1, "OnTick", EventArgs.Empty)
        Assert.Equal(NTSCStr(20724), b.Server.Richieste.Last)
        Assert.StartsWith("Controllo n. 1 dal server alle ", Ctl("lbOra").Text)
    End Sub

    <Fact>
    Public Sub TheToolbarLaysOutItsButtonsLeftToRight()
        Dim bar As Control = Ctl("pnComandi_CC")
        Dim lst = {"tbNuovo", "tbApri", "tbStampa"}.Select(Function(s) bar.Controls(s)).ToList
        Assert.Equal(0, lst(0).Left)
        Assert.Equal({lst(0).Right, lst(1).Right}, {lst(1).Left, lst(2).Left})
        Assert.All(lst, Sub(c) Assert.Equal(bar.Height, c.Height))
    End Sub

    <Fact>
    Public Sub EachToolbarButtonSendsItsClickAndTheServerSaysWhichOne()
        For Each strNome In {"tbStampa", "tbNuovo", "tbApri"}
            Ctl(strNome).Focus()
            Threading.Thread.Sleep(600)
            Dim n As Integer = b.Server.Richieste.Count
            Clic(Ctl(strNome))
            Assert.Equal("frmDemo@1@" & strNome & "@CLICK", b.Server.Richieste.Skip(n).Single)
            Assert.Equal("Comando " & Ctl(strNome).Text, Ctl("lbEsito").Text)
        Next
    End Sub
End Class
