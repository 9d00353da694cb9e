Imports SytaVan
Imports SytaVanServer

''' <summary>Start modes (issue 13): the start string and the reconnection of a dropped session.</summary>
Public Class AvvioTests
    ''' <summary>Starts frmMain again with strAvvio as its start parameters.</summary>
    Private Sub AvviaCon(b As Banco, strAvvio As String)
        b.Frm.GetType().GetField("sParametri", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(b.Frm, strAvvio)
        Chiama(b.Frm, "frmMain_Activated", b.Frm, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub AStartStringLogsInWithItsPasswordUserAndApplications()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            AvviaCon(b, "127.0.0.1:" & b.Server.Porta & " secret demo APP1 APP2 ")
            Assert.EndsWith(";secret;demo;APP1;APP2;", b.Server.Richieste(0))
            Assert.Equal("Connesso: demo - server di prova", b.Frm.lbStato.Text)
            Assert.False(Banco.Visibile(b.Frm.pnLogin))
        End Using
    End Sub

    <Fact>
    Public Sub AProfileNumberLogsInOnceWhateverTheLaterActivations()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            AvviaCon(b, TASTO_SEL_PROFILO & "1")
            Chiama(b.Frm, "frmMain_Activated", b.Frm, EventArgs.Empty)
            Assert.Single(b.Server.Richieste.Where(Function(r) r.StartsWith("LOGIN:")))
            Assert.Equal("Connesso: demo - server di prova", b.Frm.lbStato.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ABadPortInTheStartStringGivesTheErrorAndTheLoginPanel()
        Using b As New Banco
            Dim nPorta As Integer = b.Server.Porta
            b.Server.Ferma()
            AvviaCon(b, "127.0.0.1:" & nPorta & " secret demo APP1")
            Assert.StartsWith("MSG:" & NTSVERIFICA_LAVORO_ONLINE, b.Dialoghi.Single)
            Assert.True(Banco.Visibile(b.Frm.pnLogin))
        End Using
    End Sub

    ''' <summary>Starts frmMain again as "SytaVan.exe NTSWEB:port address password user APP1" does,
    ''' runs verifica with the web port, then stops the web listener.</summary>
    Private Sub InModoWeb(b As Banco, strPassword As String, verifica As Action(Of Integer))
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim nWeb As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim app As Object = GetType(frmMain).Assembly.GetType("SytaVan.My.MyProject").GetProperty("Application", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim pi = app.GetType().GetProperty("InternalCommandLine", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        pi.SetValue(app, New ObjectModel.ReadOnlyCollection(Of String)({"NTSWEB:" & nWeb, "127.0.0.1:" & b.Server.Porta, strPassword, "demo", "APP1"}))
        Try
            Chiama(b.Frm, "frmMain_Shown", b.Frm, EventArgs.Empty)
        Finally
            pi.SetValue(app, Nothing)
        End Try
        Try
            Chiama(b.Frm, "frmMain_Activated", b.Frm, EventArgs.Empty)
            verifica(nWeb)
        Finally
            ' The listener's loop stops on bWsStop: under Mono a closed HttpListener still says
            ' IsListening, and the loop would go on catching its errors until the run ends.
            GetType(frmMain).GetField("bWsStop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(b.Frm, True)
            CType(Campo(b.Frm, "oWebListener"), Net.HttpListener).Close()
        End Try
    End Sub

    <Fact>
    Public Sub InWebModeTheWordsAfterThePortLogInAndARequestGetsTheServersReply()
        Using b As New Banco
            b.Risposte.Enqueue("No")
            InModoWeb(b, "secret",
                Sub(nWeb)
                    Assert.EndsWith(";secret;demo;APP1;;", b.Server.Richieste(0))
                    Assert.False(Banco.Visibile(b.Frm))
                    ' The listener hands the request to the window's thread, which the test's is.
                    Dim t = Task.Run(Function() New Net.WebClient().UploadString("http://127.0.0.1:" & nWeb & "/", "SESELENCO"))
                    Dim dtFine As Date = Now.AddSeconds(10)
                    Do Until t.IsCompleted OrElse Now > dtFine
                        Application.DoEvents()
                    Loop
                    Assert.Equal(b.Server.Rispondi(New ServerApplicativo.Connessione, "SESELENCO"), t.Result)
                    Assert.Equal("SESELENCO", b.Server.Richieste.Last)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub InWebModeARefusedLoginLeavesTheFormAnsweringTheStatusWithTheConnectionClosed()
        Using b As New Banco
            b.Risposte.Enqueue("OK")
            b.Risposte.Enqueue("")
            InModoWeb(b, "sbagliata",
                Sub(nWeb)
                    Assert.Equal({"MSG:KO Utente o password non validi.", "PWD:" & SOLNONEXPrompt2_Password_Key}, b.Dialoghi)
                    Assert.False(b.Frm.IsDisposed)
                    Assert.Null(b.Frm.netStream)
                    Assert.Equal(b.Frm.lbStato.Text, Chiama(b.Frm, "RispondiWeb", "SESELENCO"))
                    Assert.DoesNotContain("SESELENCO", b.Server.Richieste)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ADroppedSessionIsReconnectedAndTheRequestSentAgain()
        Using b As New Banco
            b.ApriSessione("1")
            Assert.Equal("Connesso a: Demo", b.Frm.lbStato.Text)
            Dim nPorta As Integer = b.Server.Porta
            b.Server.Ferma()
            Dim oNuovo As New ServerApplicativo(IO.Path.Combine(Application.StartupPath, "layouts"), {"demo:secret"}, IO.TextWriter.Null)
            oNuovo.Avvia(nPorta)
            Try
                b.Frm.InviaRicevi("frmDemo|1|frmDemo|ACTIVATED")
                Assert.Equal({"CONCONNETTI demo" & Chr(6) & "Demo" & Chr(6) & "1", "CONNETTI Demo", "frmDemo|1|frmDemo|ACTIVATED"}, oNuovo.Richieste)
            Finally
                oNuovo.Ferma()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ALinkDroppedWhileTheServerKeepsTheSessionIsReattachedAndTheRequestSentAgain()
        Using b As New Banco
            b.ApriSessione("1")
            Dim nDialoghi As Integer = b.Dialoghi.Count
            Dim n As Integer = b.Server.Richieste.Count
            b.Frm.server.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
            b.Frm.InviaRicevi("frmDemo|1|frmDemo|ACTIVATED")
            Assert.Equal({"CONCONNETTI demo" & Chr(6) & "Demo" & Chr(6) & "1", "frmDemo|1|frmDemo|ACTIVATED"}, b.Server.Richieste.Skip(n))
            Assert.Equal(nDialoghi, b.Dialoghi.Count)
            Assert.NotNull(b.Frm.netStream)
        End Using
    End Sub
End Class
