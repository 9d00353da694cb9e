Imports System.IO
Imports System.Threading
Imports SytaVan.CLN__STD

Partial Public Class frmMain
    Inherits NTSFORM


#Region " Windows Form Designer generated code "

#End Region

#Region "Definizionie proprietà"
    ''' <summary>Back colour given to the autocomplete list; nothing sets it, so it is Color.Empty.</summary>
    Dim AutocompleteBackColor As Color
    ''' <summary>A list of strings that is never created, filled or read.</summary>
    Dim lstStringhe As List(Of String)
#End Region

#Region "Connessione al server"
    Private Function UploadChunkFileToDB(ByVal oForm As NTSUIFORM, ByVal strFile As String, ByVal strDestinazione As String, Optional ByVal nMaxMbSize As Integer = 10) As Boolean
        Dim fs As FileStream = Nothing
        Dim lbAvanzamento As System.Windows.Forms.Label = Nothing
        Dim strRisposta As String = ""
        Try
            fs = File.Open(strFile, FileMode.Open, FileAccess.Read)
            Dim nSize As Integer = CInt(fs.Length)
            If nSize > 5000000 Then
                Dim nStart As Integer = 0
                Dim nBlockSize As Integer = 1024000
                Dim chunktxt As String = fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27440)
                lbAvanzamento = New System.Windows.Forms.Label
                lbAvanzamento.Name = fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(12442)
                lbAvanzamento.Top = 20
                lbAvanzamento.Left = 0
                lbAvanzamento.Parent = pnMenu
                lbAvanzamento.BringToFront()
                While nStart <= nSize
                    If nStart > 0 Then chunktxt = fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27456)
                    If nStart + nBlockSize >= nSize Then
                        chunktxt = fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27472)
                    End If
                    lbAvanzamento.Text = (nStart / 1024000).ToString(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27082)) & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(7718) & (nSize / 1024000).ToString(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27082)) & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27488)
                    lbAvanzamento.Refresh()
                    Dim strFilestream64 As String = strDestinazione & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23318) & FileToString(fs, nStart, nBlockSize)
                    Dim aMess = oForm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oForm.nIstanceID.ToString & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oForm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & chunktxt & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & strFilestream64
                    nStart = nStart + nBlockSize
                    strRisposta = InviaRicevi(aMess)
                    If Not strRisposta.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27498)) Then Exit While
                End While
                ProcessServerMessage(strRisposta)
            Else
                Dim strFilestream64 As String = strDestinazione & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23318) & FileToString(fs, 0, -1)
                Dim aMess = oForm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oForm.nIstanceID.ToString & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oForm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27510) & strFilestream64
                strRisposta = InviaRicevi(aMess)
                ProcessServerMessage(strRisposta)
            End If
            fs.Close()
            fs = Nothing

            If lstFileInCoda.Count > 0 Then
                Dim strfileDB As String
                Dim strOutDir As String = strDestinazione.Substring(0, Math.Max(strDestinazione.LastIndexOf(NTSCLNMask.varSep), 0))
                strfileDB = lstFileInCoda(0)
                lstFileInCoda.RemoveAt(0)
                Dim strfilDir As String = CopyFile(oForm, strfileDB, strOutDir, nMaxMbSize)
                If strfilDir.Trim <> "" Then
                    UploadChunkFileToDB(oForm, strfileDB, strfilDir, nMaxMbSize)
                End If
            Else
                Dim aMess = oForm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oForm.nIstanceID.ToString & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23476)
                strRisposta = InviaRicevi(aMess)
                If strRisposta <> "" Then
                    ProcessServerMessage(strRisposta)
                End If
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
            If Not lbAvanzamento Is Nothing Then
                lbAvanzamento.Dispose()
                lbAvanzamento = Nothing
            End If
        End Try

    End Function
    Public Function FileToString(ByRef fs As System.IO.FileStream, ByVal nStart As Integer, ByVal nSize As Integer) As String
        Dim strBuild As New System.Text.StringBuilder
        Dim i As Integer
        If nSize = -1 Then
            nSize = CInt(fs.Length)
        Else
            If nStart + nSize > CInt(fs.Length) Then
                nSize = CInt(fs.Length) - nStart
            End If
        End If
        Dim FileByteArray(nSize - 1) As Byte
        If fs.Length > 0 Then
            fs.Read(FileByteArray, 0, nSize)
        End If
        For i = 0 To nSize - 1
            strBuild.Append(Convert.ToChar(FileByteArray(i)))
        Next
        FileByteArray = Nothing

        Dim strText As String
        strText = strBuild.ToString
        strText = strText.Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23874), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23858)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(8798), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23286)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(14874), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23302))

        Return strText
    End Function
