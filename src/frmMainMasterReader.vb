' Turns user actions on the forms hosted in frmMain (size changes, key presses, mouse presses and
' releases, button clicks and focus gains) into text messages shaped like
' Form@InstanceID@Control@Event, sends each through InviaRicevi and hands the reply to
' ProcessServerMessage. Each handler returns without sending while bSospendiEventi or
' bInRebindGrid is set, and most also while bInCreaChild is set. The sender comes in the first
' parameter, named e, and its kind is told apart by comparing its full type name as a string, so
' only exact types match and subclasses do not. Some clicks never reach the server: date text
' boxes and date grid columns open the shared dtEdit popup instead. Exceptions raised inside the
' handlers are caught and shown in a warning box rather than propagated.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Partial Public Class frmMain
    Inherits NTSFORM
#Region "Dichiarazioni API"
    ''' <summary>
    ''' The same user32 function as WindowFromPoint (frmMain.vb), which the mouse-up handler calls
    ''' to find the window under the pointer at release time; nothing calls this declaration.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="WindowFromPoint")>
    Private Shared Function GetWindowFromPoint(ByVal pt As System.Drawing.Point) As IntPtr
    End Function
#End Region
#Region "Variabili Modulo"
#End Region
#Region "Variabili"
    ''' <summary>
    ''' Size changes of a form itself go unreported only while both this flag and bInCreaChild are
    ''' set.
    ''' </summary>
    Private bIgnoraSizeForm As Boolean
#End Region

    ''' <summary>
    ''' Reports a control's new size. Here e is the sender and m the event arguments. Panels and
    ''' group boxes report only when the dimension that matters for their docking has changed.
    ''' </summary>
    Private Sub frmMain_ControlStateChanged(ByVal e As Object, ByVal m As System.EventArgs)
        Try
            ChiudiMenuToolbar()
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub
            If bSospendiSize Then Exit Sub
            If bInResizeForm Then Exit Sub
            ' bInSetSize suppresses the report only when bInCreaChild is also set.
            If bInCreaChild Then If bInSetSize Then Exit Sub
            ' Every path that reaches InviaRicevi replaces this initial value.
            Dim sKey As [String] = "FRMDATA201882579"
            Dim sRet As [String] = ""
            If e.GetType().ToString() = "SytaVan.NTSUIFORM" Then
                ' A form is skipped only when both flags are set; other controls are skipped on
                ' bInCreaChild alone.
                If bInCreaChild And bIgnoraSizeForm Then Exit Sub
                ' A zero height or width is never reported.
                If CType(e, Control).Height = 0 Or CType(e, Control).Width = 0 Then Exit Sub
                ' For a form, its own name fills both the form and the control slots. For example,
                ' form FRM1 with instance 3 sends FRM1@3@FRM1@Height=NN2(h)@Width=NN2(w).
                sKey = [String].Concat(CType(e, Control).Name, "@", CType(e, NTSUIFORM).nIstanceID.ToString(), "@", CType(e, Control).Name, "@", "Height=", CStr(NN2(CType(e, Control).Height)), "@", "Width=", CStr(NN2(CType(e, Control).Width)))
            Else
                If bInCreaChild Then Exit Sub
                If e.GetType().ToString() = "SytaVan.ZALLAVEXPanel" Then
                    ' A Fill-docked panel is never reported.
                    If CType(e, Control).Dock = DockStyle.Fill Then Exit Sub
                    If CType(e, Control).Dock = DockStyle.Left Or CType(e, Control).Dock = DockStyle.Right Then
                        ' A Left or Right dock reports only width changes. Example: last sent
                        ' 200x300, now 200x350, so it exits here and oLastSizeSend stays 200x300.
                        If CType(e, ZALLAVEXPanel).oLastSizeSend.Width = CType(e, Control).Size.Width Then Exit Sub
                    End If
                    If CType(e, Control).Dock = DockStyle.Top Or CType(e, Control).Dock = DockStyle.Bottom Then
                        If CType(e, ZALLAVEXPanel).oLastSizeSend.Height = CType(e, Control).Size.Height Then Exit Sub
                    End If
                    ' Undocked panels reach this full-size check only. When the size differs, it
                    ' is stored before sending, so the same size is not sent twice.
                    If CType(e, Control).Size = CType(e, ZALLAVEXPanel).oLastSizeSend Then Exit Sub
                    CType(e, ZALLAVEXPanel).oLastSizeSend = CType(e, Control).Size
                End If
                ' Group boxes follow the same docking and last-size rules as panels above.
                If e.GetType().ToString() = "SytaVan.ZALLAVEXGroupBox" Then
                    If CType(e, Control).Dock = DockStyle.Fill Then Exit Sub
                    If CType(e, Control).Dock = DockStyle.Left Or CType(e, Control).Dock = DockStyle.Right Then
                        If CType(e, ZALLAVEXGroupBox).oLastSizeSend.Width = CType(e, Control).Size.Width Then Exit Sub
                    End If
                    If CType(e, Control).Dock = DockStyle.Top Or CType(e, Control).Dock = DockStyle.Bottom Then
                        If CType(e, ZALLAVEXGroupBox).oLastSizeSend.Height = CType(e, Control).Size.Height Then Exit Sub
                    End If
                    If CType(e, Control).Size = CType(e, ZALLAVEXGroupBox).oLastSizeSend Then Exit Sub
                    CType(e, ZALLAVEXGroupBox).oLastSizeSend = CType(e, Control).Size
                End If
                ' A control is named inside its owning form. If FindFormFromControl returns
                ' Nothing, the .Name access throws and ends in the warning box.
                sKey = [String].Concat(FindFormFromControl(CType(e, Control)).Name, "@", FindFormFromControl(CType(e, Control)).nIstanceID.ToString(), "@", CType(e, Control).Name, "@", "Height=", CStr(NN2(CType(e, Control).Height)), "@", "Width=", CStr(NN2(CType(e, Control).Width)))
            End If
            ' The reply is processed on the same thread right after the send.
            sRet = InviaRicevi(sKey)
            ProcessServerMessage(sRet)
        Catch ex As Exception
            ' The full exception text, including the stack trace, is shown, and the event is
            ' otherwise dropped.
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Reports a key press on a control together with the control's current text. Other code calls
    ''' it directly, since it is Public.
    ''' </summary>
    Public Sub CTRL_SendKeys(ByRef oCtrl As Control, ByVal strKey As String)
        Try
            ChiudiMenuToolbar()
            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub
            Dim sKey As [String] = "FRMDATA201882579"
            Dim sRet As [String] = ""
            ' If no owning form is found, building the key below throws and ends in the warning
            ' box.
            Dim oFrm As NTSUIFORM = FindFormFromControl(oCtrl)
            ' Keys typed in a grid's in-place editor are reported under the grid's name. The cast
            ' throws if the parent is not an ZALLAVEXGrid.
            If TypeOf oCtrl Is ButtonEdit Then
                Dim oGrid As ZALLAVEXGrid = Nothing
                oGrid = CType(CType(oCtrl, DevExpress.XtraEditors.ButtonEdit).Parent, ZALLAVEXGrid)
                sKey = [String].Concat(oFrm.Name, "@", oFrm.nIstanceID.ToString(), "@", oGrid.Name, "@KEYPRESS=", strKey, "@TEXT=", oCtrl.Text)
            Else
                Dim sVal As String = oCtrl.Text
                ' During a barcode read, the pending strKeyDown is put in front of the text once,
                ' and then both the prefix and the flag are cleared. Example: strKeyDown "A" and
                ' text "123" send TEXT=A123.
                If bInReadBarcode And strKeyDown <> "" Then
                    sVal = "" & strKeyDown & "" & sVal
                    strKeyDown = ""
                    bInReadBarcode = False
                End If
                sKey = [String].Concat(oFrm.Name, "@", oFrm.nIstanceID.ToString(), "@", oCtrl.Name, "@KEYPRESS=", strKey, "@TEXT=", sVal)
            End If
            sRet = InviaRicevi(sKey)
            ' The flag is set before ProcessServerMessage runs, so that processing can see it.
            ' This method only ever sets it.
            If sRet.Contains("@DOPO") Then
                bRispostaConDopo = True
            End If
            ProcessServerMessage(sRet)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Reports a left-button release as a CLICK. It first checks that the pointer is still on the
    ''' button, moves focus for labels, and opens the date popup for date grid cells.
    ''' </summary>
    Private Sub frmMain_MouseUP(ByVal e As Object, ByVal m As System.Windows.Forms.MouseEventArgs)
        Try
            ChiudiMenuToolbar()
            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub
            Dim sKey As [String] = "FRMDATA201882579"
            Dim sRet As [String] = ""
            ' Only the left button is reported. Other buttons return before anything is sent.
            If m.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
            ' ZALLAVEXButton_Click passes exactly these values, so keyboard-pressed buttons skip
            ' the hit test. A real one-click release at (0,0) skips it too.
            If m.Clicks = 1 And m.X = 0 And m.Y = 0 And m.Delta = 0 Then
                'Empty 
            Else
                ' For buttons and picture boxes, the release counts only if the window under the
                ' pointer has the sender's name. Dragging off before releasing cancels the click,
                ' and so does a window that is not a .NET control.
                If (e.GetType().ToString() = "SytaVan.ZALLAVEXButton") Or (e.GetType().ToString() = "SytaVan.ZALLAVEXPictureBox") Then
                    Dim hWndPunto As System.IntPtr = WindowFromPoint(Control.MousePosition)
                    ' A zero handle skips the test, and the click goes on.
                    If hWndPunto <> IntPtr.Zero Then
                        Dim oControlFromPoint As System.Windows.Forms.Control = System.Windows.Forms.Control.FromHandle(hWndPunto)
                        If Not oControlFromPoint Is Nothing AndAlso oControlFromPoint.Name = CType(e, Control).Name Then
                        Else
                            Exit Sub
                        End If
                    End If
                End If
            End If
            If e.GetType().ToString() = "SytaVan.ZALLAVEXLabel" Then
                ' If focus is on a button, the label click leaves it there. Otherwise focus moves
                ' to the control named FOCUSINTERNO, or one TAB is sent if no such control exists.
                Dim oObj As Object = SOLNONEXFindControlFocused(Me)
                If TypeOf oObj Is ZALLAVEXButton Then
                Else
                    oObj = SOLNONEXFindControlByName(Me, "FOCUSINTERNO")
                    If Not oObj Is Nothing Then
                        oObj.Focus()
                    Else
                        SendKeys.SendWait("{TAB}")
                    End If
                End If
            End If
            ' The soft keyboard is hidden on every left release that gets this far, even one
            ' dropped later.
            If bTabletPc Then
                SoftKeyboard.hideKeyBoard()
            End If
            ' A control placed directly in PP_SOLNONEX is treated as a form itself. The cast below
            ' throws if it is not an NTSUIFORM.
            If CType(e, Control).Parent.Name = "PP_SOLNONEX" Then
                If CType(e, Control).ContainsFocus = False Then Exit Sub
                sKey = [String].Concat(CType(e, Control).Name, "@", CType(e, NTSUIFORM).nIstanceID.ToString(), "@", CType(e, Control).Name, "@CLICK")
            Else
                Dim sName As String = CType(e, Control).Name
                Dim fSOLNONEX As NTSUIFORM = FindFormFromControl(CType(e, Control))
                If fSOLNONEX Is Nothing Then Exit Sub
                If fSOLNONEX.Parent Is Nothing Then Exit Sub
                ' The owning form must hold focus. When it does not and its parent is not
                ' PP_SOLNONEX, the form found from that parent must hold focus instead.
                If fSOLNONEX.ContainsFocus = False Then
                    If fSOLNONEX.Parent.Name <> "PP_SOLNONEX" Then
                        If FindFormFromControl(fSOLNONEX.Parent).ContainsFocus = False Then
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                End If
                ' Clicks within 500 ms of dtFineCreaChild are dropped.
                If Date.Now.Subtract(dtFineCreaChild).TotalMilliseconds < 500 Then Exit Sub
                ' Example names: GRD_DATA is sent as DATA, while RWL1 is sent under the name of
                ' its parent grid.
                If sName.StartsWith("GRD_") Or sName.StartsWith("RWL") Then
                    Dim bRetSolnonexProperties As Boolean = True
                    ' For RWL controls the message names the parent grid. For GRD_ controls it
                    ' names the control without the "GRD_" prefix.
                    If sName.StartsWith("RWL") Then bRetSolnonexProperties = False
                    If bRetSolnonexProperties Then
                        sName = sName.Substring(4)
                    Else
                        sName = CType(e, Control).Parent.Name
                    End If
                    If bRetSolnonexProperties Then
                        ' Looks among the siblings for the field that the GRD_ control stands for,
                        ' such as DATA for GRD_DATA. The first match ends the search.
                        For Each Ctrl As Control In CType(e, Control).Parent.Controls
                            If "GRD_" & Ctrl.Name = CType(e, Control).Name Then
                                If TypeOf Ctrl Is ZALLAVEXTextBox Then
                                    ' A DataBox field opens dtEdit on that field, seeded with its
                                    ' date or with today's date, and nothing is sent.
                                    If CType(Ctrl, ZALLAVEXTextBox).SOLNONEXTipo() = "DataBox" Then
                                        If dtEdit Is Nothing Then CreaDtEdit()
                                        CType(Ctrl, ZALLAVEXTextBox).Focus()
                                        If Not IsDate(CType(Ctrl, ZALLAVEXTextBox).Text) Then
                                            dtEdit.Text = Date.Now.ToShortDateString()
                                        Else
                                            dtEdit.Text = CDate(CType(Ctrl, ZALLAVEXTextBox).Text).ToShortDateString()
                                        End If
                                        dtEdit.Parent = Ctrl
                                        dtEdit.ShowPopup()
                                        Exit Sub
                                    End If
                                End If
                                Exit For
                            End If
                        Next Ctrl
                    Else
                        ' The RWL control's parent must be a ZALLAVEXGrid, or the cast throws. The
                        ' check applies only when a column is focused.
                        If DirectCast(CType(CType(e, Control).Parent, ZALLAVEXGrid).oView, ColumnView).FocusedColumn IsNot Nothing Then
                            If DirectCast(DirectCast(DirectCast(CType(e, Control).Parent, ZALLAVEXGrid).oView, ColumnView).FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna() = NTSCLNField.Field_Date Then
                                If dtEdit Is Nothing Then CreaDtEdit()
                                ' dtEdit is seeded from the cell's editing value, or with today's
                                ' date when that value is not a date. The popup replaces the
                                ' server click.
                                If Not IsDate(DirectCast(CType(e, Control).Parent, ZALLAVEXGrid).oView.EditingValue) Then
                                    dtEdit.Text = Date.Now.ToShortDateString()
                                Else
                                    dtEdit.Text = CDate(DirectCast(CType(e, Control).Parent, ZALLAVEXGrid).oView.EditingValue.ToString()).ToShortDateString()
                                End If
                                dtEdit.Parent = CType(e, Control).Parent
                                ' The popup is placed at the pointer, shifted left by NN(250) in
                                ' the grid's client coordinates.
                                Dim oPoint As Point = CType(e, Control).Parent.PointToClient(Cursor.Position)
                                oPoint.X = oPoint.X - NN(250)
                                dtEdit.Location = oPoint
                                dtEdit.ShowPopup()
                                Exit Sub
                            End If
                        End If
                    End If
                    sKey = [String].Concat(fSOLNONEX.Name, "@", fSOLNONEX.nIstanceID.ToString(), "@", sName, "@CLICK")
                Else
                    sKey = [String].Concat(fSOLNONEX.Name, "@", fSOLNONEX.nIstanceID.ToString(), "@", sName, "@CLICK")
                    ' For labels, the coordinates follow @CLICK with no separator. Example: label
                    ' LBL on FRM@1, released at x and y, sends FRM@1@LBL@CLICK followed by
                    ' NN2(x)@NN2(y).
                    If e.GetType().ToString() = "SytaVan.ZALLAVEXLabel" Then sKey += NN2(m.X).ToString() & "@" & NN2(m.Y).ToString()
                End If
            End If
            sRet = InviaRicevi(sKey)
            ProcessServerMessage(sRet)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' A button pressed from the keyboard is reported like the other keyboard presses: a single
    ''' left click at (0,0), which frmMain_MouseUP sends without the hit test.
    ''' </summary>
    Private Sub ZALLAVEXButton_Click(ByVal e As Object, ByVal m As System.EventArgs)
        frmMain_MouseUP(e, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
    End Sub
    ''' <summary>
    ''' Reports a left-button press, but only for grids and labels. Labels also send the press
    ''' position.
    ''' </summary>
    Private Sub frmMain_MouseDown(ByVal e As Object, ByVal m As System.Windows.Forms.MouseEventArgs)
        Try
            If bInCreaChild Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub
            If m.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
            Dim sKey As [String] = "FRMDATA201882579"
            Dim sRet As [String] = ""
            If e.GetType().ToString() <> "SytaVan.ZALLAVEXGrid" And e.GetType().ToString() <> "SytaVan.ZALLAVEXLabel" Then Exit Sub
            Dim oFrm As NTSUIFORM = FindFormFromControl(CType(e, Control))
            sKey = [String].Concat(oFrm.Name, "@", oFrm.nIstanceID.ToString(), "@", CType(e, Control).Name, "@MOUSEDOWN")
            If e.GetType().ToString() <> "SytaVan.ZALLAVEXGrid" Then
                ' As with clicks, the label coordinates are appended straight after @MOUSEDOWN.
                ' Grids send no position.
                sKey = [String].Concat(sKey, NN2(m.X).ToString() & "@" & NN2(m.Y).ToString())
            End If
            sRet = InviaRicevi(sKey)
            ProcessServerMessage(sRet)
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Reports that a control or form gained focus, unless focus is moving into the visible frmAuto
    ''' popup or a selection in frmAuto belongs to a non-text control.
    ''' </summary>
    Private Sub frmMain_GotFocus(ByVal e As Object, ByVal m As System.EventArgs)
        Try
            ' These two calls run before any guard, so they happen even when the event is not
            ' reported.
            ChiudiMenuToolbar()
            NascondiComboGrid()
            If bInCreaChild Then Exit Sub
            If bInRipristinoFocus Then Exit Sub
            If bSospendiEventi Then Exit Sub
            If bInRebindGrid Then Exit Sub
            If e Is Nothing Then Exit Sub
            If Not frmAuto Is Nothing Then
                If frmAuto.Visible Then
                    If frmAuto.ContainsFocus Then Exit Sub
                End If
                ' A pending frmAuto selection lets focus reports through only when the popup
                ' belongs to a text box or rich text box.
                If frmAuto.bSelezionato Then
                    If (frmAuto.oParent.GetType().ToString <> "SytaVan.ZALLAVEXTextBox") AndAlso (frmAuto.oParent.GetType().ToString <> "SytaVan.ZALLAVEXRichTextBox") Then
                        Exit Sub
                    End If
                End If
            End If
            Dim sKey As [String] = "FRMDATA201882579"
            Dim sRet As [String] = ""
            ' Past the guards, frmAuto is hidden and VisualizzaSmartArt runs before the type
            ' checks. A tab control's focus still triggers both even though it is never sent.
            If Not frmAuto Is Nothing Then frmAuto.Nascondi()
            VisualizzaSmartArt(CType(e, Control))
            If e.GetType().ToString() = "SytaVan.NTSUIFORM" Then
                sKey = [String].Concat(CType(e, Control).Name, "@", CType(e, NTSUIFORM).nIstanceID.ToString(), "@", CType(e, Control).Name, "@GOTFOCUS")
            Else
                If e.GetType().ToString() = "SytaVan.ZALLAVEXTabControl" Then Exit Sub
                Dim oFrm As NTSUIFORM = FindFormFromControl(CType(e, Control))
                If oFrm Is Nothing Then Exit Sub
                ' The focused control is recorded before its report is sent.
                MemorizzaControlloFocus(e)
                sKey = [String].Concat(oFrm.Name, "@", oFrm.nIstanceID.ToString(), "@", CType(e, Control).Name, "@GOTFOCUS")
            End If
            sRet = InviaRicevi(sKey)
            ProcessServerMessage(sRet)
            ' After the server reply is processed, a combo box also runs Combo_Enter.
            If e.GetType().ToString() = "SytaVan.ZALLAVEXComboBox" Then
                Me.Combo_Enter(e, m)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' While set, frmMain_ControlStateChanged reports no size changes at all.
    ''' </summary>
    Private bSospendiSize As Boolean
    ''' <summary>
    ''' Suppresses size reports only when bInCreaChild is also set.
    ''' </summary>
    Private bInSetSize As Boolean
    ''' <summary>
    ''' Clicks on controls inside a form are dropped for 500 ms after this moment. A click 400 ms
    ''' later is dropped, while one 600 ms later is sent.
    ''' </summary>
    Private dtFineCreaChild As Date
End Class
