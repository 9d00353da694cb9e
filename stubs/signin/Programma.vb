' SytaVanSignin: a stand-in for the NCT DataCenter sign-in service, not the real one. It answers
' every request on the address it is given with login.html (beside the program), the page that
' frmPwd's NCT button opens, and logs each request.
'     mono SytaVanSignin.exe <address, e.g. http://127.0.0.1:8086/>
' The program's Web.LoginPage setting (SytaVan.exe.config) names the same address.
Imports System.IO
Imports System.Net

Module Programma
    Function Main(args As String()) As Integer
        Console.WriteLine("SytaVanSignin: stand-in for the NCT DataCenter sign-in page (not the real one).")
        If args.Length < 1 Then
            Console.WriteLine("Usage: SytaVanSignin.exe <address, e.g. http://127.0.0.1:8086/>")
            Return 1
        End If
        Dim data As Byte() = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "login.html"))
        Dim oListener As New HttpListener
        oListener.Prefixes.Add(args(0))
        oListener.Start()
        Console.WriteLine("Serving login.html on " & args(0) & ". Ctrl+C stops it.")
        Do
            Dim c As HttpListenerContext = oListener.GetContext()
            Console.WriteLine("<- " & c.Request.RawUrl)
            c.Response.ContentType = "text/html; charset=utf-8"
            c.Response.ContentLength64 = data.Length
            c.Response.OutputStream.Write(data, 0, data.Length)
            c.Response.Close()
        Loop
    End Function
End Module