#End Region

#Region "Funzioni di Visualizzazione a Video"

    Public Sub DisponiComandiToolbar(ByRef oToolbar As System.Windows.Forms.Control)
        If bInCreaChild Then Exit Sub
        If pnChild.Visible = False Then
            If Timer3.Tag Is Nothing Then
                Dim aNewArray As New ArrayList
                aNewArray.Add(oToolbar)
                Timer3.Tag = aNewArray
            Else
                If Not CType(Timer3.Tag, ArrayList).Contains(oToolbar) Then
                    CType(Timer3.Tag, ArrayList).Add(oToolbar)
                End If
            End If
            Timer3.Start()
        Else
            If CType(oToolbar, ZALLAVEXPanel).arBarCtrl IsNot Nothing Then
                Dim nCoo As Integer = 0
                For nC As Integer = 0 To CType(oToolbar, ZALLAVEXPanel).arBarCtrl.Count - 1
                    Dim oCobj As System.Windows.Forms.Control = CType(oToolbar, ZALLAVEXPanel).arBarCtrl(nC)
                    If oCobj.Visible Then
                        oCobj.Left = nCoo
                        nCoo = nCoo + oCobj.Width
                        oCobj.Height = oToolbar.Height
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub liChilds_SelectedValueChanged(sender As Object, e As EventArgs) Handles liChilds.SelectedIndexChanged
        Dim ichild As Integer = 0
        Try
            If bInCreaChild Then Exit Sub
            If liChilds.SelectedIndex > -1 Then
                Dim strSelFrm As String
                Dim nUbound As Integer
                nUbound = pnChild.Controls.Count - 1
                ichild = nUbound
                While ichild >= 0
                    If pnChild.Controls(ichild).GetType.ToString = "SytaVan.NTSUIFORM" Then
                        Dim oFrmPlace As NTSUIFORM = CType(pnChild.Controls(ichild), NTSUIFORM)
                        ZorderAddChild(oFrmPlace)
                        pnChild.Controls.RemoveAt(ichild)
                    End If
                    ichild = ichild - 1
                End While
                strSelFrm = liChilds.Items(liChilds.SelectedIndex).ToString.Substring(liChilds.Items(liChilds.SelectedIndex).ToString.IndexOf(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(8798)) + 2)
                Dim nUboundItems As Integer = lstChildZorder.Count - 1
                For ichild = 0 To nUboundItems
                    Dim oFrm As NTSUIFORM = lstChildZorder.Item(ichild).Form
                    If strSelFrm <> fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(14768) Then
                        If oFrm.Name & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & oFrm.nIstanceID.ToString = strSelFrm Then
                            ZorderPassaa(ichild)
                            Exit For
                        End If
                    End If

                Next

            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Function ControlUI(ByRef ctrl As Control) As Boolean
        If ctrl.GetType.ToString = "SytaVan.ZALLAVEXButton" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXPictureBox" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXCheckBox" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXRadioButton" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXComboBox" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXTabControl" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXTextBox" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXRichTextBox" Or ctrl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Funzioni Visualizzazione File"

    Public Sub ShowFile(ByRef oFrm As NTSUIFORM, ByVal ctrl As System.Windows.Forms.Control, strFileStream As String, strExt As String, bOnlyDownload As Boolean, bNoMsgDownload As Boolean, bRpt As Boolean)
        Dim strNomeFileLocale As String = ""
        Dim IsLauchable As Boolean = False
        Dim autorun As String = ""

        Try
            If strFileStream.Trim = "" Then
                Exit Sub
            End If


            If strFileStream.StartsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23234)) Then
                Dim nPosFineAutorun As Integer = strFileStream.IndexOf(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27530))
                If nPosFineAutorun > 0 Then
                    IsLauchable = True
                    autorun = strFileStream.Substring(1, nPosFineAutorun - 1)
                    strFileStream = strFileStream.Substring(nPosFineAutorun + 5)
                End If
            End If
            strFileStream = strFileStream.Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23286), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(8798)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23302), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(14874)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23858), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23874))

            Dim bytes(strFileStream.Length - 1) As Byte
            For j As Integer = 0 To strFileStream.Length - 1
                bytes(j) = Convert.ToByte(strFileStream(j))
            Next

            Dim strm As New MemoryStream(bytes)
            If strExt.Contains(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328)) Then
                strExt = Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(16504) & strExt
                If Not IsInsideStartupPath(strExt) Then
                    Throw New ArgumentException("Invalid file name: " & strExt)
                End If
                If File.Exists(strExt) Then
                    File.SetAttributes(strExt, FileAttributes.Archive)
                    Try
                        File.Delete(strExt)
                    Catch ex As Exception
                    End Try
                End If
                strNomeFileLocale = strExt
            Else
                For Each sFile As String In Directory.GetFiles(Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(14584), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27544) & strExt)
                    Try
                        File.SetAttributes(sFile, FileAttributes.Archive)
                        Dim oFileInfo As New System.IO.FileInfo(sFile)
                        If oFileInfo.LastWriteTime < DateTime.Now.AddSeconds(-30) Then
                            Try
                                File.Delete(sFile)
                            Catch ex As Exception
                            End Try
                        End If
                    Catch ex As Exception
                    End Try

                Next
                Dim aNumber As Integer = 1
                Do While File.Exists(Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(16504) & strExt & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(26154) & aNumber.ToString & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & strExt)
                    aNumber = aNumber + 1
                Loop
                strNomeFileLocale = Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(16504) & strExt & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(26154) & aNumber.ToString & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3328) & strExt
                If Not IsInsideStartupPath(strNomeFileLocale) Then
                    Throw New ArgumentException("Invalid file name: " & strNomeFileLocale)
                End If
            End If

            Dim fs As New System.IO.FileStream(strNomeFileLocale, IO.FileMode.CreateNew)

            ' The file is closed also when writing fails, so it is not left locked.
            Try
                strm.WriteTo(fs)
                strm.Close()
                strm.Dispose()
                strm = Nothing
                fs.Flush()
            Finally
                fs.Close()
            End Try
            fs.Close()
            fs = Nothing

            Dim myProcess1 As System.Diagnostics.Process

            Dim myProcessStartInfo1 As System.Diagnostics.ProcessStartInfo

            If IsLauchable Then
                If Not System.IO.File.Exists(Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27552)) Then
                    MessageBox.Show(Me, fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27582), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    ' Create a new instance of the Process class.
                    myProcess1 = New System.Diagnostics.Process
                    myProcessStartInfo1 = New System.Diagnostics.ProcessStartInfo(Application.StartupPath & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27552))
                    myProcessStartInfo1.CreateNoWindow = True
                    myProcessStartInfo1.Arguments = fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27916) & strNomeFileLocale & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27934) & autorun
                    myProcessStartInfo1.WorkingDirectory = Application.StartupPath
                    myProcessStartInfo1.WindowStyle = ProcessWindowStyle.Hidden
                    myProcessStartInfo1.UseShellExecute = True
                    myProcess1.StartInfo = myProcessStartInfo1
                    myProcess1.Start()
                    Thread.Sleep(250)
                    Exit Sub
                End If
            Else
                If bOnlyDownload Then
                    If Not bNoMsgDownload Then
                        MsgBoxInfoPopUp(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(27942) & strNomeFileLocale & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(3308))
                    End If
                Else
                    If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(10306)) Then
                        If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28006)) Then
                            If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28018)) Then
                                If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28030)) Then
                                    If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28042)) Then
                                        If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(10268)) Then
                                            If Not strNomeFileLocale.ToLower.EndsWith(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28056)) Then
                                                If MessageBox.Show(Me, fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28070) & strNomeFileLocale & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28102), TTLMSG, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.OK Then
                                                    System.Diagnostics.Process.Start(strNomeFileLocale)
                                                End If
                                            Else
                                                System.Diagnostics.Process.Start(strNomeFileLocale)
                                            End If
                                        Else
                                            System.Diagnostics.Process.Start(strNomeFileLocale)
                                        End If
                                    Else
                                        System.Diagnostics.Process.Start(strNomeFileLocale)
                                    End If
                                Else
                                    System.Diagnostics.Process.Start(strNomeFileLocale)
                                End If
                            Else
                                System.Diagnostics.Process.Start(strNomeFileLocale)
                            End If
                        Else
                            System.Diagnostics.Process.Start(strNomeFileLocale)
                        End If
                    Else
                        System.Diagnostics.Process.Start(strNomeFileLocale)
                    End If
                End If
                If bRpt Then
                    Thread.Sleep(2000)
                End If

            End If


        Catch ex As Exception
            If ex.ToString.ToUpper.Contains(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28110)) Then
                MessageBox.Show(Me, fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28190) & strNomeFileLocale & fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(28270), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Sub

    ''' <summary>An information popup in the corner of the screen, like the label's copy notice.</summary>
    Public Sub MsgBoxInfoPopUp(ByVal strTesto As String)
        Dim oInfo As New DevExpress.XtraBars.Alerter.AlertInfo(TTLMSG, strTesto)
        Dim oAlert As New ZALLAVEXAlertPopUp
        oAlert.ShowCloseButton = True
        oAlert.Show(Me, oInfo)
    End Sub

    Private Function IsInsideStartupPath(ByVal strPath As String) As Boolean
        Dim strBase As String = Path.GetFullPath(Application.StartupPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return Path.GetFullPath(strPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

    Public Sub ShowAutocomplete(ByVal oCtrl As System.Windows.Forms.Control, strValue As String)
        Try
            frmAuto.Nascondi()
            NascondSmartArt()
            Dim i As Integer
            i = strValue.IndexOf("|"c)
            frmAuto.nAutocompleteArticoSuCod = CInt(strValue.Substring(0, i))
            Dim oDs As New DataSet
            strValue = strValue.Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23286), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(8798)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23302), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(14874)).Replace(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23858), fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(23874)).Substring(i + 1)
            Dim byteREcs As Byte() = System.Text.Encoding.UTF8.GetBytes(strValue)
            Dim oStreamOut As New MemoryStream(byteREcs)
            oDs.ReadXml(oStreamOut)
            oStreamOut.Close()
            oStreamOut.Dispose()
            oStreamOut = Nothing
            If Not oDs Is Nothing Then
                If oDs.Tables.Count > 0 Then
                    frmAuto.BackColor = Me.AutocompleteBackColor
                    If oCtrl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                        CType(CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn).strZoomTable = oDs.Tables(0).TableName
                        If Not CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ActiveEditor Is Nothing Then
                            frmAuto.strFiltroQueryIniziale = CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ActiveEditor.Text
                        Else
                            frmAuto.strFiltroQueryIniziale = ""
                        End If
                    Else
                        CType(oCtrl, ZALLAVEXTextBox).strZoomTable = oDs.Tables(0).TableName
                        frmAuto.strFiltroQueryIniziale = CType(oCtrl, ZALLAVEXTextBox).Text
                    End If
                    frmAuto.dsData = oDs
                    frmAuto.strTableName = oDs.Tables(0).TableName
                    oDs.Dispose()
                    frmAuto.Top = NN(20)
                    frmAuto.Height = CInt(Screen.FromControl(Me).WorkingArea.Height / 2)
                    frmAuto.grvData.RowHeight = 30
                    Dim ofont As Font = frmAuto.grvData.Appearance.Row.Font
                    frmAuto.grvData.Appearance.Row.Font = New Font(ofont.Name, 10, ofont.Style, ofont.Unit)
                    Dim nTop As Integer = 0
                    Dim nLeft As Integer = 0
                    Dim nWidth As Integer = 0
                    Dim nHeigth As Integer = 0
                    If oCtrl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                        If CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ActiveEditor Is Nothing Then
                            CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).VisualizzaEditor(fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN.eSFm2vGuYq(9330))
                        End If
                        AutocompleteCalcTopLeft(CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ActiveEditor, nTop, nLeft, nWidth, nHeigth)
                    Else
                        AutocompleteCalcTopLeft(oCtrl, nTop, nLeft, nWidth, nHeigth)
                    End If

                    frmAuto.Visualizza(nDpi, oCtrl, "", nLeft, nTop, nWidth, nHeigth)
                    If oCtrl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                        CType(CType(oCtrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ActiveEditor.Focus()
                    Else
                        oCtrl.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region "Conversione righe griglia"
    Public Function GridConvnRiga(ByVal nRigaIn As Integer, ByVal bOutDx6 As Boolean) As Integer
        Dim nRigaOut As Integer = nRigaIn
        If nRigaIn >= 0 Then
            nRigaOut = nRigaIn
        Else
            If bOutDx6 Then
                If nRigaIn = -999999 Or nRigaIn = Integer.MinValue Then
                    nRigaOut = -999999
                ElseIf nRigaIn = -999998 Or nRigaIn = -2147483647 Then
                    nRigaOut = -999998
                Else
                End If
            Else
                If nRigaIn = -999999 Or nRigaIn = Integer.MinValue Then
                    nRigaOut = Integer.MinValue
                ElseIf nRigaIn = -999998 Or nRigaIn = -2147483647 Then
                    nRigaOut = -2147483647
                Else
                End If
            End If
        End If
        GridConvnRiga = nRigaOut
    End Function

#End Region

End Class
