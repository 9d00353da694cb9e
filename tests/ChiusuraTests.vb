Imports SytaVan

''' <summary>Closing the program and the keys of the main window (issue 14).</summary>
Public Class ChiusuraTests
    Private Sub Chiudi(b As Banco)
        Chiama(b.Frm, "frmMain_FormClosing", b.Frm, New FormClosingEventArgs(CloseReason.UserClosing, False))
    End Sub

    <Fact>
    Public Sub ClosingWhileConnectedAsksAndLogsOut()
        Using b As New Banco
            b.ApriSessione("1")
            b.Dialoghi.Clear()
            b.Risposte.Enqueue("Yes")
            Chiudi(b)
            Assert.StartsWith("MSG:Tutte le form aperte verranno chiuse", b.Dialoghi.Single)
            Assert.Equal("CONDISCONNETTI", b.Server.Richieste.Last)
            Assert.Null(b.Frm.netStream)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWhileDisconnectedDoesNotAsk()
        Using b As New Banco
            Chiudi(b)
            Assert.Empty(b.Dialoghi)
            Assert.Empty(b.Server.Richieste)
        End Using
    End Sub

    <Fact>
    Public Sub EnterOnAFieldMovesToTheNextOne()
        Using b As New Banco
            b.ApriSessione("1")
            Dim ck As Control = b.Frm.SOLNONEXFindControlByName(b.Frm.pnChild, "ckAttivo")
            ck.Focus()
            Chiama(b.Frm, "frmMain_KeyUp", b.Frm, New KeyEventArgs(Keys.Enter))
            Assert.Equal("rbPrivato", b.Frm.SOLNONEXFindControlFocused(b.Frm.pnChild).Name)
        End Using
    End Sub
End Class
