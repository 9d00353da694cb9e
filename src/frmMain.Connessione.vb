' Keeps the client's TCP link to the server and drives the main form's session lifecycle:
' attaching to a session and building child forms from its layouts, resending a request after the
' link drops, tearing the session down, and saving appearance settings to a local file. Every
' server exchange goes through InviaRicevi, which reads whole replies with LeggiByte and, while
' bConnesso is set, calls RICONNETTI when the link fails. CONNETTI_A_SESSIONE writes the session
' title into lbStato, and RICONNETTI later reads it back from there to reattach to the same
' session. DISCONNETTI clears bConnesso before its last request, so a failure at that point does
' not start a reconnect.
Imports System.Net.Sockets
Imports System.IO
Imports System.IO.Ports
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTabbedMdi
Imports DevExpress.Utils


Partial Public Class frmMain

    Inherits NTSFORM

    ''' <summary>
    ''' Set only while DISCONNETTI disposes the remaining child controls; its Finally block clears
    ''' it again.
    ''' </summary>
    Private bInDisconnessione As Boolean
    ''' <summary>
    ''' Gates the automatic reconnect in InviaRicevi: an IOException is retried only while this is
    ''' True.
    ''' </summary>
    Private bConnesso As Boolean


    Private dsRegistro As DataSet


    Private lstFormAperti As List(Of FormOpen)

    ''' <summary>
    ''' When True, DISCONNETTI closes a single remaining child without asking, whatever that child's
    ''' name is.
    ''' </summary>
    Private bChiusuraLibera As Boolean

    ''' <summary>
    ''' Reset to 0 by DISCONNETTI.
    ''' </summary>
    Private nIdSessione As Integer
    Private nIdUtente As Integer

    Private sServerHost As String
    Private nServerPort As Integer
    ''' <summary>
    ''' Sent as the first Chr(6)-separated field of CONCONNETTI when RICONNETTI reattaches.
    ''' </summary>
    Private sUtente As String

    ''' <summary>
    ''' True only while CONNETTI_A_SESSIONE is creating child forms from the server's layouts; its
    ''' Finally block resets it.
    ''' </summary>
    Private bCaricaLayout As Boolean

