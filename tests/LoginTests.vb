Imports System.IO
Imports System.Reflection
Imports SytaVan
Imports SytaVanServer

''' <summary>
''' A started frmMain, the server stand-in on a free loopback port, a Config.dll whose profiles
''' point at it, and the answers to the dialogs the program opens, taken in order from Risposte:
''' frmPwd gets the text and OK ("" for Cancel), an input box gets the text, a message box "No"
''' or else its first button. Without an answer left, frmPwd and input boxes are cancelled.
''' </summary>
Friend Class Banco
    Implements IDisposable
    Public ReadOnly Server As ServerApplicativo
    Public ReadOnly Frm As New frmMain
    Public ReadOnly Risposte As New Queue(Of String)
    ''' <summary>Every dialog seen: "PWD:" and frmPwd's prompt, or "MSG:" and the message's text.</summary>
    Public ReadOnly Dialoghi As New List(Of String)
    Private ReadOnly tm As Timer

    Public Sub New(Optional strCartella As String = Nothing)
        Server = New ServerApplicativo(If(strCartella, Path.Combine(Application.StartupPath, "layouts")), {"demo:secret"}, TextWriter.Null)
        Server.Avvia(0)
        Dim ds As New DataSet
        ds.Tables.Add("t_profili").Columns.AddRange({New DataColumn("idtablet"), New DataColumn("porta"), New DataColumn("format"), New DataColumn("azienda"), New DataColumn("pagina"), New DataColumn("tablet")})
        ds.Tables(0).Rows.Add("Demo", "127.0.0.1:" & Server.Porta, "demo", "secret", "", "False")
        ds.Tables(0).Rows.Add("Errata", "127.0.0.1:" & Server.Porta, "demo", "sbagliata", "", "False")
        ds.Tables(0).Rows.Add("Senza password", "127.0.0.1:" & Server.Porta, "demo", "", "", "False")
        ds.Tables.Add("t_config").Columns.AddRange({New DataColumn("key"), New DataColumn("value")})
        ds.WriteXml(Path.Combine(Application.StartupPath, "Config.dll"), XmlWriteMode.WriteSchema)
        tm = QuandoSiApre(Function(f) f.Modal AndAlso f IsNot Frm, AddressOf Rispondi)
        AvviaSenzaArgomenti(Frm)
    End Sub

    ''' <summary>The control's own Visible setting (Mono keeps it in is_visible): the getter gives False
    ''' for every control of a form that has a handle and is not on screen, as here.</summary>
    Public Shared Function Visibile(c As Control) As Boolean
        Return CBool(GetType(Control).GetField("is_visible", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c))
    End Function

    ''' <summary>Logs in with the first profile and opens session strSessione ("1" Demo, "2" Ordini),
    ''' answering Yes to the question whether to choose one, as a user does.</summary>
    Public Sub ApriSessione(strSessione As String)
        Risposte.Enqueue("Sì")
        Risposte.Enqueue(strSessione)
        Scegli(0)
    End Sub

    ''' <summary>Picks profile nProfilo in the login panel, as a user does.</summary>
    Public Sub Scegli(nProfilo As Integer)
        Frm.liConfig.SelectedIndex = nProfilo
    End Sub

    Private Sub Rispondi(f As Form)
        Dim strRisposta As String = If(Risposte.Count > 0, Risposte.Dequeue(), Nothing)
        If TypeOf f Is frmPwd Then
            Dim p As frmPwd = CType(f, frmPwd)
            Dialoghi.Add("PWD:" & p.lbPwd.Text)
            If String.IsNullOrEmpty(strRisposta) Then p.cmdCancel.PerformClick() : Return
            p.edPwd.Text = strRisposta
            Chiama(p, "cmdOk_MouseUp", p.cmdOk, EventArgs.Empty)
        ElseIf f.Controls.OfType(Of TextBox).Any Then
            Dialoghi.Add("INPUT:" & f.Controls.OfType(Of Label).First.Text)
            f.Controls.OfType(Of TextBox).First.Text = strRisposta
            f.Controls.OfType(Of Button).First(Function(b) b.Text = If(strRisposta Is Nothing, "Cancel", "OK")).PerformClick()
        Else
            Dim fi As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dialoghi.Add("MSG:" & If(fi Is Nothing, TestoDi(f), CStr(fi.GetValue(f))))
            Dim lst = f.Controls.OfType(Of Button).ToList
            If strRisposta = "No" Then lst.First(Function(b) b.Text = "No").PerformClick() Else lst.First.PerformClick()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tm.Stop()
        Server.Ferma()
        Frm.Dispose()
    End Sub
