Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports SytaVan
Imports SytaVanServer

''' <summary>frmPwd's NCT DataCenter login (issue 10): its loopback listener, and the server
''' stand-in's NCT login.</summary>
Public Class NCTTests
    ''' <summary>
    ''' Shows a frmPwd whose attempt has the verifier "42", starts its listener on a free loopback
    ''' port as cmdLoginNct does (handler, then the listener on a task), sends it one request with
    ''' strQuery, then waits for the dialog to close or the listener to end. Message boxes are
    ''' answered and their text kept in lstMsg. Returns the receiver page the request got, or "".
    ''' </summary>
    Private Shared Function Richiesta(p As frmPwd, strQuery As String, lstMsg As List(Of String), ByRef strUrl As String) As String
        Dim tcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        tcp.Start()
        strUrl = "http://localhost:" & CType(tcp.LocalEndpoint, IPEndPoint).Port & "/"
        tcp.Stop()
        Dim tm As Timer = QuandoSiApre(AddressOf EMessaggio, Sub(f)
                                                                 lstMsg.Add(CStr(Campo(f, "msgbox_text")))
                                                                 f.Controls.OfType(Of Button).First.PerformClick()
                                                             End Sub)
        p.Show()
        GetType(frmPwd).GetField("strVerificatore", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(p, "42")
        AddHandler p.LoginResult, CType([Delegate].CreateDelegate(GetType(frmPwd.LoginResultEventHandler), p, "LoginResults"), frmPwd.LoginResultEventHandler)
        Dim u As String = strUrl
        ' On a pool thread, as Login's Task.Run; Result comes once the listener has started.
        Dim tAscolto As Task = Task.Factory.StartNew(Function() CType(Chiama(p, "ReceiveLoginResult", u), Task)).Result
        Dim tPagina As Task(Of String) = Task.Run(Function() New WebClient().DownloadString(u & strQuery))
        Dim tFine As DateTime = Now.AddSeconds(20)
        Do While p.Visible AndAlso Not tAscolto.IsCompleted AndAlso Now < tFine
            Application.DoEvents()
        Loop
        tm.Stop()
        Return If(tPagina.Wait(5000), tPagina.Result, "")
    End Function

    <Fact>
    Public Sub TokenWithTheRightVerGoesToStrNCTOutAndClosesTheDialog()
        Dim lstMsg As New List(Of String), strUrl As String = ""
        Using p As New frmPwd
            Dim strPagina As String = Richiesta(p, "?token=demo.42.abc&ver=42", lstMsg, strUrl)
            Assert.Equal("demo.42.abc", p.strNCTOut)
            Assert.False(p.Visible)
            Assert.Empty(lstMsg)
            Assert.Equal(Web.Dc.API.ReceiverPageHtml.GetReceiverHtmlPage(), strPagina)
        End Using
    End Sub

    <Theory>
    <InlineData("?token=demo.41.abc&ver=41", "Verificatore di tentavio di accesso non congruente.")>
    <InlineData("?error=access_denied&token=demo.42.abc&ver=42", " Errore: access_denied")>
    Public Sub WrongVerOrErrorIsShownAndTheDialogStaysWithTheListenerClosed(strQuery As String, strErrore As String)
        Dim lstMsg As New List(Of String), strUrl As String = ""
        Using p As New frmPwd
            Dim strPagina As String = Richiesta(p, strQuery, lstMsg, strUrl)
            Assert.Equal("", p.strNCTOut)
            Assert.True(p.Visible)
            Assert.Single(lstMsg)
            Assert.EndsWith(strErrore, lstMsg(0))
            ' The request got its whole page and the port is free again: the listener was closed.
            Assert.Equal(Web.Dc.API.ReceiverPageHtml.GetReceiverHtmlPage(), strPagina)
            Dim l As New HttpListener
            l.Prefixes.Add(strUrl)
            l.Start()
            l.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ServerAcceptsATokenSignedWithTheUsersPasswordAndRefusesAnother()
        Dim srv As New ServerApplicativo(IO.Path.GetTempPath(), {"demo:secret"}, IO.TextWriter.Null)
        Dim strFirma As String
        Using h As New HMACSHA256(Encoding.UTF8.GetBytes("secret"))
            strFirma = BitConverter.ToString(h.ComputeHash(Encoding.UTF8.GetBytes("demo.42"))).Replace("-", "").ToLower
        End Using
        Dim strLogin As String = "LOGIN:I;AB:x;c;d;" & SOLNONEXParStringa.NCT & ";demo.42.{0};*;;"
        Dim oConn As New ServerApplicativo.Connessione
        Assert.StartsWith(ServerApplicativo.OK6 & "1:demo - server di prova", srv.Rispondi(oConn, String.Format(strLogin, strFirma)))
        Assert.Equal("demo", oConn.Utente)
        Assert.Equal("E:KO Token NCT DataCenter non valido.", srv.Rispondi(New ServerApplicativo.Connessione, String.Format(strLogin, "00" & strFirma.Substring(2))))
    End Sub
End Class
