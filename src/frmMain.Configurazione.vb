' Loads the profile and skin configuration from a file in the startup folder into an in-memory
' DataSet, fills the profile lists, and lets the user edit up to ten profiles in frmConfig before
' writing them back and reloading. Connecting reads the chosen profile's page or the start
' parameters, splits them into space-separated tokens, and runs the command and arguments they
' name unless a child is already open. Both dsConfigurazione and bSaveState are shared by these
' handlers. CaricaConfigurazione must run before connecting, because cmdConn_Click looks up the
' selected profile's row in the table it fills.
Imports System.IO

Partial Public Class frmMain
    Inherits NTSFORM

    Dim oDefaultLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
    ''' <summary>
    ''' Built when the form is constructed, so both tables and their columns exist before
    ''' CaricaConfigurazione first clears and reads into them.
    ''' </summary>
    Dim dsConfigurazione As DataSet = CreaDsConfigurazione()
    ''' <summary>
    ''' Reset to False at the start of each connection and set to True only when the fifth page
    ''' token is SAVESTATE.
    ''' </summary>
    Dim bSaveState As Boolean
    Dim strNonUsata As String

    ''' <summary>
    ''' Returns True only if every step succeeds; any exception is caught and the function returns
    ''' the Boolean default, False.
    ''' </summary>
    Private Function CaricaConfigurazione(ByVal ricarica As Boolean) As Boolean

        Try

            cbProfili.Properties.Items.Clear()
            liConfig.Items.Clear()
            dsConfigurazione.Tables(SOLNONEXProfili_Key).Clear()

            dsConfigurazione.Tables(SBC2015.TABLE_REG).Clear()

            Dim srSerial As New StreamReader(Application.StartupPath & SBC2015.REG_FILE)
            Dim cnf As String = srSerial.ReadToEnd
            srSerial.Close()
            srSerial.Dispose()
            srSerial = Nothing

            ' Plain XML contains the name of the key/value table, so text without it is first
            ' passed through Decodifica and then decoded from Base64 as UTF-8 before it is parsed.
            If cnf.Contains(SBC2015.TABLE_REG) = False Then
                Decodifica(cnf)
                cnf = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(cnf))
            End If

            Dim ms As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(cnf))
            dsConfigurazione.ReadXml(ms)
            ms.Dispose()
            ms = Nothing
            ' Marks the rows just read as unchanged, so the loaded data starts with no pending
            ' changes.
            dsConfigurazione.AcceptChanges()

            ' Profiles with a blank idtablet are skipped, so the blank slots that cmdConfig_Click
            ' saves never reach either list; both lists are filled in the same order.
            For Each dr As DataRow In dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows
                If dr("idtablet").ToString.Trim <> "" Then
                    cbProfili.Properties.Items.Add(dr("idtablet").ToString)
                    liConfig.Items.Add(dr("idtablet").ToString)
                End If
            Next
            ' With no profile loaded, index 0 is out of range and the resulting exception makes
            ' the function return False.
            cbProfili.SelectedIndex = 0

            ' Skin values are applied only on the first load, so a reload after editing profiles
            ' keeps the current choices; if a key repeats, the last row wins because the loops do
            ' not stop at a match.
            If ricarica = False Then

                For Each dr As DataRow In dsConfigurazione.Tables(SBC2015.TABLE_REG).Rows
                    If dr("key").ToString = "SKIN_MENU" Then
                        cbProfili.Text = dr("value").ToString
                    End If
                Next

                For Each dr As DataRow In dsConfigurazione.Tables(SBC2015.TABLE_REG).Rows
                    If dr("key").ToString = "SKIN_STYLE" Then
                        cbStyle.Text = dr("value").ToString
                    End If
                Next

            End If

            Return True
        Catch ex As Exception

        End Try

    End Function

    Private Sub cbStyle_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbStyle.SelectedValueChanged

        oLookAndFeel.LookAndFeel.SkinName = cbStyle.Text
        ' Derives a darker shade for pnLeft, 30 lower per channel and clamped at 0; for example, a
        ' BackColor of (20, 120, 200) gives (0, 90, 170).
        Dim nRosso As Integer = BackColor.R - 30
        Dim nVerde As Integer = BackColor.G - 30
        Dim nBlu As Integer = BackColor.B - 30
        If nRosso < 0 Then nRosso = 0
        If nVerde < 0 Then nVerde = 0
        If nBlu < 0 Then nBlu = 0
        pnLeft.BackColor = Color.FromArgb(255, nRosso, nVerde, nBlu)
        ' WriteRegedit is called from this handler only while cmdConn is disabled.
        If cmdConn.Enabled = False Then
            WriteRegedit()
        End If
        Dim f As Control = Nothing
        SettaColoreLbCaption(f)

    End Sub

    Private Sub cmdConfig_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConfig.Click

        Dim frmconf As frmConfig = New frmConfig
        Dim cont As Integer = 0

        Try
            frmconf.ckTablet0.Text = ""
            frmconf.ckTablet1.Text = ""
            frmconf.ckTablet2.Text = ""
            frmconf.ckTablet3.Text = ""
            frmconf.ckTablet4.Text = ""
            frmconf.ckTablet5.Text = ""
            frmconf.ckTablet6.Text = ""
            frmconf.ckTablet7.Text = ""
            frmconf.ckTablet8.Text = ""
            frmconf.ckTablet9.Text = ""

            ImpostaIconaStdCheck(frmconf.ckTablet0)
            ImpostaIconaStdCheck(frmconf.ckTablet1)
            ImpostaIconaStdCheck(frmconf.ckTablet2)
            ImpostaIconaStdCheck(frmconf.ckTablet3)
            ImpostaIconaStdCheck(frmconf.ckTablet4)
            ImpostaIconaStdCheck(frmconf.ckTablet5)
            ImpostaIconaStdCheck(frmconf.ckTablet6)
            ImpostaIconaStdCheck(frmconf.ckTablet7)
            ImpostaIconaStdCheck(frmconf.ckTablet8)
            ImpostaIconaStdCheck(frmconf.ckTablet9)

            ' The dialog has ten slots numbered 0 to 9, so at most ten rows are copied and any
            ' extra row is ignored.
            If dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows.Count > 0 Then
                For cont = 0 To dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows.Count - 1
                    If cont = 10 Then Exit For
                    Dim dr As DataRow = dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows(cont)
                    frmconf.Controls("edDescr" + cont.ToString).Text = dr("idtablet").ToString
                    frmconf.Controls("edServer" + cont.ToString).Text = dr("porta").ToString
                    frmconf.Controls("edUser" + cont.ToString).Text = dr("format").ToString
                    frmconf.Controls("edPwd" + cont.ToString).Text = dr("azienda").ToString
                    frmconf.Controls("edParam" + cont.ToString).Text = dr("pagina").ToString
                    ' The tablet column holds the text of Checked.ToString written below, and VB
                    ' converts that text back to Boolean here.
                    CType(frmconf.Controls("ckTablet" + cont.ToString), ZALLAVEXCheckBox).Checked = dr("tablet").ToString
                    dr = Nothing
                Next
            Else
                ' With no saved profiles, only slot 0 is explicitly blanked.
                frmconf.Controls("edDescr0").Text = ""
                frmconf.Controls("edServer0").Text = ""
                frmconf.Controls("edUser0").Text = ""
                frmconf.Controls("edPwd0").Text = ""
                frmconf.Controls("edParam0").Text = ""

                CType(frmconf.Controls("ckTablet0"), ZALLAVEXCheckBox).Checked = False
            End If

            frmconf.BackColor = BackColor
            frmconf.StartPosition = FormStartPosition.CenterParent
            frmconf.ShowDialog()

            ' Saved before the reload because CaricaConfigurazione clears cbProfili, so the
            ' selected profile can be restored afterwards.
            Dim idprofilo As String = cbProfili.Text

            dsConfigurazione.Tables(SOLNONEXProfili_Key).Clear()

            ' The table is rebuilt from all ten slots, blank ones included, so row order always
            ' matches the dialog's slot numbers.
            For cont = 0 To 9
                dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows.Add(dsConfigurazione.Tables(SOLNONEXProfili_Key).NewRow)
                Dim dr As DataRow = dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows(dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows.Count - 1)
                'riempimento tabella
                dr("idtablet") = frmconf.Controls("edDescr" + cont.ToString).Text.Trim
                dr("porta") = frmconf.Controls("edServer" + cont.ToString).Text.Trim
                dr("format") = frmconf.Controls("edUser" + cont.ToString).Text.Trim
                dr("azienda") = frmconf.Controls("edPwd" + cont.ToString).Text.Trim
                dr("pagina") = frmconf.Controls("edParam" + cont.ToString).Text.Trim
                dr("tablet") = CType(frmconf.Controls("ckTablet" + cont.ToString), ZALLAVEXCheckBox).Checked.ToString
                dr("data_agg") = ""
                dr = Nothing
            Next

            WriteRegedit()

            ' The lists are rebuilt from the file; passing True leaves the skin settings as they
            ' are.
            CaricaConfigurazione(True)

            ' If the previous profile name is no longer among the items, the exception from
            ' setting Text falls back to the first profile.
            If idprofilo.Trim <> "" Then
                Try
                    cbProfili.Text = idprofilo
                Catch ex As Exception
                    cbProfili.SelectedIndex = 0
                End Try
            End If

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            frmconf.Dispose()
            frmconf = Nothing
        End Try

    End Sub

    Private Sub cmdLocalFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLocalFile.Click

        Try
            ' ScannerBC.exe is expected in the application's startup folder; a failure to start it
            ' is reported in a message box.
            Process.Start(Application.StartupPath + "\ScannerBC.exe")
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    Private Sub liConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles liConfig.SelectedIndexChanged

        Try
            If liConfig.SelectedIndex > -1 Then
                ' liConfig and cbProfili are filled in the same order, so the same index selects
                ' the same profile before connecting.
                cbProfili.SelectedIndex = liConfig.SelectedIndex
                cmdConn_Click(cmdConn, Nothing)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Resetting to -1 lets the same item be clicked again; the SelectedIndexChanged this
            ' raises is ignored by the check above.
            liConfig.SelectedIndex = -1
        End Try

    End Sub

    Private Sub cmdConn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConn.Click

        Dim annullato As Boolean = False

        Dim parti() As String = Nothing
        Dim righe() As DataRow = Nothing
        Dim i As Integer = 0
        Dim pagina As String = ""
        Dim childAperto As Boolean = False

        Try

            bSaveState = False
            lbMenu.Visible = True
            liChilds.Visible = True
            liChilds.Enabled = True

            ' When the connection fails, the login panel is shown, and the form closes if pnLeft
            ' is hidden (/MAX); in web mode the hidden window hides it too, and the form stays to
            ' answer on its port.
            If CONNETTI(sParametri, annullato) = False Then
                pnLogin.Visible = True
                If pnLeft.Visible = False AndAlso oWebListener Is Nothing Then Me.Close()
                Exit Sub
            End If

            Cursor = Cursors.Default

            ' The connection can succeed and still report cancellation through annullato, in which
            ' case nothing further runs.
            If annullato = True Then Exit Sub

            ckReset.Checked = False

            sParametri = sParametri.Trim

            If sParametri = "" Or sParametri.StartsWith("Dossier:") Then
                ' Quotes in the profile name are doubled for the Select filter; the profile's page
                ' is read from the first matching row.
                righe = dsConfigurazione.Tables(SOLNONEXProfili_Key).Select("idtablet='" + cbProfili.Text.Replace("'", "''") + "'")
                pagina = righe(0).Item("pagina").ToString
            Else
                ' Drops the first three space-separated tokens: "a b c X Y" becomes "b c X Y",
                ' then "c X Y", then "X Y"; with no space, IndexOf gives -1 and the whole string
                ' is kept.
                pagina = sParametri.Substring(sParametri.IndexOf(" ") + 1)
                pagina = pagina.Substring(pagina.IndexOf(" ") + 1)
                pagina = pagina.Substring(pagina.IndexOf(" ") + 1)
            End If

            ' For that exact parameter the page is emptied, so parti holds one empty token and no
            ' command is executed below.
            If sParametri = ".../2015" Then pagina = ""

            parti = pagina.Split(" "c)

            If parti.Length > 4 Then
                ' When a grid or chart child is open, it is hidden and the first liChilds entry
                ' that contains neither "Richiedi" nor "Tracking" is selected; the list is then
                ' disabled.
                If parti(4).ToUpper = "SAVESTATE" Then
                    If pnChild.Controls.Count > 0 Then
                        If pnChild.Controls.Item(0).Name = "NTSGRIDSTD" Or pnChild.Controls.Item(0).Name = "SOLNONEXChart" Then
                            pnChild.Controls.Item(0).Visible = False
                            For i = 0 To liChilds.Items.Count - 1
                                If liChilds.Items(i).ToString.Contains("Richiedi") = False And liChilds.Items(i).ToString.Contains("Tracking") = False Then
                                    liChilds.SelectedIndex = i
                                    Exit For
                                End If
                            Next
                        End If
                        liChilds.Enabled = False
                        bSaveState = True
                    Else
                        bSaveState = True
                    End If
                End If
            End If

            ' Recorded before RunStartupCommand, so a child opened by that call does not count as
            ' already open.
            If pnChild.Controls.Count > 0 Then childAperto = True
            If childAperto = False Then RunStartupCommand()

            ' The command from the page runs only when there is at most one child entry or when
            ' the left panel is hidden.
            If liChilds.Items.Count <= 1 Or pnLeft.Visible = False Then
                If parti.Length > 3 Then
                    If parti(3).Contains(".") = False Then
                        ' A fourth token with no dot gets ".9" plus its text from the third
                        ' character on: "AB12" becomes "AB12.912".
                        parti(3) += ".9" + parti(3).Substring(2)
                    End If
                    Dim argomenti As String = ""
                    If (parti.Length > 3) Then
                        For j As Integer = 4 To parti.Length - 1
                            ' Arguments are the tokens from the fifth on, each followed by a
                            ' space, with the fifth left out when it is SAVESTATE; {p0, p1, p2,
                            ' "X.1", "SAVESTATE", "a", "b"} gives "a b ".
                            If parti(4) = "SAVESTATE" And j = 4 Then Continue For
                            argomenti += parti(j) + " "
                        Next
                    End If
                    If childAperto = False Then
                        ' pnChild is checked again because RunStartupCommand may have run after
                        ' childAperto was set.
                        If pnChild.Controls.Count > 0 AndAlso pnChild.Controls.Item(0).Name = "SOLNONEXTreeStd" Then

                        Else
                            ExecuteCommand(parti(3), argomenti)
                        End If
                    End If
                End If
            End If

            ' Paired with the RemoveHandler in cmdDisconnetti_Click.
            AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try


    End Sub

    Private Sub cmdDisconnetti_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDisconnetti.Click

        Try

            ' A Nothing event argument marks a call made from code rather than a button click, and
            ' that case passes True to DISCONNETTI.
            If e Is Nothing Then DISCONNETTI(True) Else DISCONNETTI(False)

            RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first search for the focused control. It returns an owning control in place of the
    ''' focused inner one where the type or name calls for it: the grandparent for SOLNONEX types,
    ''' and the parent for RepositoryItemCheckEdit1 or a PictureEdit. A grid containing the focus is
    ''' returned as a whole. Containers whose type names match the excluded list are not searched,
    ''' and Nothing is returned when no focused control is found.
    ''' </summary>
    Public Function SOLNONEXFindControlFocused(ByVal ctrlStart As Control) As Control

        Dim i As Integer = 0
        Dim ctrlTrovato As Control = Nothing

        If ctrlStart.Name = Me.Name Then
            ' When the search starts at this form and the form is modal without focus, it takes
            ' the focus first so that a focused child can be found.
            If Me.ContainsFocus = False And Me.Modal = True Then Me.Focus()
        End If

        For i = 0 To ctrlStart.Controls.Count - 1

            If ctrlStart.Controls(i).Focused Then
                If ctrlStart.Controls(i).GetType.ToString.IndexOf("SOLNONEX") > -1 Then
                    Return ctrlStart.Controls(i).Parent.Parent
                End If
                If ctrlStart.Controls(i).Name = "RepositoryItemCheckEdit1" Then
                    Return ctrlStart.Controls(i).Parent
                End If
                If ctrlStart.Controls(i).GetType.ToString.IndexOf("PictureEdit") = -1 Then
                    Return ctrlStart.Controls(i)
                Else
                    Return ctrlStart.Controls(i).Parent
                End If
            End If

            If ctrlStart.Controls(i).GetType.ToString = "DevExpress.XtraGrid.GridControl" Then
                If ctrlStart.Controls(i).ContainsFocus Then Return ctrlStart.Controls(i)
            End If

            If (ctrlStart.Controls(i).Controls.Count > 0) And
                ctrlStart.Controls(i).GetType.ToString.IndexOf("MDIClient") = -1 And
                ctrlStart.Controls(i).GetType.ToString.IndexOf("NavbarControl") = -1 And
                ctrlStart.Controls(i).GetType.ToString.IndexOf("TreeList") = -1 And
                ctrlStart.Controls(i).GetType.ToString.IndexOf("WindowsForms") = -1 And
                ctrlStart.Controls(i).GetType.ToString.IndexOf("GridMultiSelectInternalContainer") = -1 Then
                ctrlTrovato = SOLNONEXFindControlFocused(ctrlStart.Controls(i))
                If ctrlTrovato Is Nothing = False Then Return ctrlTrovato
            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Depth-first search by name, the start control included; Nothing when no control has it.
    ''' </summary>
    Public Function SOLNONEXFindControlByName(ByVal ctrlStart As Control, ByVal strName As String) As Control
        If ctrlStart Is Nothing Then Return Nothing
        If ctrlStart.Name = strName Then Return ctrlStart
        For Each ctrl As Control In ctrlStart.Controls
            Dim ctrlTrovato As Control = SOLNONEXFindControlByName(ctrl, strName)
            If ctrlTrovato IsNot Nothing Then Return ctrlTrovato
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The configuration held in Config.dll: the profiles (t_profili, one row per slot of the
    ''' configuration dialog) and the chosen profile and skin (t_config, key/value).
    ''' </summary>
    Private Function CreaDsConfigurazione() As DataSet
        Dim ds As New DataSet
        ds.Tables.Add(SOLNONEXProfili_Key)
        For Each strCol As String In {"idtablet", "porta", "format", "azienda", "pagina", "tablet", "data_agg"}
            ds.Tables(SOLNONEXProfili_Key).Columns.Add(strCol)
        Next
        ds.Tables.Add(SBC2015.TABLE_REG).Columns.Add("key")
        ds.Tables(SBC2015.TABLE_REG).Columns.Add("value")
        Return ds
    End Function

    ''' <summary>
    ''' At the first activation, shows the login panel with the profiles of Config.dll (unless start
    ''' parameters connect at once) and answers whether there is any profile to choose. Later
    ''' activations (after a dialog, or while connected) leave the window as it is.
    ''' </summary>
    Private Function MostraLogin(ByVal ricarica As Boolean) As Boolean
        If Not bFirstTime Then Return True
        bFirstTime = False
        ' AndAlso skips counting items when the load failed, so a failed load answers False.
        Dim bProfili As Boolean = CaricaConfigurazione(ricarica) AndAlso liConfig.Items.Count > 0
        If sParametri.Trim() = "" Then
            pnLogin.Visible = True
            pnLogin.BringToFront()
        End If
        Return bProfili
    End Function

    ''' <summary>Encodes the Base64 text of Config.dll (XOR_EncryptDecrypt64); Decodifica undoes it.</summary>
    Private Sub Codifica(ByRef strTesto As String)
        ' Runs the steps of Decodifica in reverse order: Base64 text is turned into bytes, passed
        ' through XOR_EncryptDecrypt64, and read back as UTF-8.
        strTesto = System.Text.Encoding.UTF8.GetString(XOR_EncryptDecrypt64(Convert.FromBase64String(strTesto)))
    End Sub

    Private Sub Decodifica(ByRef strTesto As String)
        ' The UTF-8 bytes of the text are passed through XOR_DeCrypt64 and returned as Base64,
        ' which CaricaConfigurazione then decodes to the XML text.
        strTesto = Convert.ToBase64String(XOR_DeCrypt64(System.Text.Encoding.UTF8.GetBytes(strTesto)))
    End Sub

End Class