End Class

''' <summary>Login (issue 5) through frmMain's own code, against the server stand-in.</summary>
Public Class LoginTests
    <Fact>
    Public Sub RightPasswordLogsInAndShowsTheSessionText()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            b.Scegli(0)
            Assert.Equal("Connesso: demo - server di prova", b.Frm.lbStato.Text)
            Assert.False(Banco.Visibile(b.Frm.pnLogin))
            Assert.True(b.Frm.cmdDisconnetti.Enabled)
            Assert.StartsWith("LOGIN:I;", b.Server.Richieste(0))
            Assert.EndsWith(";secret;demo;*;;", b.Server.Richieste(0))
            Assert.Equal({"MSG:" & SOLNONEXPrompt2_Scelta_Settore__Key}, b.Dialoghi)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedThenAskedAgainWithTheUser()
        Using b As New Banco
            b.Risposte.Enqueue("OK")
            b.Risposte.Enqueue("secret")
            b.Risposte.Enqueue("demo")
            b.Risposte.Enqueue("No")
            b.Scegli(1)
            Assert.Equal({"MSG:KO Utente o password non validi.", "PWD:" & SOLNONEXPrompt2_Password_Key, "PWD:" & SOLNONEXPrompt2_KeyPass_Key & "secret'", "MSG:" & SOLNONEXPrompt2_Scelta_Settore__Key}, b.Dialoghi)
            Dim lstLogin = b.Server.Richieste.Where(Function(r) r.StartsWith("LOGIN:")).ToList
            Assert.Equal(2, lstLogin.Count)
            Assert.Contains(";sbagliata;demo;", lstLogin(0))
            Assert.Contains(";secret;demo;", lstLogin(1))
            Assert.Equal("Connesso: demo - server di prova", b.Frm.lbStato.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyPasswordAsksForItAndCancelLeavesTheLoginPanel()
        Using b As New Banco
            b.Risposte.Enqueue("")
            b.Scegli(2)
            Assert.Equal({"PWD:" & SOLNONEXPrompt2_Password_Key}, b.Dialoghi)
            Assert.Empty(b.Server.Richieste)
            Assert.True(Banco.Visibile(b.Frm.pnLogin))
            Assert.False(b.Frm.cmdDisconnetti.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DisconnettiSendsCondisconnettiAndBringsBackTheLoginPanel()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            b.Scegli(0)
            Chiama(b.Frm, "cmdDisconnetti_Click", b.Frm.cmdDisconnetti, EventArgs.Empty)
            Assert.Equal("CONDISCONNETTI", b.Server.Richieste.Last)
            Assert.Null(b.Frm.netStream)
            Assert.True(Banco.Visibile(b.Frm.pnLogin))
            Assert.Equal("Disconnesso dal Server", b.Frm.lbStato.Text)
            ' The left bar's button (still there) first shows the whole bar, then collapses it
            ' and expands it again: the login panel keeps its Config Personale button.
            For i As Integer = 1 To 3
                Chiama(b.Frm, "cmdBarLogin_Click", b.Frm.cmdBarLogin, EventArgs.Empty)
            Next
            Assert.True(Banco.Visibile(b.Frm.cmdConfig))
        End Using
    End Sub

    <Fact>
    Public Sub NoServerOnThePortGivesTheClientsOwnMessage()
        Using b As New Banco
            b.Server.Ferma()
            b.Scegli(0)
            Assert.Single(b.Dialoghi)
            Assert.StartsWith("MSG:" & NTSVERIFICA_LAVORO_ONLINE & SOLNONEXParStringa.PuntoEsc & NTSCONTROLLA_SERVER_PORTA_ONLINE, b.Dialoghi(0))
            Assert.True(Banco.Visibile(b.Frm.pnLogin))
        End Using
    End Sub
End Class
