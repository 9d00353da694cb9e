' SytaVanServer: a stand-in for the application server, not the real one. It serves the layout
' files of a folder to the SytaVan client on 127.0.0.1 and logs each request it receives.
'     mono SytaVanServer.exe <port> [<layout folder>] <user:password> [<user:password> …]
'                            [versione=<lowest client version> aggiorna=<file sent to upgrade>]
' Without a folder argument it uses the "layouts" folder beside the program.
Imports System.IO

Module Programma
    Function Main(args As String()) As Integer
        Console.WriteLine("SytaVanServer: stand-in for the application server (not the real one).")
        Dim nPorta As Integer
        If args.Length < 2 OrElse Not Integer.TryParse(args(0), nPorta) Then
            Console.WriteLine("Usage: SytaVanServer.exe <port> [<layout folder>] <user:password> [<user:password> …]")
            Return 1
        End If
        Dim strCartella As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "layouts")
        Dim nUtenti As Integer = 1
        If Directory.Exists(args(1)) Then
            strCartella = args(1)
            nUtenti = 2
        End If
        Dim lstOpzioni = args.Skip(nUtenti).Where(Function(a) a.StartsWith("versione=") Or a.StartsWith("aggiorna="))
        Dim oServer As New ServerApplicativo(strCartella, args.Skip(nUtenti).Except(lstOpzioni))
        For Each strOpzione As String In lstOpzioni
            If strOpzione.StartsWith("versione=") Then oServer.VersioneMinima = New Version(strOpzione.Substring(9))
            If strOpzione.StartsWith("aggiorna=") Then oServer.FileAggiornamento = strOpzione.Substring(9)
        Next
        oServer.Avvia(nPorta)
        Console.WriteLine("Listening on 127.0.0.1:" & oServer.Porta & ", layouts from " & Path.GetFullPath(strCartella) & ". Ctrl+C stops it.")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Module
