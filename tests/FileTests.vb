Imports System.IO
Imports SytaVan
Imports SytaVan.fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN
Imports SytaVanServer

''' <summary>
''' Pictures, sounds and files between client and server (issue 12), through frmMain's own code
''' against the server stand-in, which serves them from its folder (file/) and stores what it
''' receives in a folder of the test's own.
''' </summary>
Public Class FileTests
    Implements IDisposable

    Private ReadOnly strRicevuti As String = Path.Combine(Path.GetTempPath(), "sytavan-ricevuti-" & Guid.NewGuid.ToString("N"))
    Private b As Banco

    ''' <summary>The Demo session opened by a client that has kept no picture yet.</summary>
    Private Sub ApriDemo()
        File.Delete(Path.Combine(Application.StartupPath, "logo" & cIMMAGINE_EXT))
        b = New Banco
        b.Server.CartellaRicevuti = strRicevuti
        b.ApriSessione("1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If b IsNot Nothing Then b.Dispose()
        If Directory.Exists(strRicevuti) Then Directory.Delete(strRicevuti, True)
    End Sub

    Private Function Ctl(Of T As Control)(strNome As String) As T
        Return CType(b.Frm.pnChild.Controls(0).Controls.Find(strNome, True).Single, T)
    End Function

    ''' <summary>A left click released on a button, once the 500 ms after a build are over.</summary>
    Private Sub Clic(strNome As String)
        Dim cmd As Control = Ctl(Of Control)(strNome)
        cmd.Focus()
        Threading.Thread.Sleep(600)
        ClicSu(cmd)
    End Sub

    Private Shared Function Pixel(img As Image) As Integer()
        Using bmp As New Bitmap(img)
            Return Enumerable.Range(0, bmp.Width * bmp.Height).Select(Function(i) bmp.GetPixel(i Mod bmp.Width, i \ bmp.Width).ToArgb).ToArray
        End Using
    End Function

    Private Shared Function FileServer(strNome As String) As String
        Return Path.Combine(Application.StartupPath, "file", strNome)
    End Function

    ''' <summary>What the picture box sends (IS_ImageToString), read as the server reads it, comes back
    ''' through the server's picture reply (IS_StringToImage) with the same pixels.</summary>
    <Fact>
    Public Sub TheImageStringRoundTripKeepsThePixels()
        b = New Banco
        Dim bmp As New Bitmap(6, 4)
        bmp.SetPixel(0, 0, Color.Red)
        bmp.SetPixel(5, 3, Color.FromArgb(128, 0, 0, 255))
        bmp.SetPixel(2, 1, Color.FromArgb(255, 10, 200, 30))
        Dim s As String = b.Frm.IS_ImageToString(bmp)
        Assert.StartsWith(eSFm2vGuYq(23880), s)
        Dim data As Byte() = Convert.FromBase64String(s.Substring(eSFm2vGuYq(23880).Length))
        Dim img As Image = CType(Chiama(b.Frm, "IS_StringToImage", ServerApplicativo.InTesto(data)), Image)
        Assert.Equal(Pixel(bmp), Pixel(img))
    End Sub

    <Fact>
    Public Sub AnImageKeyShowsTheServersPictureAndTheSecondTimeTheCachedOne()
        ApriDemo()
        Dim pic = Ctl(Of ZALLAVEXPictureBox)("picLogo")
        Dim logo As Integer() = Pixel(Image.FromFile(FileServer("logo.png")))
        Assert.Equal(logo, Pixel(pic.Image))
        Assert.Single(b.Server.Richieste, "frmDemo|1|picLogo|IMAGE?|")
        pic.Image = Nothing
        b.Frm.ProcessServerMessage("frmDemo|1|picLogo|IMAGE=@logo")
        Assert.Equal(logo, Pixel(pic.Image))
        Assert.Single(b.Server.Richieste, "frmDemo|1|picLogo|IMAGE?|")
        Assert.Empty(b.Dialoghi.Skip(2))
    End Sub

    <Fact>
    Public Sub DrawingOnThePictureBoxAndLeavingItSendsAPictureTheServerStores()
        ApriDemo()
        Dim pic = Ctl(Of ZALLAVEXPictureBox)("picFirma")
        Chiama(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        Chiama(pic, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 150, 50, 0))
        Chiama(pic, "OnLeave", EventArgs.Empty)
        Dim strInviata As String = b.Server.Richieste.Last
        Assert.StartsWith("frmDemo" & trd_T40.prm_066 & "1" & trd_T40.prm_066 & "picFirma" & trd_T40.prm_073 & eSFm2vGuYq(23880), strInviata)
        Dim strFile As String = Path.Combine(strRicevuti, "frmDemo_picFirma.png")
        Assert.Equal(Convert.FromBase64String(strInviata.Substring(strInviata.IndexOf(eSFm2vGuYq(23880)) + eSFm2vGuYq(23880).Length)), File.ReadAllBytes(strFile))
        Dim disegno As Integer() = Pixel(Image.FromFile(strFile))
        Assert.Equal(Pixel(pic.Image), disegno)
        Assert.Contains(Color.Black.ToArgb, disegno)
    End Sub

    <Fact>
    Public Sub TheSoundIsFetchedOnceAndKeptBesideTheProgram()
        ' Deleted here, not in ApriDemo: under Mono the sound is read on a pool thread after Play
        ' returns, and a later test's delete could come first.
        File.Delete(Path.Combine(Application.StartupPath, "campanello.wav"))
        ApriDemo()
        Clic("cmdSuono")
        Assert.Equal(File.ReadAllBytes(FileServer("suono.wav")), File.ReadAllBytes(Path.Combine(Application.StartupPath, "campanello.wav")))
        b.Frm.ProcessServerMessage("frmDemo|1|cmdSuono|SOUND=suono.wav?campanello")
        Assert.Single(b.Server.Richieste, "frmDemo|1|cmdSuono???suono.wav")
        Assert.Empty(b.Dialoghi.Skip(2))
    End Sub

    ''' <summary>The upload screen (a frmMenu) opened, files dropped on its grid.</summary>
    Private Sub Trascina(ParamArray strFile() As String)
        Clic("cmdInvia")
        Dim gr = Ctl(Of ZALLAVEXGrid)("grFile")
        Chiama(gr, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, strFile), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    <Fact>
    Public Sub FilesDroppedOnTheMenuGridReachTheServersFolderByteForByte()
        ApriDemo()
        Dim rnd As New Random(12)
        Dim data(1)() As Byte
        Dim strFile(1) As String
        For i As Integer = 0 To 1
            data(i) = Enumerable.Range(0, 256).Select(Function(n) CByte(n)).Concat(Enumerable.Range(0, 3000).Select(Function(n) CByte(rnd.Next(256)))).ToArray
            strFile(i) = Path.Combine(Path.GetTempPath(), "sytavan-invio-" & i & ".bin")
            File.WriteAllBytes(strFile(i), data(i))
        Next
        Trascina(strFile)
        For i As Integer = 0 To 1
            Assert.Equal(data(i), File.ReadAllBytes(Path.Combine(strRicevuti, "Documenti", Path.GetFileName(strFile(i)))))
        Next
        Assert.Equal("Ricevuti: sytavan-invio-0.bin, sytavan-invio-1.bin", Ctl(Of ZALLAVEXLabel)("lbRicevuti").Text)
        Assert.Empty(b.Dialoghi.Skip(2))
    End Sub

    <Fact>
    Public Sub AFileOverTheSizeLimitIsRefusedWithTheCodesMessage()
        ApriDemo()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "sytavan-grande.bin")
        Using fs As New FileStream(strFile, FileMode.Create)
            fs.SetLength(10000001)
        End Using
        Trascina(strFile)
        Assert.Equal({"MSG:" & NTSCLNMessage.Msg_Step1MsgMaxSize & vbNewLine & strFile & vbNewLine & NTSCLNMessage.Msg_Step2MsgMaxSize & "10" & NTSCLNMessage.Msg_Step3MsgMaxSize}, b.Dialoghi.Skip(2))
        Assert.False(Directory.Exists(strRicevuti))
        Assert.Equal("frmMenu|1|UPLOADDIR", b.Server.Richieste.Last)
        File.Delete(strFile)
    End Sub

    ''' <summary>Three files chosen with a limit of 30 MB: the first, over it, is skipped; the
    ''' queued ones, of 10.5 MB, are asked for (over 5 MB) and sent, each against that limit.</summary>
    <Fact>
    Public Sub QueuedFilesAreCheckedAgainstTheCallersLimit()
        ApriDemo()
        Clic("cmdInvia")
        Dim strFile As String() = {"sytavan-coda-0.bin", "sytavan-coda-1.bin", "sytavan-coda-2.bin"}.Select(Function(s) Path.Combine(Path.GetTempPath(), s)).ToArray
        For i As Integer = 0 To 2
            Using fs As New FileStream(strFile(i), FileMode.Create)
                fs.SetLength(If(i = 0, 35000000, 10500000))
            End Using
        Next
        Try
            ' As UploadFile has them from its dialog: the others queued, the first given to
            ' CopyFile with the caller's limit (OK, then Yes to each long upload).
            Dim lstCoda = CType(Campo(b.Frm, "lstFileInCoda"), List(Of String))
            lstCoda.Clear()
            lstCoda.AddRange(strFile.Skip(1))
            b.Risposte.Enqueue("OK")
            b.Risposte.Enqueue("Sì")
            b.Risposte.Enqueue("Sì")
            Chiama(b.Frm, "CopyFile", b.Frm.pnChild.Controls(0), strFile(0), "Documenti", 30)
            Dim lst = b.Dialoghi.Skip(2).ToList
            Assert.Equal(3, lst.Count)
            Assert.Equal("MSG:" & NTSCLNMessage.Msg_Step1MsgMaxSize & vbNewLine & strFile(0) & vbNewLine & NTSCLNMessage.Msg_Step2MsgMaxSize & "30" & NTSCLNMessage.Msg_Step3MsgMaxSize, lst(0))
            Assert.StartsWith("MSG:" & NTSCLNMessage.Msg_StepLongUpload & vbNewLine & strFile(1) & vbNewLine, lst(1))
            Assert.StartsWith("MSG:" & NTSCLNMessage.Msg_StepLongUpload & vbNewLine & strFile(2) & vbNewLine, lst(2))
            For i As Integer = 1 To 2
                Assert.Equal(10500000, New FileInfo(Path.Combine(strRicevuti, "Documenti", Path.GetFileName(strFile(i)))).Length)
            Next
        Finally
            For Each s In strFile
                File.Delete(s)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ADrawingBoxShrunkToNothingAndBackTakesADrawing()
        Using frm As New Form
            Dim pic As New ZALLAVEXPictureBox With {.Bounds = New Rectangle(0, 0, 120, 60)}
            frm.Controls.Add(pic)
            frm.Show()
            pic.SOLNONEXEdit = True
            pic.Height = 0
            pic.Height = 60
            Chiama(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
            Chiama(pic, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 100, 40, 0))
            Assert.Equal(New Size(120, 60), pic.Image.Size)
            Assert.Contains(Color.Black.ToArgb, Pixel(pic.Image))
        End Using
    End Sub
End Class
