' Provides a password prompt that can also sign in through the browser using a one-shot loopback
' HTTP callback. Clicking cmdLoginNct attaches LoginResults to the LoginResult event, picks a
' loopback port, and builds a login URL carrying that callback address, a client id and a random
' verifier. It then starts ReceiveLoginResult on the thread pool and passes the URL to
' frmMain.ApriConSistema. The listener validates the first callback it gets and raises
' LoginResult, which LoginResults marshals to the UI thread. The OK, Cancel and lost-password
' paths close the form with strNCTOut empty.
Imports System.Net
Imports System.Net.Sockets

Partial Public Class frmPwd
    ''' <summary>
    ''' Holds the token after a successful browser sign-in; every other path in this form leaves it
    ''' empty.
    ''' </summary>
    Public strNCTOut As String = ""
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Richiesta Pwd"
    Private Sub cmdOk_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdOk.KeyUp
        ' Enter on the focused button reuses the mouse-up handler; Nothing is passed as event
        ' args, which that handler never reads.
        If cmdOk.ContainsFocus And e.KeyCode = System.Windows.Forms.Keys.Enter Then cmdOk_MouseUp(cmdOk, Nothing)
    End Sub

    Private Sub edPwd_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles edPwd.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then cmdOk_MouseUp(cmdOk, Nothing)
    End Sub

    Private Sub cmdOk_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.MouseUp
        strNCTOut = ""
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        strNCTOut = ""
        edPwd.Text = ""
        Me.Close()
    End Sub

    Private Sub frmPwd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strNCTOut = ""
        edPwd.Focus()
    End Sub

    Private Sub LoginResults(strState As String, strError As String)
        ' Detaching first means a single callback is handled once per click. The event is raised
        ' from the background listener, so Invoke is needed before touching the UI.
        RemoveHandler Me.LoginResult, AddressOf LoginResults

        If strState = "ERROR" Then
            Invoke(New ShowMessageDelegate(AddressOf ShowLoginSolverResult), strError)
        Else
            ' On success the second argument carries the token, not an error text.
            strNCTOut = strError
            Invoke(New ShowMessageDelegate(AddressOf ShowLoginSolverResult), "")
        End If
    End Sub

    Private Sub ShowLoginSolverResult(ByVal oParams As Object)
        ' An empty string signals success and closes the form; any other text is shown as an error
        ' and the form stays open.
        If Not oParams.ToString = "" Then
            MessageBox.Show(Me, oParams.ToString, frmMain.TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub cmdLostPwd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLostPwd.Click
        If MessageBox.Show(Me, "Azzerare la password verrà richiesto in fase di collegamento.
Avrai bisogno del Seriale del Database e di indirizzo web di accesso.

Vuoi azzerare la password?", "Dimenticato la password ?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' Leaves "+" in edPwd as the form's result for the reset choice, with no token.
            edPwd.Text = "+"
            strNCTOut = ""
            Me.Close()
        End If
    End Sub

    Private Sub frmPwd_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        lbPwd.Width = edPwd.Width
    End Sub

    Private Sub cmdLoginNct_Click(sender As Object, e As EventArgs) Handles cmdLoginNct.Click
        AddHandler Me.LoginResult, AddressOf LoginResults
        strNCTOut = ""
        Login()
    End Sub

#End Region


#Region "Classi Login Dc"
    Public Event LoginResult(strState As String, strError As String)

    Private Delegate Sub ShowMessageDelegate(ByVal oParams As Object)

    Private Function GetAppConfigValue(app As String) As String
        ' A null or blank key is returned unchanged without a config lookup.
        If String.IsNullOrWhiteSpace(app) Then Return app

        ' For example, "DC.LoginPage" becomes "Web.LoginPage" under the default lgn, or
        ' "Core.LoginPage" when lgn is Core.
        If app.StartsWith("DC.") Then
            If lgn = ApplicationTypeEnum.Core Then
                app = app.Replace("DC.", "Core.")
            Else
                app = app.Replace("DC.", "Web.")
            End If
        End If
        Return System.Configuration.ConfigurationManager.AppSettings(app)
    End Function

    Private strVerificatore As String = ""


    Private lgn As ApplicationTypeEnum = ApplicationTypeEnum.Web
    Private strClientIDIdentity As String = "YOUR_CLIENT_ID"

    Private Sub Login()
        Try
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Port 0 makes the OS pick a free loopback port. The TcpListener is stopped at once so
            ' HttpListener can bind that port.
            Dim listener = New TcpListener(System.Net.IPAddress.Loopback, 0)
            listener.Start()
            Dim port As Integer = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()

            Dim localUrl = "http://localhost:" + CStr(port) + "/"

            ' A fresh verifier is made for each attempt, and the callback must echo it back in
            ' "ver".
            strVerificatore = NewVerifier()
            strNCTOut = ""
            ' The local URL is escaped because it travels as a query value.
            Dim url = GetAppConfigValue("DC.LoginPage") + "#/login?ldc=" + Uri.EscapeDataString(localUrl) + "&cid=" + strClientIDIdentity + "&ver=" + strVerificatore

            ' The listener runs off the UI thread so the form stays responsive while waiting for
            ' the browser.
            Task.Run(
                    Async Function()
                        Await ReceiveLoginResult(localUrl)
                    End Function)


            frmMain.ApriConSistema(url)


        Catch ex As Exception
            MsgBox("Si è verificato un errore durante il Login col seguente errore: " + ex.ToString, MsgBoxStyle.Exclamation, "Dimenticato la password ?")
        End Try

    End Sub

    Private Shared Function NewVerifier() As String
        Dim bytes(7) As Byte
        Using rng = System.Security.Cryptography.RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        ' Masking the sign bit keeps the number non-negative, so the verifier is plain decimal
        ' digits with no minus sign.
        Return (BitConverter.ToInt64(bytes, 0) And Long.MaxValue).ToString()
    End Function

    Private Async Function ReceiveLoginResult(localUrl As String) As Task
        Dim listener = New HttpListener()

        listener.Prefixes.Add(localUrl)
        listener.Start()

        ' Only the first incoming request is served. The browser receives the receiver page
        ' whatever the outcome.
        Dim context = Await listener.GetContextAsync()
        Dim response As HttpListenerResponse = context.Response
        Dim responseString As String = Web.Dc.API.ReceiverPageHtml.GetReceiverHtmlPage()

        Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(responseString)
        response.ContentLength64 = buffer.Length
        Dim output As System.IO.Stream = response.OutputStream
        Await output.WriteAsync(buffer, 0, buffer.Length)

        Dim strError = context.Request.QueryString.Get("error")
        Dim strToken = context.Request.QueryString.Get("token")
        Dim strVer = context.Request.QueryString.Get("ver")

        ' Checks run in order: a provider error, then a missing token or verifier, then a verifier
        ' mismatch. "ok" with the token is raised only when all of these pass.
        If Not String.IsNullOrWhiteSpace(strError) Then
            RaiseEvent LoginResult("ERROR", "Non sei abilitato ad entrare con le credenziali del tuo account ""NCT Data Center""." + vbCrLf + vbCrLf + " Errore: " + strError)
        Else
            If strToken Is Nothing OrElse strVer Is Nothing Then
                RaiseEvent LoginResult("ERROR", "Si è verificato un errore durante l'elaborazione dello script.")
            Else
                If strVer <> strVerificatore Then
                    RaiseEvent LoginResult("ERROR", "Verificatore di tentavio di accesso non congruente.")
                Else
                    RaiseEvent LoginResult("ok", strToken)
                    ' On this path the output stream and the listener are closed only after this delay.
                    Await Task.Delay(TimeSpan.FromSeconds(10))
                End If
            End If
        End If

        ' Closing the stream ends the response to the browser, and closing the listener frees the
        ' port.
        output.Close()
        listener.Close()
    End Function
#End Region


End Class
