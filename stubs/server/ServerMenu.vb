' Part of the application server stand-in (see ServerApplicativo.vb): the context menus that the
' SUBMENU buttons of the demo ask for, the icons of their entries (drawn here), the choices made in
' them, and the poll the client sends after 5 s without a command. Each answer is computed from the
' request, the menus below and what the connection asked before. Messages whose separators are
' hidden strings are read and written with the same hidden-string stand-ins the client uses; where
' the client reads at a fixed offset after a marker, the answer pads the marker to that offset.
' Any other request passes on (Nothing).
Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports SytaVan

Partial Public Class ServerApplicativo

    ''' <summary>One entry of a context menu: its name, its text, the colour of its icon, and the
    ''' menu it opens ("" when it is a choice).</summary>
    Private Class VoceMenu
        Public Nome As String
        Public Testo As String
        Public Colore As Color
        Public Sottomenu As String
        Public Sub New(strNome As String, strTesto As String, oColore As Color, Optional strSottomenu As String = "")
            Nome = strNome : Testo = strTesto : Colore = oColore : Sottomenu = strSottomenu
        End Sub
    End Class

    ''' <summary>The menus by the name of what opens them: a SUBMENU control, or the entry of a
    ''' menu that opens a submenu.</summary>
    Private Shared ReadOnly MenuDemo As New Dictionary(Of String, VoceMenu()) From {
        {"cmdAzioni", {New VoceMenu("nuovo", "Nuovo ordine", Color.SeaGreen), New VoceMenu("duplica", "Duplica ordine", Color.SteelBlue),
                       New VoceMenu("altro", "Altre azioni", Color.DarkOrange, "altro")}},
        {"altro", {New VoceMenu("esporta", "Esporta in Excel", Color.ForestGreen), New VoceMenu("stampa", "Stampa", Color.DimGray),
                   New VoceMenu("archivio", "Archivio", Color.Peru, "archivio")}},
        {"archivio", {New VoceMenu("anno2023", "Ordini 2023", Color.SlateBlue), New VoceMenu("anno2024", "Ordini 2024", Color.MediumVioletRed)}}}

    ''' <summary>What one connection has done with the menus and the poll.</summary>
    Private Class StatoMenu
        ''' <summary>The last menu sent, by the name that opened it.</summary>
        Public Aperto As String = ""
        Public Scelte As Integer
        Public Controlli As Integer
    End Class
    Private ReadOnly dicStatoMenu As New ConditionalWeakTable(Of Connessione, StatoMenu)

    Private Sub RegistraMenu()
        lstGestori.Add(Gestore(NTSCStr(20724), AddressOf MenuControllo))
        lstGestori.Add(Gestore("", AddressOf MenuRichiesta))
    End Sub

    ''' <summary>
    ''' "form S instance S control prm_069" (S = trd_T40.prm_066) asks for the menu of control: the
    ''' answer is prm_109 padded to 10 characters, then "name§text§tag§icon" entries separated by "|",
    ''' the tag being TranslateMSG(28898) on an entry that opens a submenu. When the popup itself
    ''' asks (its name, prm_100, in place of the control) the submenu is that of the last menu sent.
    ''' "form S instance S control prm_156 entry" asks for an entry's icon: prm_161 padded to 12
    ''' characters, then the PNG one character per byte.
    ''' "form T instance T entry TranslateMSG(15086)" (T = TranslateMSG(3328)) is a choice: the
    ''' screen's label lbScelta shows it.
    ''' </summary>
    Private Function MenuRichiesta(oConn As Connessione, strRichiesta As String) As String
        Dim st As StatoMenu = dicStatoMenu.GetOrCreateValue(oConn)
        If strRichiesta.Contains(trd_T40.prm_066) Then
            Dim p As String() = strRichiesta.Split({trd_T40.prm_066}, 3, StringSplitOptions.None)
            If p.Length < 3 Then Return Nothing
            If p(2).EndsWith(trd_T40.prm_069) Then
                Dim strApre As String = p(2).Substring(0, p(2).Length - trd_T40.prm_069.Length)
                If strApre = trd_T40.prm_100 AndAlso MenuDemo.ContainsKey(st.Aperto) Then
                    strApre = MenuDemo(st.Aperto).Select(Function(v) v.Sottomenu).FirstOrDefault(Function(s) s <> "")
                End If
                If strApre Is Nothing OrElse Not MenuDemo.ContainsKey(strApre) Then Return Nothing
                st.Aperto = strApre
                Scrivi("   menu '" & strApre & "' sent")
                Return trd_T40.prm_109.PadRight(10) & String.Join("|", MenuDemo(strApre).Select(
                    Function(v) v.Nome & "§" & v.Testo & "§" & If(v.Sottomenu = "", "", SOLNONEXCore.mdl_Language.TranslateMSG(28898)) & "§" & v.Nome))
            End If
            Dim n As Integer = p(2).IndexOf(trd_T40.prm_156)
            If n = -1 Then Return Nothing
            Dim voce As VoceMenu = TrovaVoceMenu(p(2).Substring(n + trd_T40.prm_156.Length))
            If voce Is Nothing Then Return Nothing
            Return trd_T40.prm_161.PadRight(12) & IconaMenu(voce)
        End If
        Dim strT As String = SOLNONEXCore.mdl_Language.TranslateMSG(3328)
        Dim strFine As String = SOLNONEXCore.mdl_Language.TranslateMSG(15086)
        If Not strRichiesta.EndsWith(strFine) Then Return Nothing
        Dim q As String() = strRichiesta.Substring(0, strRichiesta.Length - strFine.Length).Split({strT}, StringSplitOptions.None)
        If q.Length <> 3 Then Return Nothing
        Dim scelta As VoceMenu = TrovaVoceMenu(q(2))
        If scelta Is Nothing Then Return Nothing
        st.Scelte += 1
        Scrivi("   choice '" & scelta.Nome & "' (" & st.Scelte & ")")
        Dim strLabel As String = q(0) & "|" & q(1) & "|lbScelta|"
        Return strLabel & "TEXT=Scelta n. " & st.Scelte & ": " & scelta.Testo & Chr(10) &
            strLabel & "FORECOLOR=" & scelta.Colore.R & ":" & scelta.Colore.G & ":" & scelta.Colore.B & ":255"
    End Function

    Private Shared Function TrovaVoceMenu(strNome As String) As VoceMenu
        Return MenuDemo.Values.SelectMany(Function(a) a).FirstOrDefault(Function(v) v.Nome = strNome)
    End Function

    ''' <summary>A square of the entry's colour with its initial, as the client's IS_StringToImage
    ''' reads it: one character per byte, the three hidden sequences it turns back escaped.</summary>
    Private Shared Function IconaMenu(voce As VoceMenu) As String
        Dim data As Byte()
        Using bmp As New Bitmap(32, 32), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)
            Using br As New SolidBrush(voce.Colore), f As New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold, GraphicsUnit.Pixel)
                g.FillEllipse(br, 1, 1, 30, 30)
                Dim sz As SizeF = g.MeasureString(voce.Testo.Substring(0, 1), f)
                g.DrawString(voce.Testo.Substring(0, 1), f, Brushes.White, (32 - sz.Width) / 2, (32 - sz.Height) / 2)
            End Using
            bmp.Save(ms, Imaging.ImageFormat.Png)
            data = ms.ToArray()
        End Using
        Dim es = Function(id As Integer) fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(id)
        Return New String(data.Select(Function(b) ChrW(b)).ToArray()).Replace(es(23874), es(23858)).Replace(es(14874), es(23302)).Replace(es(8798), es(23286))
    End Function

    ''' <summary>
    ''' The poll (NTSCStr(20724)), sent after 5 s without a command: the label lbOra of the session's
    ''' screen that has one shows the server's time and how many polls it has answered; "" when the
    ''' session has no such screen.
    ''' </summary>
    Private Function MenuControllo(oConn As Connessione, strRichiesta As String) As String
        Dim st As StatoMenu = dicStatoMenu.GetOrCreateValue(oConn)
        st.Controlli += 1
        If oConn.Sessione = 0 Then Return ""
        Dim strForm As String = "", strIstanza As String = ""
        For Each strRiga As String In File.ReadAllLines(Sessioni()(oConn.Sessione - 1), System.Text.Encoding.UTF8)
            strRiga = strRiga.Trim
            If strRiga.StartsWith("CTRL=FORM;") Then strForm = strRiga.Substring(strRiga.IndexOf(";NAME=") + 6)
            If strRiga.StartsWith("FORMNISTANCEID=") Then strIstanza = strRiga.Substring(15)
            If strRiga.StartsWith("CTRL=") AndAlso strRiga.EndsWith(";NAME=lbOra") Then
                Return strForm & "|" & strIstanza & "|lbOra|TEXT=Controllo n. " & st.Controlli & " dal server alle " & Now.ToString("HH:mm:ss")
            End If
        Next
        Return ""
    End Function
End Class
