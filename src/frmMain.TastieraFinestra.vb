Imports System.Threading
Imports DevExpress.XtraEditors
Imports System.Net.Sockets

Partial Public Class frmMain
    Inherits NTSFORM

    Private bInRebindGrid As Boolean
    Private bSospendiEventi As Boolean
    Private bInCreaChild As Boolean

    Private lvComboGrid As ListView

    Private bInResizeForm As Boolean

    Private dtUltimoTasto As Date

    Private bTastieraNonUsato As Boolean

    Private strElencoStampanti As String
    Private bFineStampanti As Boolean
    Private thStampanti As Thread
    Private bNoAvanzaEnter As Boolean
    Private strVersioneFile As String
    Private nTentativiStampanti As Integer
    Private bRispostaConDopo As Boolean

    Private Sub frmMain_KeyDown(ByVal e As Object, ByVal m As KeyEventArgs) Handles Me.KeyDown
        Dim s As String
        Dim txt As String
        Dim dblTempo As Double
        Dim ctr As System.Windows.Forms.Control
        Dim ctrMouse As System.Windows.Forms.Control
        Dim frm As NTSUIFORM
        Dim ctrAltF1 As Control
        Dim bEscChiudeForm As Boolean

        ' Con Control+Shift+Alt+Click su un controllo viene mostrata in un messagebox
        ' la gerarchia dei controlli sotto la posizione del mouse
        bEscChiudeForm = True
        Try
            If Me.lvMenuPopup IsNot Nothing Then
                If Me.lvMenuPopup.Visible Then
                    bEscChiudeForm = False
                End If
            End If

            ChiudiMenuToolbar()

            If Me.bInCreaChild = True Then Exit Sub

            If Me.bSospendiEventi = True Then Exit Sub

            If Me.bInRebindGrid = True Then Exit Sub

            s = "BagReadProcessing"
            txt = ""

            If m.Control = True And m.Shift = True And m.Alt = True Then
                If MouseButtons = Windows.Forms.MouseButtons.Left Then
                    Dim ctrlSS As Control = RitornaControlloPosizioneMouse()
                    Dim x As String = ""
                    'Visualizzo tutti i controlli sotto la posizione del mouse
                    ' con la loro gerarchia dal basso verso l'alto
                    While ctrlSS IsNot Nothing
                        x = x & ctrlSS.Name & Chr(13)
                        ctrlSS = ctrlSS.Parent
                    End While
                    MsgBox(x)
                    m.Handled = True
                    Exit Sub
                End If
            End If

            'Verifico se il lettore di barcode ha inserito qualcosa ma ancora non viene processato dal sistema
            dblTempo = DateTime.Now.Subtract(Me.dtUltimoTasto).TotalMilliseconds
            ' A burst counts as barcode input while a read is already flagged or the last key came
            ' under 35 ms ago. Each key must also arrive within 50 ms and not be Cancel, Back or
            ' an arrow. For example, keys 20 ms apart are buffered into strKeyDown, and a key 60
            ' ms after the previous one ends the burst and clears the buffer.
            If Me.bInReadBarcode = True OrElse dblTempo < 35 Then
                If (dblTempo < 50 AndAlso m.KeyCode <> Windows.Forms.Keys.Cancel) And
                   m.KeyCode <> Windows.Forms.Keys.Back And
                   m.KeyCode <> Windows.Forms.Keys.Down And
                   m.KeyCode <> Windows.Forms.Keys.Up And
                   m.KeyCode <> Windows.Forms.Keys.Right And
                   m.KeyCode <> Windows.Forms.Keys.Left Then

                    Me.bInReadBarcode = True
                    Me.strKeyDown = Me.strKeyDown & m.KeyCode.ToString & Chr(13)

                    ' F8 inside a burst is swallowed and restarts the timer, so the burst
                    ' continues.
                    If m.KeyData = Windows.Forms.Keys.F8 Then
                        Me.dtUltimoTasto = DateTime.Now
                        m.Handled = True
                        Exit Sub
                    End If
                Else
                    'Carattere singolo da tastiera lo tratto come carattere singolo
                    Me.bInReadBarcode = False
                    Me.strKeyDown = ""
                End If
            Else
                Me.strKeyDown = m.KeyCode.ToString & Chr(13)
            End If

            ' Arrows and Back never refresh the timer, so cursor movement cannot stretch a burst
            ' or start one.
            If ((m.KeyCode <> Windows.Forms.Keys.Down) And
                 (m.KeyCode <> Windows.Forms.Keys.Up) And
                 (m.KeyCode <> Windows.Forms.Keys.Right) And
                 (m.KeyCode <> Windows.Forms.Keys.Left) And
                 (m.KeyCode <> Windows.Forms.Keys.Back)) Then
                Me.dtUltimoTasto = DateTime.Now
            End If

            ' Past this point only keys with a modifier, or plain F1–F12 and Escape, go on. Plain
            ' characters stop here, after the barcode bookkeeping above.
            If (m.Alt = False And
                m.Shift = False And
                m.Control = False) And
                (m.KeyCode <> Windows.Forms.Keys.F1 And
                 m.KeyCode <> Windows.Forms.Keys.F2 And
                 m.KeyCode <> Windows.Forms.Keys.F3 And
                 m.KeyCode <> Windows.Forms.Keys.F4 And
                 m.KeyCode <> Windows.Forms.Keys.F5 And
                 m.KeyCode <> Windows.Forms.Keys.F6 And
                 m.KeyCode <> Windows.Forms.Keys.F7 And
                 m.KeyCode <> Windows.Forms.Keys.F8 And
                 m.KeyCode <> Windows.Forms.Keys.F9 And
                 m.KeyCode <> Windows.Forms.Keys.F10 And
                 m.KeyCode <> Windows.Forms.Keys.F11 And
                 m.KeyCode <> Windows.Forms.Keys.F12 And
                 m.KeyCode <> Windows.Forms.Keys.Escape) Then
                Exit Sub
            End If

            'Verifico se esiste una maschera attualmente nel focus
            frm = Nothing
            Dim ctrl As Control

            ' The match is on the exact type name, so a class derived from NTSUIFORM is not found
            ' as the focused form.
            For Each ctrl In pnChild.Controls
                If ctrl.GetType.ToString = "SytaVan.NTSUIFORM" Then
                    If ctrl.ContainsFocus = True Then
                        frm = CType(ctrl, NTSUIFORM)
                        Exit For
                    End If
                End If
            Next

            'Se non sono in grado di determinare il form attuale
            ' provo a considerare se c'è un solo form aperto
            If frm Is Nothing Then
                ' With exactly one child the key goes to it even if it lacks focus. With none or
                ' several unfocused ones the key is dropped.
                If pnChild.Controls.Count = 1 Then
                    'Se esiste un solo form aperto lo passo
                    frm = CType(pnChild.Controls(0), NTSUIFORM)
                Else
                    Exit Sub
                End If
            End If

            'Localizzo il controllo con il focus
            ctr = Nothing

            ' Alt+F1 does not exit. After moving focus to __AUTOMATICO, the code below runs on the
            ' newly focused control.
            If m.Alt = True And
                m.Shift = False And
                m.Control = False And
                m.KeyCode = Windows.Forms.Keys.F1 Then

                ctrAltF1 = SOLNONEXFindControlFocused(Me)

                'Su di un memoedit non faccio niente, altrimenti porto il focus sull'AUTO
                If ctrAltF1 IsNot Nothing AndAlso (TypeOf (ctrAltF1) Is MemoEdit OrElse
                    (TypeOf (ctrAltF1) Is ZALLAVEXTextBox AndAlso CType(ctrAltF1, ZALLAVEXTextBox).bMemo)) Then

                Else
                    ctrAltF1 = SOLNONEXFindControlByName(frm, "__AUTOMATICO")
                    If ctrAltF1 IsNot Nothing Then
                        ctrAltF1.Focus()
                        m.Handled = True
                    End If
                End If
            End If

            ' This is read after the Alt+F1 step so that it reflects any focus change made there.
            ctr = SOLNONEXFindControlFocused(frm)

            If m.Alt = True And
                m.Shift = True And
                m.Control = True And
                m.KeyCode = Windows.Forms.Keys.F12 Then
                'Tasto riservato ad uso interno

                Dim ctrl1 As String = ""
                Dim ctr2 As Control = frm
                GetFormStructure(ctr2, ctrl1, 0)
                ctrl1 = ctrl1 & ""

            End If

            'Tasto attivato per la maschera di popup
            If m.Alt = True And
                m.Shift = False And
                m.Control = False And
                m.KeyCode = Windows.Forms.Keys.F2 Then
                If Me.frmPopup IsNot Nothing AndAlso Me.frmPopup.Visible = True Then
                    Me.frmPopup.CallAltF2()
                    m.Handled = True
                    Exit Sub
                End If
            End If
            'RICERCA VELOCE
            If m.Alt = True And
                m.Shift = False And
                m.Control = False And
                m.KeyCode = Windows.Forms.Keys.F3 Then
                'Tasto attivato per la maschera di popup
                If Me.frmPopup IsNot Nothing AndAlso Me.frmPopup.Visible = True Then
                    Me.frmPopup.CallAltF3()
                    m.Handled = True
                    Exit Sub
                End If
            End If
            If frm Is Nothing Then Exit Sub

            'EXIT
            If bEscChiudeForm = True AndAlso
                m.KeyCode = Windows.Forms.Keys.Escape AndAlso
                m.Shift = False AndAlso
                m.Control = False AndAlso
                m.Alt = False AndAlso
                MyBase.Parent Is Nothing Then

                ' Escape unloads the form only when all of these hold: lvMenuPopup is not showing,
                ' this window has no parent, the form is neither the start nor the confirm form,
                ' no combo popup is open and lvComboGrid is not visible. A visible list is hidden
                ' instead and the form stays open.
                If frm.Name <> Costanti.NameFormPartenza And frm.Name <> Costanti.NameFormConferma Then

                    'Verifico se mi trovo su di una combobox con la tendina aperta
                    If ctr IsNot Nothing AndAlso TypeOf (ctr) Is ZALLAVEXComboBox Then
                        If CType(ctr, ZALLAVEXComboBox).IsPopupOpen Then
                            bEscChiudeForm = False
                        End If
                    End If
                    If Me.lvComboGrid IsNot Nothing Then
                        If Me.lvComboGrid.Visible = True Then
                            bEscChiudeForm = False
                            Me.NascondiComboGrid()
                        End If
                    End If

                    If bEscChiudeForm = True Then
                        ' Fields are separated by Chr(22): form name, instance id, form name
                        ' again, "unload".
                        s = frm.Name & Chr(22) & frm.nIstanceID.ToString & Chr(22) & frm.Name & Chr(22) & "unload"
                        txt = InviaRicevi(s)
                        ProcessServerMessage(txt)
                        Exit Sub
                    End If
                End If
            End If

            'Se sulla maschera non ci sono comandi semplificati standard
            If frm.dttShortCuts.Rows.Count = 0 Then
                ' And binds tighter than Or, so this matches F5 with any modifiers, or F3 with
                ' Alt.
                If m.KeyCode = Windows.Forms.Keys.F5 Or m.KeyCode = Windows.Forms.Keys.F3 And m.Alt Then
                    If ctr IsNot Nothing Then
                        If ctr.GetType.ToString = "SytaVan.ZALLAVEXTextBox" Then
                            If CType(ctr, ZALLAVEXTextBox).oCmdZoom IsNot Nothing Then
                                If m.KeyCode = Keys.F5 Then
                                    CType(ctr, ZALLAVEXTextBox).oCmdZoom.ZALLAVEXButton_MouseDown(CType(ctr, ZALLAVEXTextBox).oCmdZoom, Nothing)
                                Else
                                    CType(ctr, ZALLAVEXTextBox).oCmdZoom.ZALLAVEXButton_MouseDown(CType(ctr, ZALLAVEXTextBox).oCmdZoom, Nothing)
                                    ' A 300 ms pause between the simulated press and release,
                                    ' taken on the UI thread.
                                    Thread.Sleep(300)
                                End If
                                Me.frmMain_MouseUP(CType(ctr, ZALLAVEXTextBox).oCmdZoom, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                            End If
                        ElseIf ctr.GetType.ToString = "SytaVan.ZALLAVEXButton" Then
                            ctr.Tag = DateTime.Now
                            Me.ZALLAVEXButton_Click(ctr, Nothing)
                        End If
                    End If
                End If
                ' Forms without shortcut rows always stop here, so the mouse-based shortcut search
                ' below only runs for forms that define shortcuts.
                Exit Sub
            End If

            'Cerco lo shortcut sul controllo sotto la posizione del mouse
            ctrMouse = RitornaControlloPosizioneMouse()

            ' Walks from the control under the mouse up through its parents. The first screen
            ' with a matching shortcut row sends its command, and only once.
            While ctrMouse IsNot Nothing

                If TypeOf ctrMouse Is NTSUIFORM Then

                    ' Booleans concatenate as True/False and the key as its enum name, e.g.
                    ' "CTL = False AND ALT = True AND SHIFT = False AND CODICE = 'F5'".
                    Dim elencoShortCut() As DataRow = CType(ctrMouse, NTSUIFORM).dttShortCuts.Select("CTL = " & m.Control &
                                                                                                     " AND ALT = " & m.Alt &
                                                                                                     " AND SHIFT = " & m.Shift &
                                                                                                     " AND CODICE = '" & m.KeyCode.ToString & "'")
                    If elencoShortCut.Length <> 0 Then
                        If ctr IsNot Nothing Then
                            Dim frmGrid As NTSUIFORM = FindFormFromControl(ctr)
                            Dim frmEleSucc As NTSUIFORM = Nothing
                            Dim col As ZALLAVEXGridColumn = Nothing

                            ' Focus is moved off the current field first so its edit is applied
                            ' before the command is sent. If that lands on the "FIN" control it
                            ' steps back. If focus ends up in another form, nothing is sent.
                            If ctr IsNot Nothing Then
                                If ctr.Parent.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                                    col = CType(CType(CType(ctr.Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).FocusedColumn, ZALLAVEXGridColumn)
                                    CType(CType(ctr.Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).SOLNONEXMoveNextColunn()
                                Else
                                    Me.SelectNextControl(ctr, False, True, True, True)
                                End If

                                'Se mi trovo alla fine della griglia torno indietro
                                Dim ctrlTest As Object = SOLNONEXFindControlFocused(Me)
                                If ctrlTest IsNot Nothing Then
                                    If ctrlTest.text = "FIN" Then
                                        Me.SelectNextControl(ctr, True, False, True, True)
                                        ctrlTest = SOLNONEXFindControlFocused(Me)
                                    End If
                                End If

                                If ctrlTest IsNot Nothing Then
                                    frmEleSucc = FindFormFromControl(CType(ctrlTest, Control))
                                End If
                                If frmEleSucc Is Nothing OrElse frmGrid.Equals(frmEleSucc) = False Then
                                    Exit Sub
                                End If
                            End If

                            'Forzo il lancio delle singole funzioni quando modifico il campo senza uscirne
                            Me.frmMain_GotFocus(ctr, Nothing)

                            'Ripristino il focus della colonna in quanto cambiato
                            ' dalla gestione degli eventi con il metodo sopra riportato
                            If ctr.Parent IsNot Nothing AndAlso ctr.Parent.GetType.ToString = "SytaVan.ZALLAVEXGrid" AndAlso col IsNot Nothing Then
                                CType(CType(ctr.Parent, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).FocusedColumn = col
                            End If
                        End If

                        ' Fields are the name, the instance id and the fourth column of the first
                        ' matching row (TESTO, e.g. "Salva"), followed by "(".
                        s = CType(ctrMouse, NTSUIFORM).Name & Chr(22) & CType(ctrMouse, NTSUIFORM).nIstanceID.ToString & Chr(22) & elencoShortCut(0)(3).ToString & "("
                        txt = InviaRicevi(s)
                        ProcessServerMessage(txt)
                        Exit While
                    End If
                End If
                ctrMouse = ctrMouse.Parent
            End While

        Catch exc As Exception
            ' Any failure is shown in full to the user and not rethrown, so one bad key never
            ' closes the form.
            MessageBox.Show(Me, exc.ToString, Me.TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Private Sub frmMain_KeyUp(ByVal e As Object, ByVal m As KeyEventArgs) Handles Me.KeyUp
        ' Taken before anything else runs. During a barcode burst, Enter selects the field text
        ' instead of moving to the next control.
        Dim bDoFastEnter As Boolean = Me.bInReadBarcode
        Dim ctrlEN As Control = Nothing
        Dim ctrlTst As Control

        If m.Shift = False And
           m.Control = False And
           m.Alt = False Then

            If m.KeyCode = Windows.Forms.Keys.Enter Then

                ctrlEN = SOLNONEXFindControlFocused(Me)
                If ctrlEN Is Nothing Then Exit Sub

                If TypeOf (ctrlEN) Is ZALLAVEXTextBox AndAlso
                    CType(ctrlEN, ZALLAVEXTextBox).bMemo = False AndAlso
                    ctrlEN.Enabled = True AndAlso
                    ctrlEN.Visible = True Then

                    Me.bRispostaConDopo = False
                    CTRL_SendKeys(ctrlEN, "{ENTER}")
                    If CType(ctrlEN, ZALLAVEXTextBox).ContainsFocus Then
                        Me.bRispostaConDopo = False
                    End If
                End If

                If TypeOf (ctrlEN) Is DevExpress.XtraEditors.ButtonEdit Then
                    If ctrlEN.Enabled = True AndAlso ctrlEN.Visible = True Then
                    End If
                End If

                ' Grids get Enter only when the version strVersioneFile (year.release.build.revision)
                ' is at least 2015.3. Tree columns in an editable view are skipped.
                If TypeOf (ctrlEN) Is ZALLAVEXGrid AndAlso
                   New Version(Me.strVersioneFile) >= New Version(2015, 3) Then
                    Dim vistaGrid As ZALLAVEXGridView = CType(CType(ctrlEN, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView)
                    Dim colonnaGrid As ZALLAVEXGridColumn = CType(vistaGrid.FocusedColumn, ZALLAVEXGridColumn)
                    If ctrlEN.Enabled And ctrlEN.Visible AndAlso
                        colonnaGrid IsNot Nothing AndAlso
                        (colonnaGrid.SOLNONEXTipoColonna <> Costanti.XMLTipoTREE Or
                         vistaGrid.Editable = False) Then
                        Me.bRispostaConDopo = False
                        CTRL_SendKeys(ctrlEN, "{ENTER}")
                    End If
                End If

                If ctrlEN.GetType.ToString = "SytaVan.ZALLAVEXButton" Then
                    Me.frmMain_MouseUP(ctrlEN, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                    Exit Sub
                End If

                ' Both SytaVan text box types are left out here. The inner check therefore only
                ' matches ZALLAVEXTextBox types whose full name lies outside that namespace.
                If ctrlEN.GetType.ToString.IndexOf("SytaVan.ZALLAVEXTextBox") = -1 And
                   ctrlEN.GetType.ToString.IndexOf("SytaVan.SOLNONEXTextBox") = -1 Then

                    If ctrlEN.GetType.ToString.IndexOf("ZALLAVEXTextBox") > -1 Then
                        If Me.bNoAvanzaEnter = True Then

                        Else
                            If CType(ctrlEN, ZALLAVEXTextBox).bMemo = False Then
                                ' Verifico se il focus è passato su di un altro controllo
                                ctrlTst = SOLNONEXFindControlFocused(Me)
                                If ctrlTst IsNot Nothing AndAlso ctrlTst.Name <> ctrlEN.Name Then

                                Else
                                    ' Focus advances only if it has not already moved away, no
                                    ' barcode burst is running and bRispostaConDopo is not set. The flag
                                    ' is then cleared.
                                    If bDoFastEnter = False Then
                                        If Me.bRispostaConDopo = True Then

                                        Else
                                            Me.SelectNextControl(ctrlEN, True, True, True, True)
                                        End If
                                        Me.bRispostaConDopo = False
                                    Else
                                        If CType(ctrlEN, ZALLAVEXTextBox).Text = Costanti.Vuoto Then CType(ctrlEN, ZALLAVEXTextBox).Text = ""
                                        CType(ctrlEN, ZALLAVEXTextBox).SelectAll()
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'Elimino i pulsanti da escludere
                        If ctrlEN.GetType.ToString.IndexOf("SytaVan.ZALLAVEXButton") = -1 Then
                            If ctrlEN.GetType.ToString.IndexOf("SytaVan.CLS_AUTOMATICO") = -1 Then
                                If ctrlEN.GetType.ToString.IndexOf("SytaVan.ZALLAVEXValoriFissi_") > -1 Then

                                Else
                                    If Me.bNoAvanzaEnter = True Then

                                    Else
                                        Dim ctrlCombo As Control = SOLNONEXFindControlFocused(Me)
                                        If ctrlCombo IsNot Nothing AndAlso ctrlCombo.Name <> ctrlEN.Name Then
                                            'Non eseguo quando il controllo con il focus è differente
                                        Else
                                            If bDoFastEnter = False Then
                                                If Me.bRispostaConDopo = True Then

                                                Else
                                                    Me.SelectNextControl(ctrlEN, True, True, True, True)
                                                End If
                                            End If
                                            Me.bRispostaConDopo = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached on every path except the two early exits, so bNoAvanzaEnter can stay set after them.
        Me.bNoAvanzaEnter = False
    End Sub
    Private Sub frmMain_Click(ByVal e As Object, ByVal m As EventArgs) Handles Me.Click
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso
           (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso
           Not ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) Then
        End If
    End Sub
    Private Sub frmMain_FormClosing(ByVal e As Object, ByVal m As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' EXIT_PROGRAM
            If Me.lbStato.Text.Contains("Connesso") Then

                If Me.netStream IsNot Nothing Then
                    ' A lone first window disconnects without asking.
                    If Me.liChilds.Items.Count = 1 AndAlso Me.liChilds.Items(0).ToString.Contains(Lingua.PRIMA_FINESTRA) = True Then
                        cmdDisconnetti_Click(Me.cmdDisconnetti, Nothing)
                    Else
                        If Me.cmdDisconnetti.Enabled = True Then
                            ' No is the default button. Answering No still lets the user force the
                            ' close by typing USCITA in any case, but then the disconnect command
                            ' is not called.
                            If MessageBox.Show(Me, "Tutte le form aperte verranno chiuse disconnedndoti dal programma. Vuoi continuare?", Me.TTLMSG, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                                cmdDisconnetti_Click(Me.cmdDisconnetti, Nothing)
                            Else
                                If InputBox("Digita USCITA per disconnetterti", Me.TTLMSG).ToUpper = "USCITA" Then

                                Else
                                    ' An empty or cancelled input box also cancels the close.
                                    m.Cancel = True
                                    Exit Sub
                                End If
                            End If
                        Else
                            If InputBox("Digita USCITA per disconnetterti", Me.TTLMSG).ToUpper = "USCITA" Then

                            Else
                                m.Cancel = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If

            ' Set before the abort so GetPrinters treats the interruption as a requested stop
            ' rather than a failure to retry.
            Me.bFineStampanti = True

            'Fermo il thread delle stampanti
            If Me.thStampanti IsNot Nothing Then
                Me.thStampanti.Abort()
            End If
            Me.thStampanti = Nothing

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds a text description of every installed printer and its paper sources into strElencoStampanti.
    ''' strElencoStampanti is cleared first and only filled when enumeration completes.
    ''' </summary>
    Public Sub GetPrinters()
        Dim s As String = ""
        While True
            Try
                ' When running on thStampanti, each pass first waits 5 seconds.
                If Me.thStampanti IsNot Nothing Then
                    Thread.Sleep(5000)
                End If

                s = ""
                Me.strElencoStampanti = ""
                Dim defaultPrintersSetting As New System.Drawing.Printing.PrinterSettings()
                For i As Integer = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                    defaultPrintersSetting.PrinterName = System.Drawing.Printing.PrinterSettings.InstalledPrinters(i)

                    ' A printer whose settings throw is skipped. Paper source lines already
                    ' appended for it stay in the text.
                    Try
                        s = s & "Nome Stampante : " & defaultPrintersSetting.PrinterName & " Default:" & IIf(defaultPrintersSetting.IsDefaultPrinter, "SI", "NO").ToString & " Nr copie pred.: " + defaultPrintersSetting.Copies.ToString & " Duplex:" & CInt(defaultPrintersSetting.Duplex).ToString & " Formato: " & defaultPrintersSetting.DefaultPageSettings.PaperSize.RawKind.ToString & " Fonte: " & defaultPrintersSetting.DefaultPageSettings.PaperSource.RawKind.ToString & " Fonte Carica: " & IIf(defaultPrintersSetting.DefaultPageSettings.Landscape, "Orizzontale", "Verticale").ToString & vbCrLf & " Colore: " & IIf(defaultPrintersSetting.DefaultPageSettings.Color, "SI", "NO").ToString & vbCrLf

                        For x As Integer = 0 To defaultPrintersSetting.PaperSources.Count - 1
                            s = s & defaultPrintersSetting.PaperSources(x).RawKind & " " & defaultPrintersSetting.PaperSources(x).SourceName & vbCrLf
                        Next
                        s = s & vbCrLf
                    Catch ex As Exception

                    End Try
                Next

                Me.strElencoStampanti = s
                Me.bFineStampanti = True
                If Me.thStampanti IsNot Nothing Then
                    Me.thStampanti.Abort()
                    Me.thStampanti = Nothing
                End If
            Catch ex As Exception
                If Me.bFineStampanti Then
                    Me.thStampanti = Nothing
                    Exit Sub
                Else
                    'Succedeva che sul Windows 10 senza emulatore di stampante erroneamente
                    ' l'enumerazione delle stampanti non partisse, riprovo alcune volte
                    Me.nTentativiStampanti += 1
                    ' The counter is a field and is never reset, so the retry budget is shared
                    ' across calls. For example, a failure whose counter reaches 7 gives up, after
                    ' the earlier failures have already retried.
                    If Me.nTentativiStampanti > 6 Then
                        Me.bFineStampanti = True
                        If Me.thStampanti IsNot Nothing Then
                            Me.thStampanti.Abort()
                            Me.thStampanti = Nothing
                        End If
                    Else
                        Continue While
                    End If
                End If
            End Try
            Exit While
        End While
    End Sub

    'Adeguo le dimensioni dei pannelli alla form
    Private Sub frmMain_SizeChanged(ByVal e As Object, ByVal m As EventArgs) Handles Me.SizeChanged
        ' Floating panels are hidden before resizing, because their positions belong to the old
        ' layout.
        If Me.frmAuto IsNot Nothing AndAlso Me.frmAuto.Visible = True Then
            Me.frmAuto.Nascondi()
        End If

        Me.NascondSmartArt()

        Me.NascondiComboGrid()

        pnMain.Size = MyBase.ClientSize
        pnScroll.Size = MyBase.ClientSize

        ' On a tablet, pnMain is made taller than the client area by NN(400).
        If Me.bTabletPc = True Then
            pnMain.Height += NN(400)
        End If

        If pnLogin.Visible = True Then
            ' Centred on the outer window size, borders included. For example, a height of 800
            ' with a 300 high panel gives a Top of 250.
            pnLogin.Top = MyBase.Height / 2 - pnLogin.Height / 2
            pnLogin.Left = MyBase.Width / 2 - pnLogin.Width / 2
        End If
    End Sub

    Private Sub frmMain_Move(ByVal e As Object, ByVal m As EventArgs) Handles Me.ResizeBegin
        ' Stays True while the user moves or resizes the window (from ResizeBegin, which a move
        ' raises too, until ResizeEnd): size reports wait for the end.
        Me.bInResizeForm = True
    End Sub
    Private Sub frmMain_ResizeEnd(ByVal e As Object, ByVal m As EventArgs) Handles Me.ResizeEnd
        Dim ctr As Control

        Me.bInResizeForm = False

        ' Drawing is suspended while the last child gets focus again, so the refocus is not drawn
        ' piece by piece.
        SuspendDrawing()
        If Me.pnChild.Controls.Count > 0 Then
            ctr = Me.pnChild.Controls(Me.pnChild.Controls.Count - 1)
            frmMain_GotFocus(ctr, Nothing)
        End If
        ResumeDrawing()
    End Sub
    Private Sub frmMain_ResizeBegin(ByVal e As Object, ByVal m As EventArgs) Handles Me.ResizeBegin

        If Me.frmAuto IsNot Nothing AndAlso Me.frmAuto.Visible = True Then
            Me.frmAuto.Nascondi()
        End If

        Me.NascondSmartArt()

        'Rimuovo la tendina in edit di grid
        Me.NascondiComboGrid()
    End Sub
    Private Sub frmMain_MouseLeave(ByVal e As Object, ByVal m As EventArgs) Handles Me.MouseLeave
        'Rimuovo menu smart o calculator
        Dim rpX As Integer = Control.MousePosition.X
        Dim rpY As Integer = Control.MousePosition.Y
        Dim pointXY As System.Drawing.Point

        If Me.frmPopup IsNot Nothing Then
            pointXY = Me.frmPopup.PointToScreen(New System.Drawing.Point(0, 0))
            ' The bounds are strict, so a pointer exactly on the popup edge counts as outside.
            If (rpX > pointXY.X And
                rpX < pointXY.X + Me.frmPopup.Width And
                rpY > pointXY.Y And
                rpY < pointXY.Y + Me.frmPopup.Height) = True Then
            Else
                ' On a tablet, leaving the window never hides the popup.
                If Me.bTabletPc = True Then
                Else
                    Me.NascondSmartArt()
                End If
            End If
        End If

        If Me.frmAuto IsNot Nothing AndAlso Me.frmAuto.Visible = True Then
            'Rimuovo il calcolatore
            If (rpX > Me.frmAuto.Left And
                rpX < Me.frmAuto.Left + Me.frmAuto.Width And
                rpY > Me.frmAuto.Top And
                rpY < Me.frmAuto.Top + Me.frmAuto.Height) = True Then
            Else
                Me.frmAuto.Nascondi()
            End If
        End If

        'Rimuovo la tendina in edit di grid
        Me.NascondiComboGrid()
    End Sub


End Class
