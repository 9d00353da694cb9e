' Stand-in for the application server, which is not to be had here. It speaks the protocol that
' frmMain expects (CONNETTI, CONNETTI_A_SESSIONE, RICONNETTI, DISCONNETTI) with the program's own
' constants (src/Costanti.vb): login checked against the users it is given, the DB check, the
' divisori, the sectors, SESELENCO, CONNETTI n, LAYOUT? n, CONCONNETTI and CONDISCONNETTI. Each
' layout file of its folder is one session. Every answer is computed from the request and the
' folder; nothing is a canned transcript. A request it does not know gets an empty reply.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class ServerApplicativo

    ''' <summary>"OK " and two Chr(6): the head of a good SESELENCO or CONNETTI reply.</summary>
    Public Shared ReadOnly OK6 As String = "OK " & Chr(6) & Chr(6)
    ''' <summary>Between the forms of one LAYOUT? reply (the client keeps "//#" on the later ones).</summary>
    Public Const SEPARATORE_FORM As String = "//#|"

    Private ReadOnly strCartella As String
    Private ReadOnly dicUtenti As New Dictionary(Of String, String)
    Private ReadOnly oLog As TextWriter
    Private ReadOnly lstRichieste As New List(Of String)
    Private ReadOnly lstClient As New List(Of TcpClient)
    ' Answers by the start of the request, tried in order; an answer of Nothing passes the request
    ' on to the next entry. The answers to the screens' events are registered by the other parts
    ' of this class (Registra* below), each in its own file.
    Private ReadOnly lstGestori As New List(Of KeyValuePair(Of String, Func(Of Connessione, String, String)))
    ' The sessions opened, by user, Chr(6) and session name: a link that drops leaves its session
    ' here, for CONCONNETTI to reattach.
    Private ReadOnly dicSessioni As New Dictionary(Of String, Connessione)
    Private oListener As TcpListener

    ''' <summary>What the server knows of one client connection.</summary>
    Public Class Connessione
        Public Utente As String = ""
        Public Sessione As Integer = 0
        ''' <summary>The last value of each field of its screens, by "form|instance|control".</summary>
        Public Valori As New Dictionary(Of String, String)
    End Class

    ''' <param name="strCartellaLayout">One layout file (*.txt) per session, taken in name order.</param>
    ''' <param name="utenti">"user:password" for each user it accepts.</param>
    Public Sub New(strCartellaLayout As String, utenti As IEnumerable(Of String), Optional log As TextWriter = Nothing)
        strCartella = strCartellaLayout
        oLog = If(log, Console.Out)
        For Each strUtente As String In utenti
            Dim n As Integer = strUtente.IndexOf(SOLNONEXParStringa.DueP)
            If n > 0 Then dicUtenti(strUtente.Substring(0, n)) = strUtente.Substring(n + 1)
        Next
        lstGestori.Add(Gestore(SOLNONEXOperazioniC.LoginC & SOLNONEXParStringa.DueP, AddressOf Login))
        lstGestori.Add(Gestore(SOLNONEXSi_Controlla_DB_Key, Function(c, r) ""))
        lstGestori.Add(Gestore(SOLNONEXDivisori_Key, Function(c, r) SOLNONEXDivisori_Nominativo_Cliente_Key & "0" & SOLNONEXParStringa.PV & SOLNONEXDivisori_Ritenuta_Key & "0"))
        lstGestori.Add(Gestore(SOLNONEXSettoriDisponibili_Key, AddressOf Settori))
        lstGestori.Add(Gestore("SESELENCO", AddressOf ElencoSessioni))
        lstGestori.Add(Gestore("CONNETTI ", AddressOf ConnettiSessione))
        lstGestori.Add(Gestore("LAYOUT? ", AddressOf Layout))
        lstGestori.Add(Gestore("CONCONNETTI ", AddressOf Riattacca))
        lstGestori.Add(Gestore("CONDISCONNETTI", AddressOf Disconnetti))
        RegistraEventi()
        RegistraTesti()
        RegistraAccessoNCT()
        RegistraMenu()
        RegistraFile()
        RegistraAvvio()
        RegistraAmministrazione()
    End Sub

    ' The parts that add answers: screen events, text entry (autocomplete, smart art), the NCT
    ' DataCenter login, menus and toolbars, files, start modes, administration.
    Partial Private Sub RegistraEventi()
    End Sub
    Partial Private Sub RegistraTesti()
    End Sub
    Partial Private Sub RegistraAccessoNCT()
    End Sub
    Partial Private Sub RegistraMenu()
    End Sub
    Partial Private Sub RegistraFile()
    End Sub
    Partial Private Sub RegistraAvvio()
    End Sub
    Partial Private Sub RegistraAmministrazione()
    End Sub

    Private Shared Function Gestore(strInizio As String, f As Func(Of Connessione, String, String)) As KeyValuePair(Of String, Func(Of Connessione, String, String))
        Return New KeyValuePair(Of String, Func(Of Connessione, String, String))(strInizio, f)
    End Function

    ''' <summary>The port it listens on (the free one chosen when started with 0).</summary>
    Public ReadOnly Property Porta As Integer
        Get
            Return CType(oListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>Every request received so far, in order.</summary>
    Public ReadOnly Property Richieste As List(Of String)
        Get
            SyncLock lstRichieste
                Return New List(Of String)(lstRichieste)
            End SyncLock
        End Get
    End Property

    ''' <summary>Listens on 127.0.0.1 at nPorta (0: a free port, see Porta).</summary>
    Public Sub Avvia(nPorta As Integer)
        oListener = New TcpListener(IPAddress.Loopback, nPorta)
        oListener.Start()
        Dim th As New Thread(AddressOf Accetta) With {.IsBackground = True}
        th.Start()
    End Sub

    Public Sub Ferma()
        oListener.Stop()
        SyncLock lstClient
            For Each c As TcpClient In lstClient
                c.Close()
            Next
        End SyncLock
    End Sub

    Private Sub Accetta()
        Try
            Do
                Dim c As TcpClient = oListener.AcceptTcpClient()
                SyncLock lstClient
                    lstClient.Add(c)
                End SyncLock
                Dim th As New Thread(Sub() Servi(c)) With {.IsBackground = True}
                th.Start()
            Loop
        Catch ex As SocketException
            ' Ferma closed the listener.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>One request, one reply, until the client closes: each message is its length in
    ''' bytes (4 bytes, little endian) and its UTF-8 text, as frmMain.InviaRicevi sends them.</summary>
    Private Sub Servi(c As TcpClient)
        Dim oConn As New Connessione
        Try
            Using s As NetworkStream = c.GetStream()
                Do
                    Dim len As Byte() = Leggi(s, 4)
                    If len Is Nothing Then Exit Do
                    Dim strRichiesta As String = Encoding.UTF8.GetString(Leggi(s, BitConverter.ToInt32(len, 0)))
                    SyncLock lstRichieste
                        lstRichieste.Add(strRichiesta)
                    End SyncLock
                    Scrivi("<- " & Visibile(strRichiesta))
                    Dim data As Byte() = Encoding.UTF8.GetBytes(Rispondi(oConn, strRichiesta))
                    s.Write(BitConverter.GetBytes(data.Length), 0, 4)
                    s.Write(data, 0, data.Length)
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            ' The client went away.
        Finally
            c.Close()
            SyncLock lstClient
                lstClient.Remove(c)
            End SyncLock
        End Try
    End Sub

    Private Shared Function Leggi(s As NetworkStream, nCount As Integer) As Byte()
        Dim data(nCount - 1) As Byte
        Dim nRead As Integer = 0
        Do While nRead < nCount
            Dim n As Integer = s.Read(data, nRead, nCount - nRead)
            If n = 0 Then Return Nothing
            nRead += n
        Loop
        Return data
    End Function

    ''' <summary>The reply to one request: that of the first entry whose start it matches and that
    ''' answers (not Nothing), or "".</summary>
    Public Function Rispondi(oConn As Connessione, strRichiesta As String) As String
        For Each g In lstGestori
            If strRichiesta.StartsWith(g.Key) Then
                Dim strRisposta As String = g.Value(oConn, strRichiesta)
                If strRisposta IsNot Nothing Then Return strRisposta
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' LOGIN:I (or II);AB:…:MC:client info;password;user;three application fields. The password
    ''' and user are read from the end, since the client info is free text.
    ''' </summary>
    Private Function Login(oConn As Connessione, strRichiesta As String) As String
        Dim parti As String() = strRichiesta.Split(SOLNONEXParStringa.PV(0))
        Dim strUtente As String = If(parti.Length > 6, parti(parti.Length - 4), "")
        Dim strPwd As String = If(parti.Length > 6, parti(parti.Length - 5), "")
        Dim strAttesa As String = Nothing
        If Not dicUtenti.TryGetValue(strUtente, strAttesa) OrElse strAttesa <> strPwd Then
            Scrivi("   login refused for user '" & strUtente & "'")
            Return Errore_Key & SOLNONEXParStringa.Risposta_KO_Key & " Utente o password non validi."
        End If
        oConn.Utente = strUtente
        Scrivi("   login of user '" & strUtente & "'")
        ' Session text: "id:label", from index 5 to the first PV.
        Return OK6 & (dicUtenti.Keys.ToList.IndexOf(strUtente) + 1).ToString & SOLNONEXParStringa.DueP & strUtente & " - server di prova" & SOLNONEXParStringa.PV
    End Function

    ''' <summary>"OK" and "n;" for each session, or "OK" alone when the folder has none.</summary>
    Private Function Settori(oConn As Connessione, strRichiesta As String) As String
        Dim s As String = SOLNONEXParStringa.Risposta_OK_Key
        For n As Integer = 1 To Sessioni.Count
            s &= n.ToString & SOLNONEXParStringa.PV
        Next
        Return s
    End Function

    Private Function ElencoSessioni(oConn As Connessione, strRichiesta As String) As String
        Dim s As String = OK6
        Dim lst As List(Of String) = Sessioni()
        For n As Integer = 1 To lst.Count
            s &= n.ToString & " - " & Path.GetFileNameWithoutExtension(lst(n - 1)) & vbCrLf
        Next
        Return s
    End Function

    ''' <summary>"CONNETTI n" (n a number or a session name): OK6, the name and Chr(6).</summary>
    Private Function ConnettiSessione(oConn As Connessione, strRichiesta As String) As String
        Dim n As Integer = TrovaSessione(strRichiesta.Substring(9))
        If n = 0 Then Return "Sessione " & strRichiesta.Substring(9).Trim & " inesistente."
        oConn.Sessione = n
        Dim strNome As String = Path.GetFileNameWithoutExtension(Sessioni()(n - 1))
        SyncLock dicSessioni
            dicSessioni(oConn.Utente & Chr(6) & strNome) = oConn
        End SyncLock
        Return OK6 & strNome & Chr(6)
    End Function

    ''' <summary>"CONCONNETTI user Chr(6) session name Chr(6) login id": the session that user
    ''' opened, taken over by this link (OK6, the name and Chr(6)), or NOSESSION.</summary>
    Private Function Riattacca(oConn As Connessione, strRichiesta As String) As String
        Dim parti As String() = strRichiesta.Substring(12).Split(Chr(6))
        Dim oVecchia As Connessione = Nothing
        SyncLock dicSessioni
            If parti.Length < 2 OrElse Not dicSessioni.TryGetValue(parti(0) & Chr(6) & parti(1), oVecchia) Then Return "NOSESSION"
            dicSessioni(parti(0) & Chr(6) & parti(1)) = oConn
        End SyncLock
        oConn.Utente = oVecchia.Utente
        oConn.Sessione = oVecchia.Sessione
        oConn.Valori = oVecchia.Valori
        Return OK6 & parti(1) & Chr(6)
    End Function

    ''' <summary>
    ''' "LAYOUT? n": Chr(10), Chr(13), then the session's forms separated by "//#|". In the file
    ''' each line is one KEY=VALUE part of the layout, a line "//#" starts the next form, and lines
    ''' starting with "'" are comments.
    ''' </summary>
    Private Function Layout(oConn As Connessione, strRichiesta As String) As String
        Dim n As Integer = TrovaSessione(strRichiesta.Substring(8))
        If n = 0 Then Return Chr(5) & "Sessione " & strRichiesta.Substring(8).Trim & " inesistente."
        Dim lstForm As New List(Of String)
        Dim lstParti As New List(Of String)
        For Each strRiga As String In File.ReadAllLines(Sessioni()(n - 1), Encoding.UTF8)
            strRiga = strRiga.Trim
            If strRiga = "//#" Then
                lstForm.Add(String.Join("|", lstParti))
                lstParti.Clear()
            ElseIf strRiga <> "" AndAlso Not strRiga.StartsWith("'") Then
                lstParti.Add(strRiga)
            End If
        Next
        lstForm.Add(String.Join("|", lstParti))
        Return Chr(10) & Chr(13) & String.Join(SEPARATORE_FORM, lstForm.Where(Function(f) f <> ""))
    End Function

    Private Function Disconnetti(oConn As Connessione, strRichiesta As String) As String
        Scrivi("   user '" & oConn.Utente & "' disconnects")
        oConn.Utente = ""
        oConn.Sessione = 0
        Return SOLNONEXParStringa.Risposta_OK_Key
    End Function

    ''' <summary>The KEY=VALUE parts of the layouts that belong to the controls of screen strForm,
    ''' their CTRL= lines included, in file order, each with its control's name.</summary>
    Private Function PartiLayout(strForm As String) As List(Of KeyValuePair(Of String, String))
        Dim lst As New List(Of KeyValuePair(Of String, String))
        For Each strFile As String In Sessioni()
            Dim strFormFile As String = "", strCtl As String = ""
            For Each strRiga As String In File.ReadAllLines(strFile, Encoding.UTF8)
                strRiga = strRiga.Trim
                If strRiga.StartsWith("CTRL=") Then
                    strCtl = strRiga.Substring(strRiga.IndexOf(";NAME=") + 6)
                    If strRiga.StartsWith("CTRL=FORM;") Then strFormFile = strCtl
                End If
                If strFormFile = strForm Then lst.Add(New KeyValuePair(Of String, String)(strCtl, strRiga))
            Next
        Next
        Return lst
    End Function

    Private Function Sessioni() As List(Of String)
        Dim lst As List(Of String) = Directory.GetFiles(strCartella, "*.txt").ToList
        lst.Sort(StringComparer.Ordinal)
        Return lst
    End Function

    ''' <summary>The session numbered or named strSessione (1-based), or 0.</summary>
    Private Function TrovaSessione(strSessione As String) As Integer
        strSessione = strSessione.Trim
        Dim lst As List(Of String) = Sessioni()
        Dim n As Integer
        If Integer.TryParse(strSessione, n) Then Return If(n >= 1 AndAlso n <= lst.Count, n, 0)
        Return lst.FindIndex(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), strSessione, StringComparison.OrdinalIgnoreCase)) + 1
    End Function

    Private Sub Scrivi(s As String)
        SyncLock oLog
            oLog.WriteLine(s)
            oLog.Flush()
        End SyncLock
    End Sub

    ''' <summary>The request as a line of the log: control characters as &lt;n&gt;, long ones cut.</summary>
    Private Shared Function Visibile(s As String) As String
        Dim sb As New StringBuilder
        For Each ch As Char In If(s.Length > 300, s.Substring(0, 300) & "…", s)
            If AscW(ch) < 32 Then sb.Append("<" & AscW(ch) & ">") Else sb.Append(ch)
        Next
        Return sb.ToString
    End Function
End Class
