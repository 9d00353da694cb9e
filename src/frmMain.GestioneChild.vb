' Manages the screens shown inside pnChild: closing them along with their control trees, keeping
' the screens they cover on a stack in lstChildZorder, and applying property values that arrive as
' strings to single controls. Closing a non-MDI form brings back the most recently covered screen
' through ZorderRemoveChild. When a screen comes back to the front, the new front screen is
' reported to the server through AggiornaChildAttivo. In lstChildZorder an order of 0 marks the
' most recently pushed entry; ZorderAddChild, ZorderRemoveChild and ZorderPassaa shift the other
' orders to match. SetSize, SetLocation, SetText, SetVisible and SetAutoSize parse one string
' value, choose behaviour by the control's exact runtime type name, and keep a text box's zoom
' button aligned with the box.
Partial Public Class frmMain
    Inherits NTSFORM
    Dim dtEditNonUsato As DevExpress.XtraEditors.DateEdit
    Dim bNonUsato As Boolean
    ''' <summary>
    ''' True only while a form taken from lstChildZorder is being added back to pnChild.
    ''' </summary>
    Dim bInRipristinoForm As Boolean
    ''' <summary>
    ''' Another name of nScala, the scale factor applied only to vertical values (Height in SetSize
    ''' and Top in SetLocation; widths and lefts are used as received). Nothing uses it.
    ''' </summary>
    Dim nScalaVerticale As Decimal


    ''' <summary>
    ''' Closes ctrlStart by recursing through its child controls and disposing each one. bIsForm
    ''' marks the top call on a screen, and only that call does the screen bookkeeping. bFormModale
    ''' returns whether the closed screen was modal.
    ''' </summary>
    Public Function ChiudiChild(ByRef ctrlStart As Control, bIsForm As Boolean, ByRef bFormModale As Boolean) As Boolean
        Try
            Dim i As Integer
            Dim sChiave As String
            ChiudiMenuToolbar()
            If bIsForm Then
                If Not dtEdit Is Nothing Then
                    ' Moves the shared dtEdit onto the main form before the screen's controls are
                    ' disposed below, so it is not disposed along with them.
                    dtEdit.Parent = Me
                End If

                If ctrlStart.Name <> cnMDI Then

                    ' Restores the screen this one was covering. The key has the form of name +
                    ' cSH + instance ID, the same key used in liChilds.
                    ZorderRemoveChild(ctrlStart.Name + cSH + CType(ctrlStart, NTSUIFORM).nIstanceID.ToString)
                Else
                    For Each child As NTSUIFORM In pnChild.Controls
                        child.Focus()
                        Exit For
                    Next
                End If
                bFormModale = CType(ctrlStart, NTSUIFORM).bModal
                If Not bFormModale Then
                    For i = 0 To liChilds.Items.Count - 1
                        ' Takes the text starting two characters after cARROW, which is where each
                        ' entry keeps its name + cSH + instance ID key. Modal screens are never
                        ' listed, so they are not searched for.
                        sChiave = liChilds.Items(i).ToString().Substring(liChilds.Items(i).ToString().IndexOf(cARROW) + 2)
                        If sChiave = ctrlStart.Name + cSH + CType(ctrlStart, NTSUIFORM).nIstanceID.ToString Then
                            liChilds.Items.RemoveAt(i)
                            Exit For
                        End If
                    Next
                End If
            End If
            For Each ctrlChild As Control In ctrlStart.Controls
                ' The recursive calls pass False, so only the outer call touches liChilds, the
                ' Z-order stack and the menu state.
                ChiudiChild(ctrlChild, False, False)
                ctrlChild.Dispose()
            Next
            ctrlStart.Dispose()
            If bIsForm Then
                If pnChild.Controls.Count > 0 Then
                    ' The screen now first in pnChild may have been disabled while another screen
                    ' was over it. It is re-enabled and reported to the server as the active
                    ' screen.
                    If Not CType(pnChild.Controls(0), NTSUIFORM).Enabled Then
                        CType(pnChild.Controls(0), NTSUIFORM).Enabled = True
                    End If
                    AggiornaChildAttivo(CType(pnChild.Controls(0), NTSUIFORM).Name, CType(pnChild.Controls(0), NTSUIFORM).nIstanceID)
                End If
                If Not pnMenu.Enabled Then
                    Dim bModaleTrovato As Boolean
                    bModaleTrovato = False
                    ' The menu and the disconnect button are re-enabled only when no modal screen
                    ' is left in pnChild.
                    For Each cfrm As NTSUIFORM In pnChild.Controls

                        If cfrm.bModal Then
                            bModaleTrovato = True
                            Exit For

                        End If
                    Next
                    If Not bModaleTrovato Then
                        pnMenu.Enabled = True
                        cmdDisconnetti.Enabled = True
                    End If
                End If
                If Not bFormModale Then
                    ' When the last screen closes, the session disconnects. The window itself
                    ' closes only if the left panel is hidden or bSaveState is set.
                    If (bSaveState And pnMenu.Visible And liChilds.Items.Count = 1) Or liChilds.Items.Count = 0 Then
                        ' With bSaveState set and the menu visible, one remaining entry already
                        ' counts as the last one. Otherwise only an empty liChilds does.
                        DISCONNETTI(False)
                        If Not pnLeft.Visible Or bSaveState Then
                            Me.Close()
                            ' The main window is closing, so the later steps are skipped.
                            Return False

                        End If

                    End If
                End If


            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Tells the server which screen is now in front: "form|instance|form|ACTIVATED". Its reply
    ''' is applied like any other.
    ''' </summary>
    Public Sub AggiornaChildAttivo(ByVal strForm As String, ByVal nIstanceID As Integer)
        ProcessServerMessage(InviaRicevi(strForm & cSH & nIstanceID.ToString & cSH & strForm & cSH & "ACTIVATED"))
    End Sub

    ''' <summary>
    ''' Pushes sender onto the stack of covered screens. For example, orders 0 and 1 become 1 and 2,
    ''' and sender takes order 0.
    ''' </summary>
    Public Sub ZorderAddChild(ByRef sender As NTSUIFORM)
        For i As Integer = 0 To lstChildZorder.Count - 1
            lstChildZorder(i).order = lstChildZorder(i).order + 1

        Next
        Dim oform As New FormOpen
        oform.order = 0
        oform.Form = sender
        lstChildZorder.Add(oform)


    End Sub
    ''' <summary>
    ''' Pops the most recently pushed screen. Every order drops by one, and the entry now at -1 (it
    ''' was 0) is restored. For example, 0,1,2 becomes -1,0,1, and the former 0 returns. strForm is
    ''' not read, and an empty stack restores nothing.
    ''' </summary>
    Public Sub ZorderRemoveChild(strForm As String)
        ChiudiMenuToolbar()
        For i As Integer = 0 To lstChildZorder.Count - 1
            lstChildZorder(i).order = lstChildZorder(i).order - 1

        Next
        For i As Integer = 0 To lstChildZorder.Count - 1
            If lstChildZorder(i).order = -1 Then
                Dim sender As Control = Nothing
                ' Hides the current content of pnChild before the restored form is added and shown
                ' again.
                pnChildNascondi(sender)
                bInRipristinoForm = True
                pnChild.Controls.Add(lstChildZorder(i).Form)
                bInRipristinoForm = False
                lstChildZorder(i).Form.BringToFront()

                lstChildZorder(i).Form.Enabled = True
                sender = Nothing
                pnChildVisualizza(sender)
                lstChildZorder(i).Form.Focus()
                ' Removed from the stack once it is back in pnChild.
                lstChildZorder.RemoveAt(i)
                Exit For

            End If
        Next
    End Sub

    ''' <summary>
    ''' Brings the stacked screen at list position nIndex to the front. If nIndex matches no
    ''' position, nOrderIndex stays -1.
    ''' </summary>
    Public Sub ZorderPassaa(nIndex As Integer)
        ChiudiMenuToolbar()
        Dim nOrderIndex As Integer = -1
        Dim i As Integer
        For i = 0 To lstChildZorder.Count - 1
            If i = nIndex Then
                nOrderIndex = lstChildZorder(i).order
                Exit For
            End If
        Next
        ' Walks backwards so that RemoveAt does not shift the positions still to be visited.
        ' Orders above the chosen one drop by one to close the gap. For example, orders 2,0,1 with
        ' nIndex 2 end as 1,0.
        For i = lstChildZorder.Count - 1 To 0 Step -1

            If i = nIndex Then
                Dim sender As Control = Nothing
                pnChildNascondi(sender)
                bInRipristinoForm = True
                pnChild.Controls.Add(lstChildZorder(i).Form)
                bInRipristinoForm = False

                lstChildZorder(i).Form.BringToFront()

                lstChildZorder(i).Form.Enabled = True

                sender = Nothing
                pnChildVisualizza(sender)
                lstChildZorder(i).Form.Focus()

                ' Scrolling is reset before the form is placed at 0,0, so it appears at the
                ' top-left of pnChild whatever the earlier scroll was.
                pnChild.VerticalScroll.Value = 0
                pnChild.HorizontalScroll.Value = 0
                lstChildZorder(i).Form.Top = 0
                lstChildZorder(i).Form.Left = 0
                AggiornaChildAttivo(lstChildZorder(i).Form.Name, lstChildZorder(i).Form.nIstanceID)
                lstChildZorder.RemoveAt(i)
            Else
                If lstChildZorder(i).order > nOrderIndex Then
                    lstChildZorder(i).order = lstChildZorder(i).order - 1
                End If
            End If

        Next


    End Sub

    ''' <summary>
    ''' With Nothing, recolors the title label of every form in pnChild and of every stacked form.
    ''' Otherwise it recolors only oCtrl. The colors come from pnMenu's background and lbStato's
    ''' text color.
    ''' </summary>
    Public Sub SettaColoreLbCaption(ByRef oCtrl As Control)
        If oCtrl Is Nothing Then
            For Each oCtrlForm As Control In pnChild.Controls
                If TypeOf oCtrlForm Is NTSUIFORM Then
                    oCtrlForm.Controls(cLBTITLE).BackColor = pnMenu.BackColor
                    oCtrlForm.Controls(cLBTITLE).ForeColor = lbStato.ForeColor
                End If
            Next
            If Not lstChildZorder Is Nothing Then
                For i = 0 To lstChildZorder.Count - 1

                    lstChildZorder(i).Form.Controls(cLBTITLE).BackColor = pnMenu.BackColor
                    lstChildZorder(i).Form.Controls(cLBTITLE).ForeColor = lbStato.ForeColor
                Next

            End If
        Else
            oCtrl.BackColor = pnMenu.BackColor
            oCtrl.ForeColor = lbStato.ForeColor

        End If
    End Sub
    ''' <summary>
    ''' strValue is "height;width". Only the height is multiplied by nScala. For example, "100;250"
    ''' with nScala 1.2 gives Height 120 and Width 250.
    ''' </summary>
    Public Sub SetSize(oCtrl As Control, strValue As String)
        oCtrl.Height = NN(strValue.Split(";")(0))
        oCtrl.Width = NN(strValue.Split(";")(1))
        oCtrl.Height = oCtrl.Height * nScala
        ' The type-name test matches only that exact runtime type, not subclasses. The zoom button
        ' takes the box's top and height and sits at its right edge, overlapping it by one pixel.
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then
            If Not CType(oCtrl, ZALLAVEXTextBox).oCmdZoom Is Nothing Then
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Top = oCtrl.Top
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Height = oCtrl.Height
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Left = oCtrl.Left + oCtrl.Width - 1
            End If

        End If
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXPanel" Then
            ' Stores the size just applied in oLastSizeSend on panels and group boxes.
            CType(oCtrl, ZALLAVEXPanel).oLastSizeSend = oCtrl.Size
        End If
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXGroupBox" Then
            CType(oCtrl, ZALLAVEXGroupBox).oLastSizeSend = oCtrl.Size
        End If
    End Sub
    ''' <summary>
    ''' CBool accepts "True"/"False" text and throws on other text. Controls of other types are left
    ''' unchanged.
    ''' </summary>
    Public Sub SetAutoSize(oCtrl As Control, strValue As String)
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXLabel" Then
            CType(oCtrl, ZALLAVEXLabel).AutoSize = CBool(strValue)
        ElseIf oCtrl.GetType().ToString = "SytaVan.ZALLAVEXCheckBox" Then
            CType(oCtrl, ZALLAVEXCheckBox).AutoSize = CBool(strValue)
        ElseIf oCtrl.GetType().ToString = "SytaVan.ZALLAVEXRadioButton" Then
            CType(oCtrl, ZALLAVEXRadioButton).AutoSize = CBool(strValue)
        End If
    End Sub
    ''' <summary>
    ''' strValue is "top;left". oCtrl.Parent must not be Nothing, because it is read before anything
    ''' else.
    ''' </summary>
    Public Sub SetLocation(oCtrl As Control, strValue As String)
        Dim nVScrollTop As Integer = 0
        Dim nHScrollTop As Integer = 0
        ' A scrolled parent panel is scrolled back to 0 while Top and Left are set, so the
        ' received values apply to the unscrolled layout. The scroll position is then restored at
        ' the end.
        If oCtrl.Parent.GetType().ToString() = "SytaVan.ZALLAVEXPanel" Then
            nVScrollTop = CType(oCtrl.Parent, ZALLAVEXPanel).VerticalScroll.Value
            If nVScrollTop > 0 Then
                CType(oCtrl.Parent, ZALLAVEXPanel).VerticalScroll.Value = 0
            End If

            nHScrollTop = CType(oCtrl.Parent, ZALLAVEXPanel).HorizontalScroll.Value
            If nHScrollTop > 0 Then
                CType(oCtrl.Parent, ZALLAVEXPanel).HorizontalScroll.Value = 0
            End If
        End If
        oCtrl.Top = NN(strValue.Split(";")(0))
        oCtrl.Left = NN(strValue.Split(";")(1))
        ' For example, "40;10" with nScala 1.5 gives Top 60 and Left 10.
        oCtrl.Top = oCtrl.Top * nScala
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then
            If Not CType(oCtrl, ZALLAVEXTextBox).oCmdZoom Is Nothing Then
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Top = oCtrl.Top
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Height = oCtrl.Height
                CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Left = oCtrl.Left + oCtrl.Width - 1

            End If

        End If
        If nVScrollTop > 0 Then
            CType(oCtrl.Parent, ZALLAVEXPanel).VerticalScroll.Value = nVScrollTop
        End If
        If nHScrollTop > 0 Then
            CType(oCtrl.Parent, ZALLAVEXPanel).HorizontalScroll.Value = nHScrollTop

        End If

    End Sub
    Public Sub SetText(ctrl As Control, strValue As String)
        ' Turns the tag sequences in the received text back into the characters they stand for
        ' before the text is applied.
        strValue = strValue.Replace(cARROW_TAG, cARROW).Replace(cCR_TAG, cCR).Replace(cINAPOSTROFI_TAG, cINAPOSTROFI)
        Select Case ctrl.GetType().ToString
            Case "SytaVan.NTSUIFORM"
                ' A screen title is cut at cIDENTIFICATIVO_UPARROW and trimmed. The result is kept
                ' in strChildText, which the title-label case below reads.
                If strValue.Contains(cIDENTIFICATIVO_UPARROW) Then
                    strValue = strValue.Substring(0, strValue.IndexOf(cIDENTIFICATIVO_UPARROW)).Trim
                End If
                ctrl.Text = strValue
                CType(ctrl, NTSUIFORM).strChildText = strValue
                If Not ctrl.Controls(cLBTITLE) Is Nothing Then
                    ctrl.Controls(cLBTITLE).Text = strValue
                End If
            Case "SytaVan.ZALLAVEXTextBox"
                ctrl.Text = strValue
                CType(ctrl, ZALLAVEXTextBox).strTextEnter = strValue
            Case "SytaVan.ZALLAVEXRichTextBox"
                CType(ctrl, ZALLAVEXRichTextBox).Rtf = strValue
                CType(ctrl, ZALLAVEXRichTextBox).strTextEnter = strValue
            Case "SytaVan.ZALLAVEXLabel"
                ctrl.Text = strValue
                ' A non-empty title label shows the parent's instance ID + cSH + strChildText
                ' instead of the received text. This depends on the parent form's text having been
                ' set first.
                If (ctrl.Name = cLBTITLE) And strValue <> "" Then
                    ctrl.Text = CType(ctrl.Parent, NTSUIFORM).nIstanceID.ToString + cSH + CType(ctrl.Parent, NTSUIFORM).strChildText
                End If
            Case "SytaVan.ZALLAVEXButton"
                ctrl.Text = strValue
            Case "SytaVan.ZALLAVEXPictureBox"
                ctrl.Text = strValue
            Case "SytaVan.ZALLAVEXCheckBox"
                ctrl.Text = strValue
            Case "SytaVan.ZALLAVEXRadioButton"
                ctrl.Text = strValue
            Case "SytaVan.ZALLAVEXTabPage"
                ctrl.Text = strValue.Replace(cTABREPLACE, "")
            Case "SytaVan.ZALLAVEXComboBox"
                Dim bIsPresent As Boolean = False
                For i = 0 To CType(ctrl, ZALLAVEXComboBox).Properties.Items.Count - 1
                    ' The match ignores case, so a value that differs only in case is not added
                    ' twice.
                    If CType(ctrl, ZALLAVEXComboBox).Properties.Items(i).ToString.ToUpper = strValue.ToUpper Then
                        bIsPresent = True
                        Exit For
                    End If

                Next
                If Not bIsPresent Then
                    CType(ctrl, ZALLAVEXComboBox).Properties.Items.Add(strValue)
                End If
                ' Raised only while Text is assigned, so the selection it makes is not sent back.
                bInRiempimentoCombo = True
                ctrl.Text = strValue
                bInRiempimentoCombo = False
            Case "SytaVan.ZALLAVEXGroupBox"
                ctrl.Text = strValue

        End Select
        ' Forces a repaint with the new text.
        ctrl.Refresh()
    End Sub

    Public Sub SetVisible(oCtrl As Control, strValue As String)
        Dim nEsegui As Integer = 0
        Dim timerAttivo As Boolean = False
        ' A hidden zoom panel or group box larger than 200 in either dimension, on being shown,
        ' first hides pnChild through pnChildNascondi. TimerZoomPanel then starts once the panel
        ' is visible.
        If oCtrl.Visible = False Then
            If strValue = cTRUE Then
                If (TypeOf oCtrl Is ZALLAVEXPanel Or TypeOf oCtrl Is ZALLAVEXGroupBox) Then
                    If oCtrl.Name.EndsWith(cPARAZOOM) Then
                        If oCtrl.Height > 200 Or oCtrl.Width > 200 Then
                            timerAttivo = True
                            TimerZoomPanel.Tag = Nothing
                            pnChildNascondi(oCtrl)
                        End If
                    End If

                End If
            End If

        End If
        If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXTabPage" Then
            ' Only the exact cTRUE text shows the control. Any other value hides it. Tab pages go
            ' through their own SetVisible.
            CType(oCtrl, ZALLAVEXTabPage).SetVisible(IIf(strValue = cTRUE, True, False))
        Else
            oCtrl.Visible = IIf(strValue = cTRUE, True, False)
            If timerAttivo Then
                TimerZoomPanel.Start()
            End If
            If oCtrl.GetType().ToString = "SytaVan.ZALLAVEXTextBox" Then
                If Not CType(oCtrl, ZALLAVEXTextBox).oCmdZoom Is Nothing Then
                    ' The zoom button is shown or hidden together with its text box.
                    CType(oCtrl, ZALLAVEXTextBox).oCmdZoom.Visible = oCtrl.Visible
                End If
            End If
        End If
        If Not oCtrl.Parent Is Nothing Then
            ' When the parent is a zoom panel, DisponiComandiToolbar runs on that parent after
            ' every visibility change of a child.
            If oCtrl.Parent.Name.EndsWith(cPARAZOOM) Then
                With oCtrl
                    Dim oCtrlP As Control = .Parent
                    DisponiComandiToolbar(oCtrlP)
                    .Parent = oCtrlP
                End With
            End If
        End If
    End Sub
End Class
