' Part of the application server stand-in (see ServerApplicativo.vb): pictures, sounds and files
' between client and server. It serves them from its folder of files (CartellaFile, "file" beside
' the layouts folder, shipped with it) and stores what it receives, byte for byte, in CartellaRicevuti
' ("ricevuti" beside the layouts folder): the files dropped on a menu grid (in a subfolder named by
' the destination the client sends) and the drawings of picture boxes ("form_control.png").
' Binary data travels one character per byte, with the escapes of the client's FileToString (read
' back as IS_StringToImage and ShowFile read them) or, for sounds, those PlaySound reads. Separators
' and markers that are hidden strings are read and written with the same hidden-string stand-ins
' the client uses. Any other request passes on (Nothing).
Imports System.IO
Imports System.Text
Imports SytaVan
Imports SytaVan.fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN

Partial Public Class ServerApplicativo

    ''' <summary>The pictures (name & cIMMAGINE_EXT), sounds and documents it serves.</summary>
    Public Property CartellaFile As String
    ''' <summary>Where it stores the uploads and the drawings it receives.</summary>
    Public Property CartellaRicevuti As String

    ''' <summary>The sound that the demo's cmdSuono plays (SOUND=path?name: the client keeps it as name & the path's extension).</summary>
    Private Const SUONO_DEMO As String = "suono.wav?campanello"
    ''' <summary>The document that the upload screen's cmdDocumento sends (FILE=ext?content).</summary>
    Private Const DOCUMENTO As String = "documento.txt"
    ''' <summary>The upload screen: a form named frmMenu, whose grids take dropped files.</summary>
    Private Const FORM_INVIO As String = "frmMenu"

    Private Sub RegistraFile()
        Dim strBase As String = Path.GetFullPath(Path.Combine(strCartella, ".."))
        CartellaFile = Path.Combine(strBase, "file")
        CartellaRicevuti = Path.Combine(strBase, "ricevuti")
        lstGestori.Add(Gestore("", AddressOf RichiestaFile))
    End Sub

    Private Function RichiestaFile(oConn As Connessione, strRichiesta As String) As String
        Dim S As String = eSFm2vGuYq(3328)
        ' An upload first: its content may hold any of the words the other requests are known by.
        If strRichiesta.Contains(S) AndAlso strRichiesta.Contains(eSFm2vGuYq(23318)) Then
            Dim strRisposta As String = Ricevi(oConn, strRichiesta)
            If strRisposta IsNot Nothing Then Return strRisposta
        End If
        If strRichiesta.Contains(cIMMAGINE_RICHIESTA) Then Return Immagine(strRichiesta)
        If strRichiesta.Contains("???") AndAlso strRichiesta.Split("|"c).Length = 3 Then Return Suono(strRichiesta)
        If strRichiesta.Contains(trd_T40.prm_066) AndAlso strRichiesta.Contains(trd_T40.prm_073 & eSFm2vGuYq(23880)) Then Return Disegno(strRichiesta)
        If strRichiesta.Contains(NTSCLNVariable.varModule_SetQueueFile) OrElse strRichiesta.Contains(NTSCLNVariable.varModule_CopyFileFromClient) OrElse strRichiesta.EndsWith(NTSCLNVariable.varModule_GrpBox_Operations) Then
            ' The client announces the files, asks to copy each one (an empty reply accepts it),
            ' and sends UPLOADDIR after a file it skipped when no other is left.
            Scrivi("   upload: " & strRichiesta.Substring(strRichiesta.IndexOf(NTSCLNMask.varSep) + 1))
            Return ""
        End If
        If strRichiesta.Contains(S) AndAlso strRichiesta.EndsWith(eSFm2vGuYq(23476)) Then
            ' The end of a batch of uploads: the screen lists what arrived.
            Dim p As String() = strRichiesta.Substring(0, strRichiesta.Length - eSFm2vGuYq(23476).Length).Split({S}, StringSplitOptions.None)
            Dim strChiave As String = p(0) & "|" & p(1) & "|lbRicevuti"
            Dim strElenco As String = ""
            oConn.Valori.TryGetValue(strChiave, strElenco)
            oConn.Valori.Remove(strChiave)
            Return strChiave & "|TEXT=Ricevuti: " & strElenco
        End If
        Dim c As String() = strRichiesta.Split("@"c)
        If c.Length = 4 AndAlso c(3) = "CLICK" AndAlso Not strRichiesta.Contains("|") Then
            Select Case c(0) & "." & c(2)
                Case "frmDemo.cmdSuono" : Return c(0) & "|" & c(1) & "|" & c(2) & "|SOUND=" & SUONO_DEMO
                Case "frmDemo.cmdInvia" : Return LayoutInvio()
                Case FORM_INVIO & ".cmdDocumento"
                    If Not File.Exists(Path.Combine(CartellaFile, DOCUMENTO)) Then Return Chr(5) & "Documento non disponibile."
                    Dim data As Byte() = File.ReadAllBytes(Path.Combine(CartellaFile, DOCUMENTO))
                    ' ProcessServerMessage splits its reply at Chr(10): a document that holds one
                    ' can't travel whole in a FILE line.
                    If Array.IndexOf(data, CByte(10)) >= 0 Then Scrivi("   " & DOCUMENTO & " holds Chr(10): the client gets it cut")
                    Scrivi("   sending " & DOCUMENTO & " (" & data.Length & " bytes)")
                    Return c(0) & "|" & c(1) & "|" & c(2) & "|FILE=" & Path.GetExtension(DOCUMENTO).Substring(1) & "?" & InTesto(data)
            End Select
        End If
        Dim u As String() = strRichiesta.Split(Chr(22))
        If u.Length = 4 AndAlso u(0) = FORM_INVIO AndAlso u(3) = "unload" Then Return u(0) & "|" & u(1) & "|" & u(0) & "|CLOSE="
        Return Nothing
    End Function

    ''' <summary>
    ''' "form|id|control" & cIMMAGINE_RICHIESTA & "state|" (a tree adds its node index), or
    ''' "form|id|form" & cIMMAGINE_RICHIESTA & "control" for a form: cIMMAGINE_DATI and the
    ''' picture that the layouts give that control (IMAGE, IMAGEZOOM, ALIGN, IMAGEALIGN or
    ''' INPUTVALUE = cIMMAGINE & name), or "" when it has none.
    ''' </summary>
    Private Function Immagine(strRichiesta As String) As String
        Dim n As Integer = strRichiesta.IndexOf(cIMMAGINE_RICHIESTA)
        Dim p As String() = strRichiesta.Substring(0, n).Split("|"c)
        Dim strCoda As String = strRichiesta.Substring(n + cIMMAGINE_RICHIESTA.Length)
        If p.Length < 3 Then Return Nothing
        Dim strControllo As String = If(strCoda <> "" AndAlso Not strCoda.Contains("|"), strCoda, p(2))
        Dim strNome As String = NomeImmagine(p(0), strControllo)
        Dim strFile As String = If(strNome Is Nothing, Nothing, Path.Combine(CartellaFile, Path.GetFileName(strNome & cIMMAGINE_EXT)))
        If strFile Is Nothing OrElse Not File.Exists(strFile) Then
            Scrivi("   no picture for " & p(0) & "." & strControllo)
            Return ""
        End If
        Scrivi("   sending picture " & strFile)
        Return cIMMAGINE_DATI & InTesto(File.ReadAllBytes(strFile))
    End Function

    ''' <summary>The picture name (after cIMMAGINE) that a layout of the folder gives a control of a form.</summary>
    Private Function NomeImmagine(strForm As String, strControllo As String) As String
        For Each parte In PartiLayout(strForm)
            Dim n As Integer = parte.Value.IndexOf("="c)
            If parte.Key = strControllo AndAlso n > 0 AndAlso
                    {"IMAGE", "IMAGEZOOM", "ALIGN", "IMAGEALIGN", "INPUTVALUE"}.Contains(parte.Value.Substring(0, n)) AndAlso
                    parte.Value.Substring(n + 1).StartsWith(cIMMAGINE) Then
                Return parte.Value.Substring(n + 1 + cIMMAGINE.Length)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' PlaySound's request "form|id|control???path" (the path of a SOUND=path?name the server
    ''' sent): csSOLNONEXFileContent and the file of that name in CartellaFile, with "&amp;", "+"
    ''' and Chr(10) written as PlaySound reads them back (csANDUrl, csPlusUrl, Chr(172)).
    ''' </summary>
    Private Function Suono(strRichiesta As String) As String
        Dim strPercorso As String = strRichiesta.Substring(strRichiesta.IndexOf("???") + 3)
        Dim strFile As String = Path.Combine(CartellaFile, strPercorso.Substring(strPercorso.LastIndexOfAny({"\"c, "/"c}) + 1))
        If Not File.Exists(strFile) Then
            Scrivi("   no sound " & strFile)
            Return ""
        End If
        Dim data As Byte() = File.ReadAllBytes(strFile)
        ' PlaySound turns Chr(172) into Chr(10): a byte 172 can't travel intact.
        If Array.IndexOf(data, CByte(172)) >= 0 Then Scrivi("   " & strFile & " holds byte 172: the client gets it changed")
        Dim sb As New StringBuilder(data.Length)
        For Each b As Byte In data
            sb.Append(ChrW(b))
        Next
        Scrivi("   sending sound " & strFile & " (" & data.Length & " bytes)")
        Return csSOLNONEXFileContent & sb.ToString.Replace(csAND, csANDUrl).Replace(csPlus, csPlusUrl).Replace(Chr(10), Chr(172))
    End Function

    ''' <summary>
    ''' A picture box's drawing as its Leave sends it: "form S id S control M" (S = prm_066,
    ''' M = prm_073), eSFm2vGuYq(23880) and the PNG in Base64. Stored as form_control.png.
    ''' </summary>
    Private Function Disegno(strRichiesta As String) As String
        Dim p As String() = strRichiesta.Split({trd_T40.prm_066}, 3, StringSplitOptions.None)
        If p.Length < 3 Then Return Nothing
        Dim n As Integer = p(2).IndexOf(trd_T40.prm_073 & eSFm2vGuYq(23880))
        Dim strFile As String = Salva(Path.GetFileName(p(0) & "_" & p(2).Substring(0, n) & cIMMAGINE_EXT), "",
                                      Convert.FromBase64String(p(2).Substring(n + trd_T40.prm_073.Length + eSFm2vGuYq(23880).Length)), False)
        Scrivi("   drawing stored in " & strFile)
        Return ""
    End Function

    ''' <summary>
    ''' An upload (UploadChunkFileToDB): "form S id S form" eSFm2vGuYq(27510) "dir|name"
    ''' eSFm2vGuYq(23318) content for a file of up to 5,000,000 bytes (S = eSFm2vGuYq(3328)); a
    ''' larger one comes in parts "form S id S form S part S dir|name" eSFm2vGuYq(23318) content,
    ''' part eSFm2vGuYq(27440) the first, 27456 the next ones, 27472 the last. The client sends
    ''' the next part only while the reply ends with eSFm2vGuYq(27498).
    ''' </summary>
    Private Function Ricevi(oConn As Connessione, strRichiesta As String) As String
        Dim S As String = eSFm2vGuYq(3328)
        Dim nDati As Integer = strRichiesta.IndexOf(eSFm2vGuYq(23318))
        Dim strTesta As String = strRichiesta.Substring(0, nDati)
        Dim strParte As String = ""
        Dim strDest As String
        If strTesta.Contains(eSFm2vGuYq(27510)) Then
            strDest = strTesta.Substring(strTesta.IndexOf(eSFm2vGuYq(27510)) + eSFm2vGuYq(27510).Length)
            strTesta = strTesta.Substring(0, strTesta.IndexOf(eSFm2vGuYq(27510)))
        Else
            Dim q As String() = strTesta.Split({S}, 5, StringSplitOptions.None)
            If q.Length < 5 OrElse Not {eSFm2vGuYq(27440), eSFm2vGuYq(27456), eSFm2vGuYq(27472)}.Contains(q(3)) Then Return Nothing
            strParte = q(3)
            strDest = q(4)
            strTesta = q(0) & S & q(1)
        End If
        Dim p As String() = strTesta.Split({S}, StringSplitOptions.None)
        If p.Length < 2 Then Return Nothing
        Dim nSep As Integer = strDest.LastIndexOf(NTSCLNMask.varSep)
        Dim strNome As String = Path.GetFileName(strDest.Substring(nSep + 1))
        If strNome = "" Then Return Nothing
        Dim strCartellaDest As String = If(nSep > 0, Path.GetFileName(strDest.Substring(0, nSep)), "")
        Dim bAggiungi As Boolean = strParte <> "" AndAlso strParte <> eSFm2vGuYq(27440)
        Dim strFile As String = Salva(strNome, strCartellaDest, DaTesto(strRichiesta.Substring(nDati + eSFm2vGuYq(23318).Length)), bAggiungi)
        Scrivi("   upload " & If(bAggiungi, "continued in ", "stored in ") & strFile)
        If strParte = "" OrElse strParte = eSFm2vGuYq(27472) Then
            Dim strChiave As String = p(0) & "|" & p(1) & "|lbRicevuti"
            Dim strElenco As String = ""
            oConn.Valori.TryGetValue(strChiave, strElenco)
            oConn.Valori(strChiave) = If(String.IsNullOrEmpty(strElenco), "", strElenco & ", ") & strNome
            Return ""
        End If
        Return eSFm2vGuYq(27498)
    End Function

    Private Function Salva(strNome As String, strSotto As String, data As Byte(), bAggiungi As Boolean) As String
        Dim strDir As String = Path.Combine(CartellaRicevuti, strSotto)
        Directory.CreateDirectory(strDir)
        Dim strFile As String = Path.Combine(strDir, strNome)
        Using fs As New FileStream(strFile, If(bAggiungi, FileMode.Append, FileMode.Create))
            fs.Write(data, 0, data.Length)
        End Using
        Return strFile
    End Function

    ''' <summary>Bytes as the client's IS_StringToImage and ShowFile read them: one character per byte,
    ''' with the escapes of its FileToString.</summary>
    Public Shared Function InTesto(data As Byte()) As String
        Dim sb As New StringBuilder(data.Length)
        For Each b As Byte In data
            sb.Append(ChrW(b))
        Next
        Return sb.ToString.Replace(eSFm2vGuYq(23874), eSFm2vGuYq(23858)).Replace(eSFm2vGuYq(8798), eSFm2vGuYq(23286)).Replace(eSFm2vGuYq(14874), eSFm2vGuYq(23302))
    End Function

    ''' <summary>The bytes of a text that the client's FileToString wrote.</summary>
    Public Shared Function DaTesto(s As String) As Byte()
        s = s.Replace(eSFm2vGuYq(23286), eSFm2vGuYq(8798)).Replace(eSFm2vGuYq(23302), eSFm2vGuYq(14874)).Replace(eSFm2vGuYq(23858), eSFm2vGuYq(23874))
        Dim data(s.Length - 1) As Byte
        For i As Integer = 0 To s.Length - 1
            data(i) = CByte(AscW(s(i)))
        Next
        Return data
    End Function

    ''' <summary>
    ''' The upload screen that the demo's cmdInvia opens: a form named frmMenu, whose grid takes
    ''' dropped files (CreaChild gives drop handlers to the grids of frmMenu only), with the label
    ''' the client reads the destination from (named by the hidden string ProtectedStrings 30572).
    ''' </summary>
    Private Shared Function LayoutInvio() As String
        Return String.Join("|", {
            "CTRL=FORM;PARENT=;NAME=" & FORM_INVIO, "FORMNISTANCEID=1", "TEXT=Invio file",
            "CTRL=LABEL;PARENT=" & FORM_INVIO & ";NAME=lbCaption", "TEXT=Invio file", "LOCATION=0;0", "SIZE=30;600",
            "CTRL=LABEL;PARENT=" & FORM_INVIO & ";NAME=lbDestinazione", "TEXT=Destinazione:", "LOCATION=50;20", "SIZE=24;200",
            "CTRL=LABEL;PARENT=" & FORM_INVIO & ";NAME=" & ProtectedStrings.Store.GetString(30572), "TEXT=Documenti", "LOCATION=50;230", "SIZE=24;200",
            "CTRL=GRID;PARENT=" & FORM_INVIO & ";NAME=grFile", "LOCATION=85;20", "SIZE=200;560",
            "GRIDCOLUMNS=S;NAME=nome;INDEX=0;WIDTH=400;TEXT=Trascinare qui i file da inviare;ENABLE=False;VIS=True;SMRT=;MLEN=100",
            "ENABLED=False",
            "CTRL=LABEL;PARENT=" & FORM_INVIO & ";NAME=lbRicevuti", "TEXT=", "LOCATION=295;20", "SIZE=24;560",
            "CTRL=BUTTON;PARENT=" & FORM_INVIO & ";NAME=cmdDocumento", "TEXT=Scarica documento", "LOCATION=330;20", "SIZE=30;160", "ADDEVENT=CLICK"})
    End Function
End Class
