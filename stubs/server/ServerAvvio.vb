' Part of the application server stand-in (see ServerApplicativo.vb): the upgrade. A client whose
' version (sent with its login) is below VersioneMinima gets the upgrade reply (Codici_Errore_Key)
' and then, on "UPGRADE app:MODULE", the bytes of FileAggiornamento, written one character per byte
' as the client's ShowFile reads them.
Imports System.IO

Partial Public Class ServerApplicativo
    ''' <summary>The lowest client version that may log in; Nothing accepts every version.</summary>
    Public Property VersioneMinima As Version
    ''' <summary>The file sent to a client that must be upgraded.</summary>
    Public Property FileAggiornamento As String

    Private Sub RegistraAvvio()
        lstGestori.Insert(0, Gestore(SOLNONEXOperazioniC.LoginC & SOLNONEXParStringa.DueP, AddressOf LoginDaAggiornare))
        lstGestori.Add(Gestore(SOLNONEXUpgrade_Richiesta_Key, AddressOf Aggiornamento))
    End Sub

    ''' <summary>
    ''' The login request holds "…:MODULE:version:MC:…": a version below VersioneMinima answers the
    ''' upgrade; any other login passes on (Nothing).
    ''' </summary>
    Private Function LoginDaAggiornare(oConn As Connessione, strRichiesta As String) As String
        If VersioneMinima Is Nothing Then Return Nothing
        Dim n As Integer = strRichiesta.IndexOf(SOLNONEXParStringa.DueP_MC_DueP)
        If n < 0 Then Return Nothing
        Dim strTesta As String = strRichiesta.Substring(0, n)
        Dim oVersione As Version = Nothing
        If Not Version.TryParse(strTesta.Substring(strTesta.LastIndexOf(SOLNONEXParStringa.DueP) + 1), oVersione) OrElse oVersione >= VersioneMinima Then Return Nothing
        Scrivi("   client version " & oVersione.ToString & " is below " & VersioneMinima.ToString & ": upgrade")
        Return Codici_Errore_Key
    End Function

    Private Function Aggiornamento(oConn As Connessione, strRichiesta As String) As String
        If FileAggiornamento Is Nothing OrElse Not File.Exists(FileAggiornamento) Then Return Chr(5) & "Aggiornamento non disponibile."
        Dim sb As New Text.StringBuilder
        For Each b As Byte In File.ReadAllBytes(FileAggiornamento)
            sb.Append(ChrW(b))
        Next
        Scrivi("   sending " & FileAggiornamento & " (" & sb.Length & " bytes)")
        Return sb.ToString
    End Function
End Class
