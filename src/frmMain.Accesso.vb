Partial Class frmMain
    Inherits NTSFORM

    Private strCodiceAB As String
    Private dsConfig As DataSet
    Private bJava7 As Boolean
    Private bChildsBloccati As Boolean
    Private strConferma As String
    Private iControlloDb As Integer
    Private bStatoConnessione As Boolean
    Private thPrinters As Threading.Thread
    Private iContatoreA As Integer
    Private iContatoreB As Integer
    Private strServerIp As String
    Private iServerPort As Integer
    Private strInfoClient As String
    Private strIdSessione As String
    Private iDivisoreCliente As Integer
    Private bRitenuta As Boolean

    Public Function CONNETTI(ByVal strParAvvio As String, ByRef bError As Boolean) As Boolean
        Dim strAddressIp As String = ""
        Dim iPort As Integer = 0

        Dim strPwd As String = ""
        Dim strUser As String = ""
        Dim strApplicazioni As String = ""
        Dim strMsgRich As String = ""
        Dim strMsgRisp As String = ""

        Dim righeProfilo() As DataRow = Nothing
        Dim posDa As Integer = 0
        Dim posA As Integer = 0

        Dim strCodiciApp() As String = Nothing

        Try
            bError = False
            bStatoConnessione = False
            iControlloDb = 0
            iContatoreA = 0
            iContatoreB = 0

            If strParAvvio = SOLNONEXParStringa.Sconosciuto Then strParAvvio = ""
            strParAvvio = strParAvvio.Trim.Replace(SOLNONEXParStringa.SpazioUrl, SOLNONEXParStringa.Spazio)
            If strParAvvio <> "" And Not strParAvvio.StartsWith(SOLNONEXParStringa.Con_Slash) Then

                posDa = strParAvvio.IndexOf(SOLNONEXParStringa.DueP)
                posA = strParAvvio.IndexOf(SOLNONEXParStringa.Spazio, posDa + 1)
                strAddressIp = strParAvvio.Substring(0, posDa)
                iPort = CInt(strParAvvio.Substring(posDa + 1, posA - (posDa + 1)).Trim)

                posDa = strParAvvio.IndexOf(SOLNONEXParStringa.Spazio, posA + 1)
                strPwd = strParAvvio.Substring(posA, posDa - posA).Trim

                posA = strParAvvio.IndexOf(SOLNONEXParStringa.Spazio, posDa + 1)
                strUser = strParAvvio.Substring(posDa, posA - posDa).Trim

                strCodiciApp = strParAvvio.Substring(posA + 1).Split(" "c)

                bJava7 = False
                If dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows.Count > 0 Then
                    bJava7 = CBool(dsConfigurazione.Tables(SOLNONEXProfili_Key).Rows(0)(SOLNONEXProfili_Tablet_Key).ToString)
                End If

            Else

                If cbProfili.Text.Trim = "" Then
                    MessageBox.Show(Me, SOLNONEXPrompt2_Information_Key, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                righeProfilo = dsConfigurazione.Tables(SOLNONEXProfili_Key).Select(SOLNONEXProfili_Profilo_Key & cbProfili.Text.Replace(SOLNONEXParStringa.Apice, SOLNONEXParStringa.DueApici) & SOLNONEXParStringa.Apice)
                If righeProfilo.Length = 0 Then
                    MessageBox.Show(Me, SOLNONEXPrompt2_Information_Key, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                strAddressIp = righeProfilo(0)(SOLNONEXProfili_AddressIP_Key).ToString.Split(":"c)(0)
                If righeProfilo(0)(SOLNONEXProfili_AddressIP_Key).ToString.Contains(SOLNONEXParStringa.DueP) Then
                    iPort = CInt(righeProfilo(0)(SOLNONEXProfili_AddressIP_Key).ToString.Split(":"c)(1))
                Else
                    iPort = 85
                End If
                strPwd = righeProfilo(0)(SOLNONEXProfili_Password_Key).ToString
                strUser = righeProfilo(0)(SOLNONEXProfili_Utente_Key).ToString
                bJava7 = CBool(righeProfilo(0)(SOLNONEXProfili_Tablet_Key).ToString)
                strCodiciApp = righeProfilo(0)(SOLNONEXProfili_LicenseSOLNONEX_Key).ToString.Split(" "c)
            End If

            If nDpi > 96 And bJava7 Then
                MessageBox.Show(Me, SOLNONEXPrompt2_Compatibilita_Tablet_Key, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                bJava7 = False
            End If

            Do
                If strPwd.Trim = "" Or strPwd.Trim = SOLNONEXParStringa.NullChar Then
                    Dim frmPw As New frmPwd
                    frmPw.lbPwd.Text = SOLNONEXPrompt2_Password_Key
                    frmPw.edPwd.PasswordChar = ChrW(0)
                    frmPw.cmdLostPwd.Visible = False
                    frmPw.cmdLoginNct.Visible = True
                    frmPw.ShowDialog()
                    strPwd = frmPw.edPwd.Text
                    If frmPw.strNCTOut <> "" Then
                        strPwd = SOLNONEXParStringa.NCT
                        strUser = frmPw.strNCTOut
                    End If
                    frmPw.Dispose()
                    frmPw = Nothing

                    If strPwd = SOLNONEXParStringa.Exit_Key Then
                        Return False
                    End If
                End If

                If strUser.Trim = SOLNONEXParStringa.Ospite_Key Then
                    strUser = ""
                ElseIf strUser.Trim = "" Or strUser.Trim = SOLNONEXParStringa.NullChar Then
                    Dim frmPw As New frmPwd
                    frmPw.lbPwd.Text = SOLNONEXPrompt2_KeyPass_Key & strPwd & SOLNONEXParStringa.Apice
                    frmPw.cmdLostPwd.Visible = True
                    frmPw.cmdLoginNct.Visible = False
                    frmPw.ShowDialog()
                    strUser = frmPw.edPwd.Text
                    frmPw.Dispose()
                    frmPw = Nothing

                    If strUser = SOLNONEXParStringa.Exit_Key Then
                        Return False
                    End If
                End If


                Me.Cursor = Cursors.WaitCursor

                strServerIp = strAddressIp
                sUtente = strUser
                iServerPort = iPort

                server = New System.Net.Sockets.TcpClient(strAddressIp, iPort)
                netStream = server.GetStream()
                SetNetStreamTimeOut()

                If ckReset.Checked Then
                    strMsgRich &= SOLNONEXOperazioniC.LoginC & SOLNONEXParChar.DueP & SOLNONEXOperazioni.LoginII
                Else
                    strMsgRich &= SOLNONEXOperazioniC.LoginC & SOLNONEXParChar.DueP & SOLNONEXOperazioni.LoginI
                End If
                If strCodiciApp.Length > 2 Then
                    strApplicazioni = strCodiciApp(0) & SOLNONEXParStringa.PV & strCodiciApp(1) & SOLNONEXParStringa.PV & strCodiciApp(2)
                Else
                    If strCodiciApp.Length > 1 Then
                        strApplicazioni = strCodiciApp(0) & SOLNONEXParStringa.PV & strCodiciApp(1) & SOLNONEXParStringa.PV_Due
                    Else
                        If strCodiciApp.Length > 0 Then
                            strApplicazioni = strCodiciApp(0) & SOLNONEXParStringa.PV_Uno
                        End If
                    End If
                End If
                If strApplicazioni.Trim = SOLNONEXParStringa.PV_Uno Then strApplicazioni = NTSCONSTANTSTRINGS.SOLNONEXApplicazione.All

                Dim hmax As Integer = Screen.PrimaryScreen.WorkingArea.Height
                Dim wmax As Integer = Screen.PrimaryScreen.WorkingArea.Width
                If wmax < hmax Then
                    wmax = Screen.PrimaryScreen.WorkingArea.Height
                    hmax = Screen.PrimaryScreen.WorkingArea.Width
                End If
                Dim strIdent As String = SOLNONEXParStringa.ComputerName_Key & strAddressIp & SOLNONEXParStringa.DueP & iPort & SOLNONEXParStringa.GraDx
                If strParAvvio.Contains(SOLNONEXParStringa.Con_C) Then
                    posDa = strParAvvio.IndexOf(SOLNONEXParStringa.Con_C)
                    posA = strParAvvio.IndexOf(SOLNONEXParStringa.GraDx, posDa) + 1
                    strIdent &= strParAvvio.Substring(posDa, posA - posDa)
                End If

                strInfoClient = IIf(bJava7, SOLNONEXPrompt2_Tablet_True_Key, SOLNONEXPrompt2_Tablet_False_Key).ToString & SOLNONEXParStringa.DueP & System.Environment.OSVersion.Version.ToString() & SOLNONEXPrompt2_InfoClient_ScalaDpi_Key & nDpi.ToString & SOLNONEXPrompt2_InfoClient_Monitor_Key & hmax.ToString() & SOLNONEXPrompt2_InfoClient_Monitor_Per_Key & wmax & SOLNONEXParStringa.GraDx & strIdent & SOLNONEXPrompt2_InfoClient_PC_Key & System.Environment.MachineName & IIf(System.Diagnostics.Debugger.IsAttached, SOLNONEXDebug_F_Key, "").ToString
                strMsgRich &= SOLNONEXParStringa.PuntoVirgola & SOLNONEXOperazioniC.AB & SOLNONEXParStringa.DueP & strCodiceAB & SOLNONEXOperazioniC.AB & SOLNONEXParStringa.DueP & Me.GetType().Module.Name.ToUpper & SOLNONEXParStringa.DueP & FileVersionInfo.GetVersionInfo(Me.GetType().Module.FullyQualifiedName).FileVersion & SOLNONEXParStringa.DueP_MC_DueP & strInfoClient & SOLNONEXParStringa.PV & strPwd & SOLNONEXParStringa.PV & strUser & SOLNONEXParStringa.PV & strApplicazioni
                strMsgRisp = InviaRicevi(strMsgRich)
                If strMsgRisp.StartsWith(SOLNONEXParStringa.Risposta_OK_Key) Then
                    posA = strMsgRisp.IndexOf(SOLNONEXParStringa.PV, 6) + 1
                    If strMsgRisp.Substring(5, posA - 6).Contains(SOLNONEXParStringa.DueP) Then
                        strIdSessione = strMsgRisp.Substring(5, posA - 6)
                        lbStato.Text = SOLNONEXPromptConnessione_Connesso_Key & strIdSessione.Substring(strIdSessione.IndexOf(SOLNONEXParStringa.DueP) + 1)
                        strIdSessione = strIdSessione.Substring(0, strIdSessione.IndexOf(SOLNONEXParStringa.DueP))
                    Else
                        strIdSessione = ""
                        lbStato.Text = SOLNONEXPromptConnessione_Connesso_Key & strMsgRisp.Substring(5, posA - 6)
                    End If

                    posA = strMsgRisp.IndexOf(SOLNONEXOperazioniC.Versione & SOLNONEXParStringa.Uguale)
                    If posA > -1 Then
                        posA += 9
                        posDa = strMsgRisp.IndexOf(SOLNONEXParStringa.PV, posA)
                        Dim strItemsSet As String() = strMsgRisp.Substring(posA, posDa - posA).Split("§"c)
                        strMsgRisp = strMsgRisp.Substring(0, posA - 9) & strMsgRisp.Substring(posDa)

                        Dim objCI As New Globalization.CultureInfo(strItemsSet(0))
                        objCI.DateTimeFormat.FullDateTimePattern = strItemsSet(1)
                        objCI.DateTimeFormat.LongDatePattern = strItemsSet(2)
                        objCI.DateTimeFormat.ShortDatePattern = strItemsSet(3)
                        objCI.DateTimeFormat.LongTimePattern = strItemsSet(4)
                        objCI.DateTimeFormat.ShortTimePattern = strItemsSet(5)
                        objCI.DateTimeFormat.DateSeparator = strItemsSet(6)
                        objCI.DateTimeFormat.TimeSeparator = strItemsSet(7)
                        objCI.NumberFormat.NumberDecimalSeparator = strItemsSet(8)
                        objCI.NumberFormat.NumberGroupSeparator = strItemsSet(9)
                        objCI.NumberFormat.NumberDecimalDigits = CInt(strItemsSet(10))
                        objCI.NumberFormat.CurrencySymbol = strItemsSet(11)
                        objCI.NumberFormat.CurrencyDecimalSeparator = strItemsSet(12)
                        objCI.NumberFormat.CurrencyGroupSeparator = strItemsSet(13)
                        objCI.NumberFormat.CurrencyDecimalDigits = CInt(strItemsSet(14))

                        System.Threading.Thread.CurrentThread.CurrentCulture = objCI
                        System.Threading.Thread.CurrentThread.CurrentUICulture = objCI
                    End If

                    cmdConfig.Enabled = False
                    cbProfili.Enabled = False
                    cmdConn.Enabled = False
                    pnLogin.Visible = False
                    cbProfili.Visible = True
                    ckReset.Enabled = False

                    cmdDisconnetti.Enabled = True
                    bConnesso = True
                    cmdDisconnetti.Visible = True
                    pnMenu.Enabled = True

                    pnChild.BackgroundImage = Nothing
                    posA = strMsgRisp.IndexOf(SOLNONEXParStringa.PV, 6) + 1
                    If strMsgRisp.Substring(posA).Trim <> "" Then
                        If strMsgRisp.Substring(posA).Trim = SOLNONEXParStringa.Conferma_OK_Key Then
                            strConferma = SOLNONEXParStringa.Sconosciuto
                        Else
                            MessageBox.Show(Me, strMsgRisp.Substring(posA), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                    strMsgRich = SOLNONEXSi_Controlla_DB_Key
                    strMsgRisp = InviaRicevi(strMsgRich)
                    If strMsgRisp = SOLNONEXConfermaFISCALE Then
                        iControlloDb = -1
                    End If


                    strMsgRich = SOLNONEXDivisori_Key
                    strMsgRisp = InviaRicevi(strMsgRich)
                    If strMsgRisp <> "" Then
                        Dim ArrStrDivisori() As String = strMsgRisp.Split(";"c)
                        For Each strdiv As String In ArrStrDivisori
                            If strdiv.StartsWith(SOLNONEXDivisori_Nominativo_Cliente_Key) Then
                                iDivisoreCliente = CInt(strdiv.Substring(14))
                            ElseIf strdiv.StartsWith(SOLNONEXDivisori_Ritenuta_Key) Then
                                bRitenuta = Val(strdiv.Substring(11)) <> 0
                            End If
                        Next
                        strMsgRisp = ""
                    End If


                    If ckReset.Checked = False AndAlso strParAvvio.Contains(SOLNONEXParStringa.Con_C) = False Then
                        strMsgRich = SOLNONEXSettoriDisponibili_Key
                        strMsgRisp = InviaRicevi(strMsgRich)
                        If strMsgRisp.StartsWith(SOLNONEXParStringa.Risposta_OK_Key) Then
                            If strMsgRisp <> SOLNONEXParStringa.Risposta_OK_Key Then
                                strMsgRisp = strMsgRisp.Substring(2, strMsgRisp.Length - 3)
                                If strMsgRisp.Split(";"c).Length > 1 Then
                                    If MessageBox.Show(Me, SOLNONEXPrompt2_Scelta_Settore__Key, TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                                        CONNETTI_A_SESSIONE(0)
                                    End If
                                Else
                                    If MessageBox.Show(Me, SOLNONEXPrompt2_Conferma_Settore_Key, TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                                        CONNETTI_A_SESSIONE(CInt(strMsgRisp))
                                    End If
                                End If
                            End If
                        Else
                            MessageBox.Show(Me, strMsgRisp, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If

                    cmdBarLogin.Visible = True
                    cmdBarLogin.Parent = pnLeft
                    cmdBarLogin.Top = CInt((Me.Height / 2) - (cmdBarLogin.Height / 2))
                    cmdBarLogin.BringToFront()
                    cmdBarLogin.Left = pnLeft.Width - cmdBarLogin.Width

                    thStampanti = New Threading.Thread(AddressOf GetPrinters)
                    thStampanti.Start()

                    Exit Do

                Else
                    bError = True
                    If strMsgRisp.StartsWith(Codici_Errore_Key) Then

                        MessageBox.Show(Me, SOLNONEXMessage_UPGRADE, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Information)

                        Dim strFileUpgrade As String = Application.StartupPath & SOLNONEXUpgrade_Percorso_Key & Me.GetType().Module.Name.ToUpper.Replace(SOLNONEXUpgrade_Da_Key, SOLNONEXUpgrade_A_Key)
                        If IO.File.Exists(strFileUpgrade) Then
                            IO.File.SetAttributes(strFileUpgrade, IO.FileAttributes.Archive)
                            IO.File.Delete(strFileUpgrade)
                        End If
                        strMsgRich = SOLNONEXUpgrade_Richiesta_Key & strCodiciApp(0) & SOLNONEXParStringa.DueP & Me.GetType().Module.Name.ToUpper
                        Me.Cursor = Cursors.WaitCursor
                        strMsgRisp = InviaRicevi(strMsgRich)
                        Dim frmFile As NTSUIFORM = Nothing
                        ShowFile(frmFile, Nothing, strMsgRisp, Me.GetType().Module.Name.ToUpper.Replace(SOLNONEXUpgrade_Da_Key, SOLNONEXUpgrade_A_Key), True, True, False)
                        Me.Cursor = Cursors.Default
                        strMsgRisp = ""
                        DISCONNETTI(False)
                        If IO.File.Exists(strFileUpgrade) Then
                            Process.Start(strFileUpgrade, SOLNONEXUpgrade_Argomenti_Inizio_Key & Application.StartupPath & SOLNONEXUpgrade_Argomenti_Fine_Key)
                        Else
                            MessageBox.Show(Me, SOLNONEXUpgrade_Errore_Inizio_Key & strFileUpgrade & SOLNONEXUpgrade_Errore_Fine_Key, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        Me.Close()

                        Return False
                    Else
                        If strMsgRisp.StartsWith(Errore_Key) Then strMsgRisp = strMsgRisp.Substring(2)

                        MessageBox.Show(Me, strMsgRisp, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        If strMsgRisp.StartsWith(SOLNONEXParStringa.Risposta_KO_Key) Then
                            ' The refused login's connection is closed: the next try opens its own.
                            netStream.Close()
                            server.Close()
                            netStream = Nothing
                            server = Nothing

                            strPwd = ""
                            strUser = ""
                            strMsgRich = ""
                            strMsgRisp = ""
                            bError = False

                            Continue Do
                        Else

                            Exit Do
                        End If
                    End If
                End If
            Loop
            strMsgRisp = ""

            liChilds.Visible = True
            If Not bChildsBloccati Then liChilds.Enabled = True

            lbMenu.Visible = True
            If System.Diagnostics.Debugger.IsAttached Then
                Timer1.Stop()
            Else
                Timer1.Start()
            End If
            WriteRegedit()

            Return True
        Catch ex As Exception
            If ex.ToString.Contains(SOLNONEXPrompt2_Server_Key) Or
                   ex.ToString.Contains(SOLNONEXPrompt2_Porta_Key) Or
                   ex.ToString.Contains(SOLNONEXPrompt2_Risposta_Key) Then

                MessageBox.Show(Me, NTSVERIFICA_LAVORO_ONLINE & SOLNONEXParStringa.PuntoEsc &
                                    NTSCONTROLLA_SERVER_PORTA_ONLINE & SOLNONEXParStringa.PuntoEsc &
                                    SOLNONEXVerifica_Configurazione_File_INI, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Function


End Class
