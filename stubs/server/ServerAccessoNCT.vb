' Part of the server stand-in (not the real server): the NCT DataCenter login. After frmPwd's NCT
' button, CONNETTI sends the password SOLNONEXParStringa.NCT and, as the user, the token that the
' sign-in stand-in issued (stubs/signin/login.html): user.ver.HMAC-SHA256(key: password, text:
' "user.ver") in hex. The token is good when the HMAC made with the password this server holds for
' that user is the same; the login then goes on as that user's own login.
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class ServerApplicativo
    Private Sub RegistraAccessoNCT()
        ' Ahead of the plain login, which would refuse the NCT password.
        lstGestori.Insert(0, Gestore(SOLNONEXOperazioniC.LoginC & SOLNONEXParStringa.DueP, AddressOf LoginNCT))
    End Sub

    ''' <summary>A login with the NCT password: a good token becomes its user's login, a bad one is
    ''' refused; any other login passes on (Nothing).</summary>
    Private Function LoginNCT(oConn As Connessione, strRichiesta As String) As String
        Dim parti As String() = strRichiesta.Split(SOLNONEXParStringa.PV(0))
        If parti.Length <= 6 OrElse parti(parti.Length - 5) <> SOLNONEXParStringa.NCT Then Return Nothing
        Dim strToken As String = parti(parti.Length - 4)
        Dim nFirma As Integer = strToken.LastIndexOf("."c)
        Dim nVer As Integer = If(nFirma > 0, strToken.LastIndexOf("."c, nFirma - 1), -1)
        Dim strPwd As String = Nothing
        If nVer <= 0 OrElse Not dicUtenti.TryGetValue(strToken.Substring(0, nVer), strPwd) OrElse
           Not String.Equals(FirmaNCT(strPwd, strToken.Substring(0, nFirma)), strToken.Substring(nFirma + 1), StringComparison.OrdinalIgnoreCase) Then
            Scrivi("   NCT token refused")
            Return Errore_Key & SOLNONEXParStringa.Risposta_KO_Key & " Token NCT DataCenter non valido."
        End If
        Scrivi("   NCT token of user '" & strToken.Substring(0, nVer) & "' accepted")
        parti(parti.Length - 5) = strPwd
        parti(parti.Length - 4) = strToken.Substring(0, nVer)
        Return Login(oConn, String.Join(SOLNONEXParStringa.PV, parti))
    End Function

    Private Shared Function FirmaNCT(strPwd As String, strTesto As String) As String
        Using h As New HMACSHA256(Encoding.UTF8.GetBytes(strPwd))
            Return BitConverter.ToString(h.ComputeHash(Encoding.UTF8.GetBytes(strTesto))).Replace("-", "")
        End Using
    End Function
End Class
