Imports System.Net
Imports System.Net.Sockets

''' <summary>frmMain's one send-and-receive call: one framed request, one framed reply.</summary>
Public Class InviaRiceviTests
    <Fact>
    Public Sub ReplyWithControlCharactersArrivesWhole()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim received As String = Nothing
        Dim serverTask = Threading.Tasks.Task.Run(
            Sub()
                Using c As TcpClient = listener.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                    Dim len(3) As Byte
                    s.Read(len, 0, 4)
                    Dim data(BitConverter.ToInt32(len, 0) - 1) As Byte
                    Dim n As Integer = 0
                    Do While n < data.Length : n += s.Read(data, n, data.Length - n) : Loop
                    received = Text.Encoding.UTF8.GetString(data)
                    Dim reply As Byte() = Text.Encoding.UTF8.GetBytes(Chr(10) & Chr(13) & "CTRL=FORM;PARENT=;NAME=frmA|TEXT=è" & Chr(5) & Chr(6) & New String("x"c, 100000))
                    s.Write(BitConverter.GetBytes(reply.Length), 0, 4)
                    s.Write(reply, 0, reply.Length)
                End Using
            End Sub)
        Dim frm As New SytaVan.frmMain
        frm.server = New TcpClient("127.0.0.1", port)
        frm.netStream = frm.server.GetStream()
        Dim answer As String = frm.InviaRicevi("LAYOUT? 1")
        serverTask.Wait()
        listener.Stop()
        Assert.Equal("LAYOUT? 1", received)
        Assert.StartsWith(Chr(10) & Chr(13) & "CTRL=FORM;PARENT=;NAME=frmA|TEXT=è" & Chr(5) & Chr(6), answer)
        Assert.Equal(100000 + 38, answer.Length)
    End Sub
End Class
