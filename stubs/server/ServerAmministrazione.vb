' Part of the application server stand-in (see ServerApplicativo.vb): the administration command
' that the client's cmdAdm sends (NTSCStr(31334) followed by what the user typed). The answer is the
' server's own state: what it has received and how many clients are connected.
Partial Public Class ServerApplicativo
    Private Sub RegistraAmministrazione()
        lstGestori.Add(Gestore(SytaVan.NTSCStr(31334), AddressOf Amministrazione))
    End Sub

    Private Function Amministrazione(oConn As Connessione, strRichiesta As String) As String
        Dim nClient As Integer
        SyncLock lstClient
            nClient = lstClient.Count
        End SyncLock
        Return "Comando '" & strRichiesta.Substring(SytaVan.NTSCStr(31334).Length) & "' dell'utente '" & oConn.Utente & "': " & Richieste.Count & " richieste ricevute, " & nClient & " client collegati."
    End Function
End Class