#Region "Connect/Disconnect"
    ''' <summary>
    ''' Replaces the broken socket with a new one, then asks the server to reattach this user to the
    ''' session named in lbStato. Returns True only when the server accepts. Outside the debugger
    ''' Timer1 is stopped for the whole attempt, and it starts again only on success, so after a
    ''' failure it stays stopped.
    ''' </summary>
    Public Function RICONNETTI() As Boolean
        Dim sCmd As String = ""
        Dim sRis As String = ""
        Dim sTitle As String = ""
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Timer1 is stopped so it does not run while the link is being rebuilt.
            If Not Debugger.IsAttached And Not Timer1 Is Nothing Then Timer1.Stop()

            If Not netStream Is Nothing Then
                netStream.Close()
            End If
            If Not server Is Nothing Then
                server.Close()
            End If
            netStream = Nothing
            server = Nothing
            Try
                ' The new client connects to strServerIp and iServerPort, not to the sServerHost
                ' and nServerPort fields.
                server = New TcpClient(strServerIp, iServerPort)
            Catch exSck As Exception
                ' Timeout, refused and process-limit socket errors show a short retry message, and
                ' any other error shows the full exception text.
                If exSck.ToString.Contains("WSAETIMEDOUT") Or exSck.ToString.Contains("WSAECONNREFUSED") Or exSck.ToString.Contains("WSAEPROCLIM") Then
                    MessageBox.Show(Me, "Impossibile contattare l'Abaco Server. Riprovare più tardi.", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show(Me, exSck.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                If Not netStream Is Nothing Then
                    netStream.Close()
                End If
                netStream = Nothing
                Return False
            End Try
            netStream = server.GetStream
            SetNetStreamTimeOut()

            ' The session title is the status text after the first ":" ("Connesso a: <session>"),
            ' trimmed.
            sTitle = Me.lbStato.Text.Substring(Me.lbStato.Text.IndexOf(":") + 1).Trim
            ' The request carries three Chr(6)-separated fields: the user, the title taken from
            ' lbStato, and strIdSessione.
            sCmd = "CONCONNETTI " & sUtente & Chr(6) & sTitle & Chr(6) & strIdSessione
            ' This call runs while InviaRicevi has bInReconnect set, so an IOException here is not
            ' retried and goes to this method's outer Catch.
            sRis = InviaRicevi(sCmd)
            ' A reply with the "OK " + Chr(6) + Chr(6) prefix means the server reattached the old
            ' session. A NOSESSION reply leads to a fresh CONNETTI on the same title. Any other
            ' reply is shown as an error and the method returns False.
            If sRis = "NOSESSION" Then
                sCmd = "CONNETTI " & sTitle
                sRis = InviaRicevi(sCmd)
                If Not sRis.StartsWith("OK " + Chr(6) + Chr(6)) Then
                    MessageBox.Show(Me, "Impossibile ripristinare la connessione al server per il seguente motivo:" & vbCrLf & sRis, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    netStream.Close()
                    netStream = Nothing
                    Return False
                End If
            ElseIf Not sRis.StartsWith("OK " + Chr(6) + Chr(6)) Then
                MessageBox.Show(Me, "Impossibile ripristinare la connessione al server per il seguente motivo:" & vbCrLf & sRis, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                netStream.Close()
                netStream = Nothing
                Return False
            End If

            If Not Debugger.IsAttached And Not Timer1 Is Nothing Then Timer1.Start()
            Return True

        Catch exTcp As Exception
            If exTcp.ToString.Contains("WSAETIMEDOUT") Or exTcp.ToString.Contains("WSAECONNREFUSED") Or exTcp.ToString.Contains("WSAEPROCLIM") Then
                MessageBox.Show(Me, "Impossibile contattare l'Abaco Server. Riprovare più tardi.", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show(Me, exTcp.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            netStream.Close()
            netStream = Nothing
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Read and write timeouts are in milliseconds, so reads may wait 300000 ms (five minutes).
    ''' Writes are cut to 15000 ms (15 seconds) outside the debugger, and under the debugger both
    ''' stay at five minutes to allow stepping.
    ''' </summary>
    Public Sub SetNetStreamTimeOut()
        If Not netStream Is Nothing Then
            If Debugger.IsAttached Then
                netStream.ReadTimeout = 300000
                netStream.WriteTimeout = 300000
            Else
                netStream.ReadTimeout = 300000
                netStream.WriteTimeout = 15000
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends one request to the server and returns its one reply. Each message travels as its
    ''' length in bytes (4 bytes, little endian) followed by its UTF-8 text, so replies may hold
    ''' Chr(5), Chr(6), Chr(10) and layouts of any length. Without a connection the reply is "".
    ''' When the link of a connected session drops, RICONNETTI rebuilds it and the request is sent
    ''' again.
    ''' </summary>
    Public Function InviaRicevi(ByVal strRichiesta As String) As String
        If netStream Is Nothing Then Return ""
        ' Records when the last request was sent.
        dtLastCommand = Now
        Try
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(strRichiesta)
            netStream.Write(BitConverter.GetBytes(data.Length), 0, 4)
            netStream.Write(data, 0, data.Length)
            Dim nLen As Integer = BitConverter.ToInt32(LeggiByte(4), 0)
            Return System.Text.Encoding.UTF8.GetString(LeggiByte(nLen))
        Catch ex As IO.IOException When bConnesso And Not bInReconnect
            bInReconnect = True
            Dim bRiconnesso As Boolean = RICONNETTI()
            bInReconnect = False
            If Not bRiconnesso Then Throw
            Return InviaRicevi(strRichiesta)
        End Try
    End Function

    ''' <summary>
    ''' Returns exactly nCount bytes, calling Read as many times as needed because one Read may
    ''' return fewer. With nCount = 0 the array is empty and the loop does not run, so an empty
    ''' reply decodes to "".
    ''' </summary>
    Private Function LeggiByte(ByVal nCount As Integer) As Byte()
        Dim data(nCount - 1) As Byte
        Dim nRead As Integer = 0
        Do While nRead < nCount
            Dim n As Integer = netStream.Read(data, nRead, nCount - nRead)
            ' A Read of 0 means the peer closed the stream. Throwing IOException here lets
            ' InviaRicevi's filter treat it as a dropped link.
            If n = 0 Then Throw New IO.IOException("Unable to read data from the transport connection: the server closed it.")
            nRead += n
        Loop
        Return data
    End Function

    ''' <summary>
    ''' Rebuilds the registry table from the two skin combos, serialises the whole dsConfigurazione
    ''' with its schema, Base64-encodes it, passes it through Codifica and overwrites the file in
    ''' the startup folder. Any exception is swallowed, and the function then returns False, the
    ''' default value of Boolean.
    ''' </summary>
    Public Function WriteRegedit() As Boolean
        Try
            dsConfigurazione.Tables(SBC2015.TABLE_REG).Clear()
            ' An empty combo adds no row, so with both combos empty the table is saved with no
            ' rows.
            If cbProfili.Text <> "" Then
                dsConfigurazione.Tables(SBC2015.TABLE_REG).Rows.Add("SKIN_MENU", cbProfili.Text)
            End If
            If cbStyle.Text <> "" Then
                dsConfigurazione.Tables(SBC2015.TABLE_REG).Rows.Add("SKIN_STYLE", cbStyle.Text)
            End If

            Dim sXml As String = ""
            Dim stream As New MemoryStream
            dsConfigurazione.WriteXml(stream, XmlWriteMode.WriteSchema)
            sXml = Convert.ToBase64String(stream.ToArray)
            Codifica(sXml)

            ' Any existing file is deleted first, so the new content replaces it completely.
            If IO.File.Exists(Application.StartupPath & SBC2015.REG_FILE) Then
                IO.File.Delete(Application.StartupPath & SBC2015.REG_FILE)
            End If
            Dim sw As New StreamWriter(Application.StartupPath & SBC2015.REG_FILE)
            sw.Write(sXml)
            sw.Flush()
            sw.Close()
            sw.Dispose()
            sw = Nothing
            Return True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Closes the child forms, tells the server the session is over and returns the form to its
    ''' login state. Without bForce, the user is asked to confirm when more than one child is open
    ''' or when the only one is not freely closable, and answering No returns False before anything
    ''' changes. Any exception is shown and the function returns False.
    ''' </summary>
    Public Function DISCONNETTI(ByVal bForce As Boolean) As Boolean

        Dim sResp As String
        Try
            If pnChild.Controls.Count > 0 Then
                ' A lone child closes without asking when it is the starter form, the calendar
                ' form, or bChiusuraLibera is set. For example, one open starter gives True, and
                ' two open forms give False.
                Dim bClose As Boolean = (pnChild.Controls.Count = 1 And (pnChild.Controls(0).Name = SBC2015.STARTER_NAME Or pnChild.Controls(0).Name = SBC2015.FORM_XTRA_CAL Or Me.bChiusuraLibera))
                If bClose Then
                    Me.ChiudiChild(pnChild.Controls(0), True, False)
                Else
                    If Not bForce Then
                        If MessageBox.Show(Me, "Attenzione ci sono ancora maschere aperte." & vbCrLf & "Vuoi chiudere la connessione con server?", TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            Return False
                        End If
                    End If
                    ' The loop runs backwards so indexes stay valid if closing a form removes it
                    ' from lstChildZorder.
                    For k = Me.lstChildZorder.Count - 1 To 0 Step -1
                        Me.ChiudiChild(Me.lstChildZorder(k).Form, True, False)
                    Next
                    ' The form left at index 0 of pnChild is closed last, after every form in the
                    ' z-order list.
                    Me.ChiudiChild(pnChild.Controls(0), True, False)
                End If
            End If

            ' Cleared before CONDISCONNETTI so an IOException in that request is not turned into a
            ' reconnect. The server's reply is discarded.
            bConnesso = False
            sResp = InviaRicevi("CONDISCONNETTI")
            sResp = ""
            If netStream IsNot Nothing Then
                netStream.Close()
                server.Close()
                netStream = Nothing
                server = Nothing
            End If
            Me.lbStato.Text = "Disconnesso dal Server"
            liChilds.Items.Clear()
            nIdSessione = 0
            nIdUtente = 0
            cmdConfig.Visible = True
            Me.cmdConfig.Enabled = True
            cbProfili.Visible = False
            Me.cmdConn.Enabled = True
            pnLogin.Visible = True
            Me.cmdConn.Focus()
            Me.ckReset.Enabled = True
            Me.cmdDisconnetti.Enabled = False
            cmdDisconnetti.Visible = False
            bInDisconnessione = True
            ' Runs backwards because disposing a control removes it from pnChild.Controls.
            For k = pnChild.Controls.Count - 1 To 0 Step -1
                pnChild.Controls(k).Dispose()
            Next
            liChilds.Visible = False
            lbMenu.Visible = False

            If Debugger.IsAttached Then

            Else
                Timer1.Stop()
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bInDisconnessione = False
        End Try

    End Function

    ''' <summary>
    ''' Attaches to a session and builds one child form per layout the server sends. With nSession =
    ''' 0 the user picks a session from the server's list, and any other value is used directly. A
    ''' CONNETTI failure shows the server's text and kills the process. A layout the client cannot
    ''' build also kills the process.
    ''' </summary>
    Public Function CONNETTI_A_SESSIONE(ByVal nSession As Integer) As Boolean
        Dim sCmd As String
        Dim sResp As String = ""
        Dim sSession As String = ""
        Dim nSize As Integer = 0
        Dim nPos As Integer = 0, nCnt As Integer
        Try
            'controlla i child ed eventualmente richiedi la chiusura
            If pnChild.Controls.Count > 0 Then
                ' Only the starter form may be open; any other child blocks the connection.
                If pnChild.Controls(0).Name = SBC2015.STARTER_NAME Then
                Else
                    MessageBox.Show(Me, "Impossibile effettuare una connessione finchè ci sono maschere aperte!", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If
            sCmd = "SESELENCO"
            sResp = InviaRicevi(sCmd)
            If nSession = 0 Then
                ' A reply that is exactly the five-character prefix "OK " + Chr(6) + Chr(6) means
                ' the list is empty.
                If sResp = "OK " + Chr(6) + Chr(6) Then
                    MessageBox.Show(Me, "Al momento non ci sono sessioni disponibili!", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                Else
                    If sResp.StartsWith("OK " + Chr(6) + Chr(6)) Then
                        ' Substring(5) skips that prefix, so the prompt shows only the list. When
                        ' the reply is not OK, sSession stays "" and the method returns False.
                        sSession = InputBox("Seleziona il numero della sessione da connettere." & vbCrLf & vbCrLf + sResp.Substring(5) & vbCrLf, "", "")
                    Else
                        MessageBox.Show(Me, sResp, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    If sSession = "" Then
                        Return False
                    Else
                        If pnChild.Controls.Count > 0 Then
                            Me.ChiudiChild(pnChild.Controls(0), True, False)
                        End If
                    End If
                End If
            Else
                sSession = nSession.ToString
            End If

            sCmd = "CONNETTI " + sSession
            sResp = InviaRicevi(sCmd)
            If sResp.StartsWith("OK " + Chr(6) + Chr(6)) Then
                nPos = sResp.IndexOf(Chr(6), 5)
                ' The title lies between the prefix and the next Chr(6). For example, "OK " &
                ' Chr(6) & Chr(6) & "ABC" & Chr(6) & "..." gives nPos = 8 and the label "Connesso
                ' a: ABC". RICONNETTI reads this label back.
                Me.lbStato.Text = "Connesso a: " + sResp.Substring(5, nPos - 5)

                sCmd = "LAYOUT? " + sSession
                sResp = InviaRicevi(sCmd)
                'ulteriori informazioni tipo update in corso... payload...
                nPos = sResp.IndexOf(Chr(10))
                ' Any text before the first Chr(10) is dropped. When the reply already starts with
                ' Chr(10), nPos is 0 and the reply is kept whole.
                If nPos > 0 Then
                    sResp = sResp.Substring(nPos)
                End If
                If Not sResp.StartsWith(Chr(10)) Then
                    ' A reply starting with Chr(5) is reported, cut to 10000 characters, and
                    ' processing goes on. Any other start kills the process.
                    If sResp.StartsWith(Chr(5)) Then
                        If sResp.Length > 10000 Then sResp = sResp.Substring(0, 10000)
                        MessageBox.Show(Me, "Abaco Server ha incontrato il seguente problema: " & sResp, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        MessageBox.Show(Me, "Comando inviato dalla maschera di upload layout non è valido!", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Process.GetCurrentProcess.Kill()
                        Return False
                    End If
                End If

                ' Drops the first two characters of what remains before splitting the layouts.
                sResp = sResp.Substring(2)

                If sResp.Trim() <> "" Then
                    bCaricaLayout = True
                    nPos = sResp.IndexOf("//#")
                    ' The text before the first "//#" becomes the first layout. Each later layout
                    ' keeps its leading "//#", because the search restarts from index 1 of the
                    ' rest. For example, "A//#B//#C" yields "A" and "//#B" here, and "//#C" after
                    ' the loop.
                    Do While (nPos > -1)
                        Dim sLayout As String = sResp.Substring(0, nPos)
                        If Not Me.CreaChild(sLayout, Nothing, False, Nothing) Then
                            Process.GetCurrentProcess.Kill()
                            Return False
                        Else
                            If pnChild.Controls.Count > 0 Then
                                ' Each newly created child, the last control in pnChild, is docked
                                ' to fill the panel.
                                pnChild.Controls(pnChild.Controls.Count - 1).Dock = DockStyle.Fill
                            End If
                        End If
                        sResp = sResp.Substring(nPos)
                        If sResp.Length > 1 Then
                            nPos = sResp.IndexOf("//#", 1)
                        Else
                            nPos = -1
                        End If
                    Loop

                    ' The text after the last marker is created as the final layout when it is
                    ' longer than one character.
                    If sResp.Length > 1 Then
                        If Not Me.CreaChild(sResp, Nothing, False, Nothing) Then
                            Process.GetCurrentProcess.Kill()
                            Return False
                        Else
                            If pnChild.Controls.Count > 0 Then
                                pnChild.Controls(pnChild.Controls.Count - 1).Dock = DockStyle.Fill
                            End If
                        End If
                    End If
                End If
                Return True
            Else
                If sResp.Length > 10000 Then sResp = sResp.Substring(0, 10000)
                MessageBox.Show(Me, "Abaco Server ha incontrato il seguente problema: " & sResp, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Process.GetCurrentProcess.Kill()


            End If

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bCaricaLayout = False
        End Try
    End Function

#End Region


End Class
