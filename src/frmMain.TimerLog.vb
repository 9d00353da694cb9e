' Handles part of the main window: it collapses and restores the left login panel, scrolls
' auto-scroll panels with the mouse wheel, keeps an in-memory log and dumps diagnostics to files.
' Three timers drive deferred work. Timer1 polls the server through InviaRicevi and
' ProcessServerMessage when no command has gone out for a while. Timer2 sends a command left in
' its Tag. Timer3 shows pnChild again and lays out the toolbars queued in its Tag. WriteLog fills
' sbLog, which cmdLog_Click writes to disk and opens with ApriConSistema.
Imports System.IO
Imports System.Text
Imports SytaVan.CLN__STD


Partial Public Class frmMain
    Inherits NTSFORM

    ''' <summary>
    ''' Cleared by Timer2_Tick before each command it sends.
    ''' </summary>
    Private bCedNonRipeti As Boolean


    ''' <summary>
    ''' Running log text. WriteLog appends to it and trims it to a size cap, and cmdLog_Click saves
    ''' it to a file.
    ''' </summary>
    Private sbLog As New StringBuilder
    ''' <summary>
    ''' Time of the last command. Timer1_Tick sends its polling command only when more than 5
    ''' seconds have passed since this time, or when it lies in the future.
    ''' </summary>
    Private dtLastCommand As Date
    ''' <summary>
    ''' While True, Timer1_Tick sends nothing.
    ''' </summary>
    Private bConnError As Boolean

    ''' <summary>
    ''' The button's own text is the toggle state. The text for key 12268 means the panel is open,
    ''' so a click collapses it; any other text restores it.
    ''' </summary>
    Private Sub cmdBarLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBarLogin.Click
        If cmdBarLogin.Text = NTSCStr(12268) Then
            ' Collapsing gives pnLeft zero width and moves the button onto the form at the left
            ' edge, so it stays clickable while the panel is hidden.
            cmdBarLogin.Text = NTSCStr(26166)
            pnLeft.Width = 0
            cmdBarLogin.Left = 0
            cmdBarLogin.Parent = Me
            cmdBarLogin.BringToFront()
            'ridimensionamento controlli
            liChilds.Left = pnLeft.Width
            liChilds.Width -= liChilds.Left
            ' cbStyle and cmdLocalFile always take liChilds' left and width, so the three stay
            ' aligned in both layouts.
            cbStyle.Width = liChilds.Width
            cbStyle.Left = liChilds.Left
            cmdLocalFile.Left = pnLeft.Width
            cmdLocalFile.Width = liChilds.Width

            cmdConfig.Visible = False
            cbProfili.Visible = False
            ckReset.Visible = False
            cmdConn.Visible = False
            cmdDisconnetti.Visible = False
            lbStato.Visible = False
            lbMenu.Visible = False
            pcSolnonex.Visible = False

        Else
            cmdBarLogin.Text = NTSCStr(12268)
            ' Width is the disconnect button plus the same margin on both sides; for example, Left
            ' 8 and Width 120 give 136.
            pnLeft.Width = cmdDisconnetti.Left * 2 + cmdDisconnetti.Width
            cmdBarLogin.Parent = pnLeft
            cmdBarLogin.BringToFront()
            ' Placed against the right edge of the restored panel.
            cmdBarLogin.Left = pnLeft.Width - cmdBarLogin.Width
            liChilds.Width += liChilds.Left
            liChilds.Left = cmdConn.Left
            cbStyle.Width = liChilds.Width
            cbStyle.Left = liChilds.Left
            cmdLocalFile.Width = liChilds.Width
            cmdLocalFile.Left = liChilds.Left

            ' cmdConn, hidden from the start, stays hidden.
            cmdConfig.Visible = True
            cbProfili.Visible = True
            ckReset.Visible = True
            cmdDisconnetti.Visible = True
            lbStato.Visible = True
            lbMenu.Visible = True
            pcSolnonex.Visible = True
        End If
    End Sub

    Public Shared Function CStrSQL(ByVal strIn As String) As String
        ' Puts the string for key 10506 before and after strIn, after replacing each occurrence of
        ' that string inside strIn with the one for key 16540.
        Return NTSCStr(10506) & strIn.Replace(NTSCStr(10506), NTSCStr(16540)) & NTSCStr(10506)
    End Function

    Sub AutocompletaSpostaSu()
        ' Moves the autocomplete selection up one row, but not above row 0. Any error, including
        ' frmAuto being Nothing, is swallowed.
        Try
            If frmAuto.grvData.FocusedRowHandle > 0 Then
                frmAuto.grvData.FocusedRowHandle -= 1
            End If
        Catch
        End Try
    End Sub

    Sub AutocompletaSpostaGiu()
        Try
            ' Moves the selection down only from a valid row that is not the last one. For
            ' example, with 5 rows the focus can go from 3 to 4 but not past 4.
            If frmAuto.grvData.FocusedRowHandle >= 0 And frmAuto.grvData.FocusedRowHandle < frmAuto.grvData.RowCount - 1 Then
                frmAuto.grvData.FocusedRowHandle += 1
            End If
        Catch
        End Try
    End Sub

    Sub AutocompleteCalcTopLeft(ByVal ctrlTmp As Control, ByRef lTop As Integer, ByRef lLeft As Integer, ByRef lCtrlLeft As Integer, ByRef lCtrlWidth As Integer)
        ' lTop starts 10 pixels below the control's bottom edge. The loop then adds each Top and
        ' Left up the parent chain. The top-level control has no parent, so its own position is
        ' left out and the result is relative to its client area. Example: a control with Height
        ' 20 at Top 30 in a panel at Top 50 on the form gives 10+20+30+50 = 110.
        lTop = 10 + ctrlTmp.Height
        lCtrlWidth = ctrlTmp.Width + NN(5)
        Do While ctrlTmp.Parent IsNot Nothing
            lTop += ctrlTmp.Top
            ' lLeft is not reset here, so the offsets are added to whatever value the caller
            ' passes in.
            lLeft += ctrlTmp.Left
            ctrlTmp = ctrlTmp.Parent
        Loop
        lCtrlLeft = lLeft
    End Sub

    Private Sub pcWait_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pcWait.VisibleChanged

    End Sub

    Private Function IsControlExpanded(ByVal oCtrl As Control) As Boolean
        ' Compares the exact runtime type name, so a subclass of the tab control takes the
        ' reflection path instead.
        If oCtrl.GetType().ToString() = "SytaVan.ZALLAVEXTabControl" Then
            Return CType(oCtrl, ZALLAVEXTabControl).Visible
        End If
        ' Looks up a non-public instance method by the name for key 30740. If the control has
        ' none, it falls back to Visible; otherwise it invokes the method with argument 2.
        Dim oMi As System.Reflection.MethodInfo = oCtrl.GetType().GetMethod(NTSCStr(30740), System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        If oMi Is Nothing Then
            Return oCtrl.Visible
        End If
        Return CBool(oMi.Invoke(oCtrl, {2}))
    End Function

    Public Function SOLNONEXBigBox(ByVal strIn As String, ByVal strCaptionForm As String, ByVal nMaxLen As Integer, ByVal bAllowNull As Boolean, ByVal bReadOnly As Boolean, ByVal bConfermEmptyOut As Boolean) As String
        ' The result stays strIn unless the box was editable and the user confirmed it. An empty
        ' result needs a second Yes when bConfermEmptyOut is set.
        Dim strOut As String = strIn
        Dim frmBox As FRM__MEMO = Nothing
        Try
            frmBox = New FRM__MEMO()
            frmBox.Init()
            frmBox.ShowInTaskbar = True
            frmBox.Icon = Me.Icon
            ImpostaIconaStdCheck(frmBox.ckHtml)
            frmBox.strIn = strIn
            frmBox.strCaptionForm = strCaptionForm
            frmBox.nMaxLen = nMaxLen
            frmBox.bAllowNull = bAllowNull
            frmBox.bReadOnly = bReadOnly
            frmBox.Height = NN(400)
            frmBox.Width = NN(600)
            frmBox.ShowDialog()
            If Not bReadOnly And frmBox.bOk Then
                If bConfermEmptyOut And frmBox.strOut.Trim = "" Then
                    If MessageBox.Show(Me, NTSCStr(30760), TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        strOut = frmBox.strOut
                    End If
                Else
                    strOut = frmBox.strOut
                End If
            End If
            ' Setting frmBox to Nothing after disposing it keeps the Finally block from disposing
            ' it a second time. Finally still runs after the Return.
            frmBox.Dispose()
            frmBox = Nothing
            Return strOut
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' After an error the caller gets strIn, or the text already accepted if the failure
            ' came later.
            Return strOut
        Finally
            If Not frmBox Is Nothing Then
                frmBox.Dispose()
                frmBox = Nothing
            End If
        End Try

    End Function

    Public Sub GetFormStructure(ByRef oCtrlStart As Control, ByRef strTmp As String, ByVal nLiv As Integer)
        ' An unnamed control ends the walk, and its whole subtree is left out.
        If oCtrlStart.Name = "" Then Exit Sub
        nLiv += 1
        ' nLiv is raised before padding, so a call with nLiv 0 indents the start control by 2
        ' spaces and its children by 4. nLiv is passed by value, so the levels do not leak between
        ' siblings.
        strTmp &= "".PadLeft(nLiv * 2) & oCtrlStart.Name & NTSCStr(30854) & oCtrlStart.Location.ToString & NTSCStr(30878) & oCtrlStart.Size.ToString & NTSCStr(30894) & oCtrlStart.Dock.ToString & NTSCStr(30910) & oCtrlStart.Anchor.ToString & NTSCStr(6718)
        For Each oCtrlTmp As Control In oCtrlStart.Controls
            GetFormStructure(oCtrlTmp, strTmp, nLiv)
        Next
    End Sub

    ''' <summary>
    ''' Keeps a copy of the last long memo text sent to the server (Report\UltimoMemo.txt), so
    ''' the user can recover it if the server refuses it.
    ''' </summary>
    Public Sub MemorizzaTestoMemo(ByVal strTesto As String)
        Try
            ' Each call overwrites the previous copy. Any failure to write, such as a missing
            ' Report folder, is ignored.
            IO.File.WriteAllText(Application.StartupPath & "\Report\UltimoMemo.txt", strTesto)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub MemorizzaControlloFocus(ByVal sender As Object)
        If sender.GetType().ToString() = "SytaVan.ZALLAVEXGridView" Then
            ' A grid view is swapped for its grid control, because only a Control can be looked up
            ' below.
            sender = CType(sender, ZALLAVEXGridView).GridControl
        End If
        ' The control that actually has the focus replaces sender, unless its name equals the
        ' string for key 12346.
        Dim oCtrlFocus As Control = SOLNONEXFindControlFocused(Me)
        If Not oCtrlFocus Is Nothing Then
            If Not oCtrlFocus.Name = NTSCStr(12346) Then
                Dim strTmp As String = oCtrlFocus.Name
                sender = oCtrlFocus
            End If
        End If

        ' The owning form is looked up before the editor swaps below, so it comes from the focused
        ' editor itself. If it has no form, nothing is stored.
        Dim objForm As NTSUIFORM = FindFormFromControl(CType(sender, Control))
        If objForm Is Nothing Then Exit Sub

        ' Button, memo and check editors of the exact types named by these keys are replaced by
        ' their parent container.
        If sender.GetType().ToString() = NTSCStr(3126) Then
            sender = CType(sender, DevExpress.XtraEditors.ButtonEdit).Parent
        End If
        If sender.GetType().ToString() = NTSCStr(8726) Then
            sender = CType(sender, DevExpress.XtraEditors.MemoEdit).Parent
        End If
        If sender.GetType().ToString() = NTSCStr(29080) Then
            sender = CType(sender, DevExpress.XtraEditors.CheckEdit).Parent
        End If
        If Not CType(sender, Control).Parent Is Nothing Then
            ' A control whose parent name ends with the string for key 8458 is not stored. A
            ' control with no parent is always stored.
            If Not CType(sender, Control).Parent.Name.EndsWith(NTSCStr(8458)) Then
                objForm.oCtrlFocusBeforeShowModalform = CType(sender, Control)
            End If
        Else
            objForm.oCtrlFocusBeforeShowModalform = CType(sender, Control)
        End If
    End Sub


    Public Sub WriteLog(ByVal strLog As String)
        Try
            Dim nLen As Integer = strLog.Length
            ' An entry over 5000 characters is logged as its first 500 characters with the closing
            ' text for key 30962. Shorter entries keep their full text and the normal line ending.
            If nLen > 5000 Then
                sbLog.Append(Date.Now.ToString(NTSCStr(30930)) & NTSCStr(30954) & strLog.Substring(0, 500) & NTSCStr(30962))
            Else
                sbLog.Append(Date.Now.ToString(NTSCStr(30930)) & NTSCStr(30954) & strLog & NTSCStr(6718))
            End If
            ' Caps the buffer at 2,000,000 characters by dropping the oldest text down to
            ' 1,950,000. For example, at 2,000,300 the first 50,300 characters go.
            If sbLog.Length > 2000000 Then sbLog.Remove(0, sbLog.Length - 1950000)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hides pnChild, or the container oCtrlIn, while screens are built or swapped, so they are
    ''' drawn once complete; pnChildVisualizza shows it again. While pnChild is hidden,
    ''' DisponiComandiToolbar queues its toolbars for Timer3.
    ''' </summary>
    Public Sub pnChildNascondi(ByRef oCtrlIn As Control)
        If oCtrlIn Is Nothing Then pnChild.Visible = False Else oCtrlIn.Visible = False
    End Sub

    Public Sub pnChildVisualizza(ByRef oCtrlIn As Control)
        If oCtrlIn Is Nothing Then pnChild.Visible = True Else oCtrlIn.Visible = True
    End Sub

    ''' <summary>Runs once after SetVisible has shown a large zoom panel: shows what its Tag names (pnChild when Nothing).</summary>
    Private Sub TimerZoomPanel_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerZoomPanel.Tick
        ' Stopped first so it fires only once per start.
        TimerZoomPanel.Stop()
        Dim oCtrlTmp As Control = CType(TimerZoomPanel.Tag, Control)
        pnChildVisualizza(oCtrlTmp)
    End Sub


    Public Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        ' One-shot: pnChild is shown before the queued toolbars are laid out.
        Timer3.Stop()
        Dim oCtrlTmp As Control = Nothing
        pnChildVisualizza(oCtrlTmp)
        If Timer3.Tag Is Nothing Then Exit Sub
        ' Tag holds an ArrayList of controls that DisponiComandiToolbar queued while pnChild was
        ' hidden.
        For i As Integer = 0 To CType(Timer3.Tag, ArrayList).Count - 1
            oCtrlTmp = CType(CType(Timer3.Tag, ArrayList)(i), Control)
            DisponiComandiToolbar(oCtrlTmp)
        Next
        ' Clearing the queue keeps the next run from laying out the same toolbars again.
        Timer3.Tag = Nothing
        Exit Sub
    End Sub

    Public Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Try
            ' Stopped before the exchange so it does not fire again while InviaRicevi is waiting.
            ' Tag must already hold the command text when the timer is started.
            Timer2.Stop()
            ' Re-enables the form before sending, so the window is usable again whatever
            ' ProcessServerMessage does next.
            Me.Enabled = True
            Dim strCommand As String = Timer2.Tag.ToString
            bCedNonRipeti = False ' disabilita l'uso che ne fa CedNonRipetiCallback ma non è post action, è effettivamente interattivo
            Dim strRisposta As String = InviaRicevi(strCommand)
            ProcessServerMessage(strRisposta)

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


    Public Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' No polling while cmdConn is enabled.
            If cmdConn.Enabled Then Exit Sub
            If bConnError Then Exit Sub ' erronea connessione

            ' The negative case covers a dtLastCommand later than now, such as after the system
            ' clock moves back.
            If Now.Subtract(dtLastCommand).TotalSeconds > 5 Or Now.Subtract(dtLastCommand).TotalSeconds < 0 Then
                Dim strCommand As String = NTSCStr(20724)
                Dim strRisposta As String = InviaRicevi(strCommand)
                ' A blank reply is not passed on.
                If Not strRisposta.Trim = "" Then
                    ProcessServerMessage(strRisposta)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    Public Sub CtrlShiftClick(ByVal oCtrl As Control)

    End Sub

    Private Sub PanelMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Try
            ' The pointer's screen position: under Mono the wheel event reaches the form from the
            ' control with the focus, with e.Location in that control's coordinates.
            Dim ptMouse As Point = MousePosition
            Dim oCtrlDel As Control = GetChildAtPoint(PointToClient(ptMouse))
            Dim oCtrlDelOK As Control = oCtrlDel

            ' Descends to the deepest child under the pointer, going through the selected page of
            ' a tab control; each level is given the point in its own coordinates.
            Do While Not oCtrlDel Is Nothing
                oCtrlDelOK = oCtrlDel
                If oCtrlDel.GetType().ToString() = "SytaVan.ZALLAVEXTabControl" Then
                    ' A tab control's children are searched through its selected page, because the
                    ' point is tested against that page.
                    oCtrlDel = CType(oCtrlDel, ZALLAVEXTabControl).SelectedTabPage
                End If
                oCtrlDel = oCtrlDel.GetChildAtPoint(oCtrlDel.PointToClient(ptMouse))
            Loop
            ' oCtrlDelOK holds the last control actually found, since the loop ends only when the
            ' lookup returns Nothing.
            oCtrlDel = oCtrlDelOK
            If oCtrlDel Is Nothing Then Exit Sub
            Select Case oCtrlDel.GetType().ToString
                ' Trees and grids handle the wheel themselves, so no panel is scrolled.
                Case "SytaVan.ZALLAVEXTreeView", "SytaVan.ZALLAVEXGrid"
                    'NON FACCIO MuoviPagina
                Case Else
                    Dim oCtrlPanel As Control = oCtrlDel
                    ' Climbs to the nearest ZALLAVEXPanel with AutoScroll. If there is none, it stops
                    ' at the root, which the type check below rejects.
                    Do While Not oCtrlPanel Is Nothing AndAlso
                        (oCtrlPanel.GetType().ToString() <> "SytaVan.ZALLAVEXPanel" OrElse Not CType(oCtrlPanel, ZALLAVEXPanel).AutoScroll)
                        If oCtrlPanel.Parent Is Nothing Then Exit Do
                        oCtrlPanel = oCtrlPanel.Parent
                    Loop
                    If oCtrlPanel Is Nothing Then Exit Sub

                    If oCtrlPanel.GetType().ToString = "SytaVan.ZALLAVEXPanel" Then
                        Dim nPrevPosY, nNextPosY As Integer

                        nPrevPosY = CType(oCtrlPanel, ZALLAVEXPanel).AutoScrollPosition.Y

                        nNextPosY = CType(oCtrlPanel, ZALLAVEXPanel).VerticalScroll.Value
                        ' Each notch moves 40 pixels whatever the size of Delta: Math.Sign keeps
                        ' only the direction. Example: Value 100 with Delta +120 gives 60, and
                        ' with Delta -120 gives 140. The result is then clamped to the range from
                        ' 0 to Maximum.
                        nNextPosY -= Math.Sign(e.Delta) * 40
                        nNextPosY = Math.Max(0, nNextPosY)
                        nNextPosY = Math.Min(nNextPosY, CType(oCtrlPanel, ZALLAVEXPanel).VerticalScroll.Maximum)
                        ' AutoScrollPosition takes a positive Y but returns a negative one, which
                        ' is why the next line reads it back with Math.Abs.
                        CType(oCtrlPanel, ZALLAVEXPanel).AutoScrollPosition = New Point(CType(oCtrlPanel, ZALLAVEXPanel).AutoScrollPosition.X, nNextPosY)
                        CType(oCtrlPanel, ZALLAVEXPanel).Invalidate()
                        nNextPosY = Math.Abs(CType(oCtrlPanel, ZALLAVEXPanel).AutoScrollPosition.Y)

                        ' The keyboard and the popups are hidden on every wheel scroll, even one
                        ' that did not move the panel.
                        SoftKeyboard.hideKeyBoard()
                        NascondSmartArt()
                        If Not frmAuto Is Nothing AndAlso frmAuto.Visible Then frmAuto.Nascondi()
                        NascondiComboGrid()

                        If CType(oCtrlPanel, ZALLAVEXPanel).AutoScrollPosition.Y <> nPrevPosY Then
                            ' nPrevPosY is the old AutoScrollPosition.Y (negative), nNextPosY the new one
                            ' made positive: scrolling down gives nPrevPosY > -nNextPosY.
                            If nPrevPosY > -nNextPosY Then
                                ' The panel's own scroll handler is called by hand, because
                                ' setting AutoScrollPosition in code does not say which way the
                                ' panel moved.
                                CType(oCtrlPanel, ZALLAVEXPanel).ZALLAVEXPanel_Scroll(oCtrlPanel, New DevExpress.XtraEditors.XtraScrollEventArgs(ScrollEventType.SmallIncrement, nPrevPosY, nNextPosY, DevExpress.XtraEditors.ScrollOrientation.VerticalScroll))
                            Else
                                CType(oCtrlPanel, ZALLAVEXPanel).ZALLAVEXPanel_Scroll(oCtrlPanel, New DevExpress.XtraEditors.XtraScrollEventArgs(ScrollEventType.SmallDecrement, nPrevPosY, nNextPosY, DevExpress.XtraEditors.ScrollOrientation.VerticalScroll))
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    Private Sub cmdLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLog.Click
        Try
            Dim oStrWriter As IO.StreamWriter = Nothing

            ' Only the last control in pnChild is dumped, and only its named descendants; the
            ' control itself is not listed.
            If pnChild.Controls.Count > 0 Then
                Dim strTmp As String = GetControlsDump(pnChild.Controls(pnChild.Controls.Count - 1), 0)
                ' Both files are opened with append set to False, so each click overwrites the
                ' previous dump.
                oStrWriter = New IO.StreamWriter(NTSCStr(30976), False)
                ' Closed also when writing fails (a full or locked disk), so the file is released.
                Try
                    oStrWriter.Write(strTmp)
                Finally
                    ' Closed also when writing fails, such as on a full or locked disk, so the
                    ' file is released.
                    oStrWriter.Close()
                End Try
                oStrWriter.Dispose()
                ApriConSistema(NTSCStr(30976))
            End If

            oStrWriter = New IO.StreamWriter(NTSCStr(31010), False)
            Try
                oStrWriter.Write(sbLog.ToString)
                oStrWriter.Flush()
            Finally
                oStrWriter.Close()
            End Try
            oStrWriter.Dispose()

            'we start the process and specify the application to launch
            ApriConSistema(NTSCStr(31010))

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a file or an address with the application the system associates with it: under Unix
    ''' through xdg-open, because Mono runs no application for a document given to Process.Start.
    ''' </summary>
    Public Shared Sub ApriConSistema(ByVal strFile As String)
        ' xdg-open gets the path with the system's separator (MONO_IOMAP maps "\" only for the
        ' program's own file access).
        If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & strFile.Replace("\"c, IO.Path.DirectorySeparatorChar) & """") Else Process.Start(strFile)
    End Sub

    Private Function GetControlsDump(ByVal oCtrlParent As Control, ByVal nIndent As Integer) As String
        Dim s As String = ""
        ' Skips unnamed controls along with their children. Children are indented 2 more spaces
        ' per level.
        For Each oCtrl As Control In oCtrlParent.Controls
            If Not oCtrl.Name.Trim = "" Then
                ' Text is padded to 50 characters, cut to the first 50 and trimmed, so an
                ' 80-character text keeps its first 50 and a short one comes out unchanged.
                s &= "".PadLeft(nIndent) & oCtrl.Name & NTSCStr(31036) & oCtrl.GetType.ToString.Replace(NTSCStr(31058), "") & NTSCStr(31092) & oCtrl.Location.ToString & NTSCStr(31122) & oCtrl.Size.ToString & NTSCStr(31144) & oCtrl.Dock.ToString & NTSCStr(31166) & oCtrl.Anchor.ToString & NTSCStr(31192) & oCtrl.Visible.ToString & NTSCStr(31210) & oCtrl.Enabled.ToString & NTSCStr(31230) & oCtrl.Text.PadLeft(50).Substring(0, 50).Trim & NTSCStr(6718)
                If oCtrl.Controls.Count > 0 Then
                    s &= GetControlsDump(oCtrl, nIndent + 2)
                End If
            End If
        Next
        Return s
    End Function

    Private Sub cmdAdm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdm.Click
        ' Works only while cmdDisconnetti is enabled.
        If Not cmdDisconnetti.Enabled Then Exit Sub
        Try
            Dim strTmp As String = InputBox(NTSCStr(31252))
            ' The typed text must start with the prefix for key 31322, compared in upper case. It
            ' is then sent lowercased after the command prefix for key 31334.
            If Not strTmp.ToUpper.StartsWith(NTSCStr(31322)) Then
                Exit Sub
            End If
            Dim strCommand As String = NTSCStr(31334) & strTmp.ToLower
            Dim strRisposta As String = InviaRicevi(strCommand)
            If strRisposta.Contains(NTSCStr(31404)) Then
                ' When the reply contains the marker for key 31404, everything after its first 36
                ' characters is taken as the name of a file to show. Any other reply is shown as a
                ' message.
                Dim strfileName As String = strRisposta.Substring(36)
                Dim oCtrlFRMFile As NTSUIFORM = Nothing
                ShowFile(oCtrlFRMFile, Nothing, strfileName, NTSCStr(23224), False, False, False)
            Else
                MessageBox.Show(Me, strRisposta, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
