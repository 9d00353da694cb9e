' Part of the application server stand-in (see ServerApplicativo.vb): the answers to text entry,
' computed from the typed text and the small archive of articles below: the autocomplete list a
' text box (or a grid cell) asks for while the user types, and the smart-art requests of the popup
' beside a field (frmMain.VisualizzaSmartArt, CallSmartArt). Any other request passes on (Nothing).
Imports System.Data
Imports System.IO
Imports System.Xml

Partial Public Class ServerApplicativo

    ''' <summary>The archive of articles: code, description.</summary>
    Private Shared ReadOnly Articoli As String()() = {
        New String() {"A100", "Bullone M8"},
        New String() {"A101", "Bullone M10"},
        New String() {"A102", "Dado M8"},
        New String() {"B200", "Rondella 8 mm"},
        New String() {"B201", "Rondella 10 mm"},
        New String() {"C300", "Vite legno 4x40"}}

    ''' <summary>The client's marker between the control and the typed text (frmMain.FocusFiltro).</summary>
    Private Const MARCA_TESTO As String = "(-*ntsupdate*-)"

    Private Sub RegistraTesti()
        ' Before the catch-all answers of the screens' events, which don't know these requests.
        Dim n As Integer = lstGestori.FindIndex(Function(g) g.Key = "")
        If n = -1 Then n = lstGestori.Count
        lstGestori.Insert(n, Gestore("", AddressOf RispostaTesto))
    End Sub

    ''' <summary>
    ''' "form|instance|control(-*ntsupdate*-)text" (a text box) or
    ''' "form|instance|grid(-*ntsupdate*-)column|text" (a grid cell) asks for the articles whose code
    ''' starts with the text or whose description contains it (any case): the answer is
    ''' "form|instance|control|AUTOCOMPLETE=0|" and the DataSet (table "artico", columns tb_cod and
    ''' tb_desc) as XML on one line; none found, an empty answer (the client hides the list).
    ''' "form|instance|form|1000" and "…|1040" (the popup's first showing) get an empty answer, so the
    ''' client uses its own images. "form|instance|control|1010" (Alt+F2, the pattern) gets the next
    ''' free code of the first series of articles as the field's TEXT; "…|1020" (Alt+F3, the quick
    ''' search) the whole archive as the field's autocomplete list.
    ''' </summary>
    Private Function RispostaTesto(oConn As Connessione, strRichiesta As String) As String
        Dim n As Integer = strRichiesta.IndexOf(MARCA_TESTO)
        If n > 0 Then
            Dim strControllo As String = strRichiesta.Substring(0, n)
            Dim strTesto As String = strRichiesta.Substring(n + MARCA_TESTO.Length)
            If strControllo.Split("|"c).Length <> 3 Then Return Nothing
            ' A grid cell: the column comes before "|" and the text after it.
            If strTesto.Contains("|") Then strTesto = strTesto.Substring(strTesto.IndexOf("|"c) + 1)
            Dim lst = Articoli.Where(Function(a) a(0).StartsWith(strTesto, StringComparison.OrdinalIgnoreCase) OrElse
                                                 a(1).IndexOf(strTesto, StringComparison.OrdinalIgnoreCase) >= 0).ToArray
            If strTesto = "" OrElse lst.Length = 0 Then Return ""
            Return strControllo & "|AUTOCOMPLETE=0|" & ListaXml(lst)
        End If
        Dim p As String() = strRichiesta.Split("|"c)
        If p.Length <> 4 Then Return Nothing
        Dim strForm As String = p(0) & "|" & p(1) & "|" & p(2)
        Select Case p(3)
            Case "1000", "1040"
                Return ""
            Case "1010"
                Dim strSerie As String = Articoli(0)(0).Substring(0, 1)
                Dim nUltimo As Integer = Articoli.Where(Function(a) a(0).StartsWith(strSerie)).Max(Function(a) CInt(a(0).Substring(1)))
                Return strForm & "|TEXT=" & strSerie & (nUltimo + 1).ToString
            Case "1020"
                Return strForm & "|AUTOCOMPLETE=0|" & ListaXml(Articoli)
        End Select
        Return Nothing
    End Function

    ''' <summary>The articles as the client's ShowAutocomplete reads them: a DataSet with its schema,
    ''' written without line breaks (the reply's lines are split on Chr(10)).</summary>
    Private Shared Function ListaXml(lst As String()()) As String
        Using ds As New DataSet
            Dim dt As DataTable = ds.Tables.Add("artico")
            dt.Columns.Add("tb_cod")
            dt.Columns.Add("tb_desc")
            For Each a As String() In lst
                dt.Rows.Add(a(0), a(1))
            Next
            Dim sw As New StringWriter
            Using xw As XmlWriter = XmlWriter.Create(sw, New XmlWriterSettings With {.Indent = False, .OmitXmlDeclaration = True})
                ds.WriteXml(xw, XmlWriteMode.WriteSchema)
            End Using
            Return sw.ToString
        End Using
    End Function
End Class
