' Part of the application server stand-in (see ServerApplicativo.vb): the answers to the events of
' the Demo screen (frmDemo in layouts/Demo.txt) and to Esc on any screen, computed from what the
' client sends and from what the connection has received before (Connessione.Valori), in the reply
' format of the client's ProcessServerMessage. Messages whose separators are hidden strings are
' read with the same hidden-string stand-ins the client builds them with. Any other request passes
' on (Nothing).
Imports System.IO
Imports System.Text
Imports SytaVan

Partial Public Class ServerApplicativo

    ''' <summary>The archive of the demo's tree: node name, parent name ("" at the root), text.</summary>
    Private Shared ReadOnly Archivio As String()() = {
        New String() {"cli", "", "Clienti"},
        New String() {"cli1", "cli", "Rossi SpA"},
        New String() {"cli2", "cli", "Bianchi Srl"},
        New String() {"for", "", "Fornitori"},
        New String() {"for1", "for", "Verdi & C."}}
    ''' <summary>The provinces the demo's combo offers when it asks for its items.</summary>
    Private Shared ReadOnly Province As String() = {"Roma", "Torino", "Milano", "Napoli", "Firenze"}

    ''' <summary>One event of a screen as the client reports it.</summary>
    Private Class Evento
        Public Form As String = ""
        Public Istanza As String = ""
        Public Controllo As String = ""
        ''' <summary>LEAVE, VALUECHANGED, CHECKEDCHANGED, ITEMS (a combo asks for its items),
        ''' UNLOAD, or the word the client sends (CLICK, GOTFOCUS, KEYPRESS, SELECT, CHANGED, …).</summary>
        Public Tipo As String = ""
        Public Valore As String = ""
    End Class

    Private Sub RegistraEventi()
        lstGestori.Add(Gestore("", AddressOf RispostaEvento))
    End Sub

    ''' <summary>
    ''' Reads the four shapes of an event message:
    ''' "form S instance S control MARK value" (S = trd_T40.prm_066; MARK prm_073 for a left field,
    ''' prm_037 a combo choice, prm_171 a check box, prm_172 a combo asking for its items);
    ''' "form@instance@control@CLICK" (GOTFOCUS, MOUSEDOWN, KEYPRESS={ENTER}@TEXT=value, …);
    ''' "form Chr(22) instance Chr(22) form Chr(22) unload" (Esc);
    ''' "form Chr(22) instance Chr(22) text(" (a shortcut of the screen: its NTSD text);
    ''' "form|instance|control|WORD|value" (tree, list, BUILTONCREATION=True, …).
    ''' </summary>
    Private Shared Function LeggiEvento(strRichiesta As String) As Evento
        Dim ev As New Evento
        Dim p As String()
        If strRichiesta.Contains(trd_T40.prm_066) Then
            p = strRichiesta.Split({trd_T40.prm_066}, 3, StringSplitOptions.None)
            If p.Length < 3 Then Return Nothing
            Dim nMarca As Integer = -1
            For Each m In {New String() {trd_T40.prm_073, "LEAVE"}, New String() {trd_T40.prm_037, "VALUECHANGED"},
                           New String() {trd_T40.prm_171, "CHECKEDCHANGED"}, New String() {trd_T40.prm_172, "ITEMS"}}
                Dim n As Integer = p(2).IndexOf(m(0))
                If n > 0 AndAlso (nMarca = -1 OrElse n < nMarca) Then
                    nMarca = n
                    ev.Controllo = p(2).Substring(0, n)
                    ev.Tipo = m(1)
                    ev.Valore = p(2).Substring(n + m(0).Length)
                End If
            Next
            If nMarca = -1 Then Return Nothing
        ElseIf strRichiesta.Contains(Chr(22)) Then
            p = strRichiesta.Split(Chr(22))
            If p.Length = 3 AndAlso p(2).EndsWith("(") Then
                ev.Valore = p(2).Substring(0, p(2).Length - 1)
                ev.Tipo = "SHORTCUT"
            ElseIf p.Length <> 4 OrElse p(3) <> "unload" Then
                Return Nothing
            Else
                ev.Controllo = p(2)
                ev.Tipo = "UNLOAD"
            End If
        ElseIf strRichiesta.Contains("@") AndAlso Not strRichiesta.Contains("|") Then
            p = strRichiesta.Split({"@"c}, 4)
            If p.Length < 4 Then Return Nothing
            ev.Controllo = p(2)
            ev.Tipo = p(3)
            If ev.Tipo.StartsWith("KEYPRESS=") Then
                ev.Valore = ev.Tipo.Substring(ev.Tipo.IndexOf("@TEXT=") + 6)
                ev.Tipo = "KEYPRESS"
            End If
        Else
            p = strRichiesta.Split({"|"c}, 4)
            If p.Length < 4 Then Return Nothing
            ev.Controllo = p(2)
            Dim n As Integer = p(3).IndexOfAny({"|"c, "="c})
            ev.Tipo = If(n = -1, p(3), p(3).Substring(0, n))
            ev.Valore = If(n = -1, "", p(3).Substring(n + 1))
        End If
        ev.Form = p(0)
        ev.Istanza = p(1)
        Return ev
    End Function

    Private Function RispostaEvento(oConn As Connessione, strRichiesta As String) As String
        Dim ev As Evento = LeggiEvento(strRichiesta)
        If ev Is Nothing Then Return Nothing
        Dim strForm As String = ev.Form & "|" & ev.Istanza & "|"
        If ev.Tipo = "UNLOAD" Then
            ' Esc closes any screen, and the server forgets its values.
            For Each k As String In oConn.Valori.Keys.Where(Function(x) x.StartsWith(strForm)).ToList
                oConn.Valori.Remove(k)
            Next
            Return strForm & ev.Form & "|CLOSE="
        End If
        If ev.Tipo = "KEYPRESS" Then
            ' Enter in a field: the server keeps its text and moves the focus to the next field. In
            ' a grid the focus goes on to the next cell, which the grid has done: it stays there
            ' (@DOPO), and the client does not move it; the grid's value (Salva's count of rows)
            ' is left as it is.
            If PartiLayout(ev.Form).Any(Function(p) p.Key = ev.Controllo AndAlso p.Value.StartsWith("CTRL=GRID;")) Then Return strForm & ev.Controllo & "|SETFOCUS=@DOPO"
            oConn.Valori(strForm & ev.Controllo) = ev.Valore
            Return ProssimoCampo(ev)
        End If
        If ev.Tipo = "SHORTCUT" Then
            ' A shortcut is the click of the button whose text it names.
            ev.Controllo = PartiLayout(ev.Form).FirstOrDefault(Function(x) x.Value = "TEXT=" & ev.Valore).Key
            ev.Tipo = "CLICK"
        End If
        If ev.Form <> "frmDemo" Then Return Nothing
        Select Case ev.Controllo & " " & ev.Tipo
            Case "txtNome LEAVE"
                ' The unchanged token keeps the value the server has; the text otherwise arrives
                ' with "\" doubled, Chr(13) and quotes as tokens, after any barcode keys.
                If ev.Valore <> trd_T40.prm_044 Then
                    Dim v As String = ev.Valore
                    If v.StartsWith(trd_T40.prm_096) AndAlso v.Contains(trd_T40.prm_097) Then v = v.Substring(v.IndexOf(trd_T40.prm_097) + trd_T40.prm_097.Length)
                    oConn.Valori(strForm & ev.Controllo) = v.Replace(trd_T40.prm_002, """").Replace(trd_T40.prm_038, Chr(13)).Replace("\\", "\")
                End If
            Case "cmdSalva CLICK"
                ' The label shows the name's last value in upper case, and the grid gets a row
                ' with it at the end.
                Dim strNome As String = Valore(oConn, ev, "txtNome").ToUpper
                Dim nRighe As Integer = CInt(Valore(oConn, ev, "grRighe", "0"))
                oConn.Valori(strForm & "grRighe") = (nRighe + 1).ToString
                Dim strLotto As String = (nRighe Mod 100000).ToString("00000")
                Return Testo(strForm & "lbEsito", strNome) & Chr(10) &
                    strForm & "grRighe|" & ConstSession.BreakNotifyKey & strLotto & "#ROW" & strLotto & nRighe.ToString &
                    "|cod" & ConstSession.NewDelimitedKey & (nRighe + 1).ToString &
                    "|descr" & ConstSession.NewDelimitedKey & strNome.Replace("|", ConstSession.EscapeNewDelimitedKey).Replace(vbCrLf, ConstSession.BreakCRLFKey).Replace(Chr(13), ConstSession.BreakCRLFKey)
            Case "tbNuovo CLICK", "tbApri CLICK", "tbStampa CLICK"
                ' A toolbar button: the label says which one was pressed.
                Return Testo(strForm & "lbEsito", "Comando " & Valore(oConn, ev, ev.Controllo))
            Case "ckAttivo CHECKEDCHANGED"
                oConn.Valori(strForm & ev.Controllo) = ev.Valore
                Return strForm & "grpIndirizzo|VISIBLE=" & If(CBool(ev.Valore), cTRUE, "False")
            Case "cbProvincia VALUECHANGED"
                oConn.Valori(strForm & ev.Controllo) = ev.Valore
                Return Testo(strForm & "txtCitta", ev.Valore)
            Case "cbProvincia ITEMS"
                ' The client reads the list 11 characters after the marker and stops at prm_068.
                Return trd_T40.prm_170.PadRight(11) & String.Join("|", Province) & "|" & trd_T40.prm_068
            Case "liColori SELECT"
                oConn.Valori(strForm & ev.Controllo) = ev.Valore
            Case "tvArchivio BUILTONCREATION"
                Return String.Join(Chr(10), Archivio.Select(Function(a) strForm & "tvArchivio|INSERT?" & If(a(1) = "", ConstSession.NodoRadice, a(1)) & "??" & a(0) & "??" & a(2) & "?0?0"))
            Case "tvArchivio CLICK"
                ' "tag|button": the node is renamed with the number of times it was clicked.
                Dim strNodo As String = ev.Valore.Split("|"c)(0)
                Dim a As String() = Archivio.FirstOrDefault(Function(x) x(0) = strNodo)
                If a Is Nothing Then Return ""
                Dim nClic As Integer = CInt(Valore(oConn, ev, "tvArchivio." & strNodo, "0")) + 1
                oConn.Valori(strForm & "tvArchivio." & strNodo) = nClic.ToString
                Return strForm & "tvArchivio|RENAME?" & strNodo & "??" & a(2) & " (" & nClic & ")"
            Case Else
                Return Nothing
        End Select
        Return ""
    End Function

    ''' <summary>A TEXT line: line breaks travel as #CR#, which the client's SetText turns back.</summary>
    Private Shared Function Testo(strFormControllo As String, strValore As String) As String
        Return strFormControllo & "|TEXT=" & strValore.Replace(vbCrLf, cCR_TAG).Replace(Chr(13), cCR_TAG).Replace(Chr(10), cCR_TAG)
    End Function

    ''' <summary>The last value received for a control of the event's screen, else its TEXT in the
    ''' layout, else strVuoto.</summary>
    Private Function Valore(oConn As Connessione, ev As Evento, strControllo As String, Optional strVuoto As String = "") As String
        Dim v As String = Nothing
        If oConn.Valori.TryGetValue(ev.Form & "|" & ev.Istanza & "|" & strControllo, v) Then Return v
        For Each parte In PartiLayout(ev.Form)
            If parte.Key = strControllo AndAlso parte.Value.StartsWith("TEXT=") Then Return parte.Value.Substring(5)
        Next
        Return strVuoto
    End Function

    ''' <summary>"form|instance|next|SETFOCUS=" for the field after the event's one in TABINDEX order, or "".</summary>
    Private Function ProssimoCampo(ev As Evento) As String
        Dim lstTab = PartiLayout(ev.Form).Where(Function(p) p.Value.StartsWith("TABINDEX=")).
            Select(Function(p) New KeyValuePair(Of String, Integer)(p.Key, CInt(p.Value.Substring(9)))).OrderBy(Function(p) p.Value).ToList
        Dim n As Integer = lstTab.FindIndex(Function(p) p.Key = ev.Controllo)
        If n < 0 OrElse n = lstTab.Count - 1 Then Return ""
        Return ev.Form & "|" & ev.Istanza & "|" & lstTab(n + 1).Key & "|SETFOCUS="
    End Function
End Class
