' Builds Windows Forms screens from a text reply made of "key=value" commands separated by "|",
' creating forms and controls, wiring their event handlers and applying properties in the order
' the commands arrive. CreaChild keeps a current control (oCtl), set by each CTRL command, and a
' current form (oFormBack), and every property command that follows acts on them, so a CTRL must
' come before the properties meant for it. Some work waits until every command has been read:
' input values, one server round trip per grid and tree view through InviaRicevi and
' ProcessServerMessage, and ResumeLayout on suspended containers. The class fields hold layout
' options shared across builds, and the Finally block restores visibility, drawing, toolbar
' arrangement and focus after both success and failure.
Partial Public Class frmMain
    Inherits NTSFORM

    ' Layout options kept across builds: split screens (bSchermoSplittato), a menu form that locks the
    ' open-screens list (bMenuBloccaLista), the back colour of "_CC" panels, and the timer that runs
    ' once a large zoom panel is shown.
    Private bSchermoSplittato As Boolean
    ''' <summary>
    ''' Read only after the command loop: together with a created form named frmMenu1 whose Text is
    ''' empty, it disables liChilds and sets bSaveState, which also keeps that form out of the
    ''' liChilds list.
    ''' </summary>
    Private bMenuBloccaLista As Boolean
    Private ColorPannelliCC As Color
    Private WithEvents TimerZoomPanel As New Timer

    ''' <summary>
    ''' Parses strRespond and builds the controls it describes, returning True on success or on a
    ''' blank reply and False once an exception reaches the Catch block. oForm is the form being
    ''' extended, or Nothing for a new screen; it is ByRef and can be replaced by the last control
    ''' in pnChild during a parent lookup, which the caller then sees. oFormCreata receives the
    ''' first FORM built when no form was passed in. bLoadVisible chooses whether all of pnChild or
    ''' only the first created control's parent is hidden while the build runs.
    ''' </summary>
    Public Function CreaChild(ByVal strRespond As String, ByRef oForm As Control, ByVal bLoadVisible As Boolean, ByRef oFormCreata As Control) As Boolean


        ' Splitting on "|" means no command value can itself contain "|". A value containing "="
        ' still works, because only the first "=" of each command is used below.
        Dim strComandi As String() = strRespond.Split("|")
        Dim chiave As String = ""
        Dim valore As String = ""
        Dim oCtl As Control = Nothing
        Dim oFormBack As Control = Nothing
        Dim i As Integer = 0
        Dim strNomeCtrl As String = ""

        ' bInCreaChild stays True for the whole build and is reset in the Finally block, which
        ' also runs on the early return for a blank reply.
        bInCreaChild = True

        ' Grids and tree views are collected so that their data is requested from the server only
        ' after every control exists; dttInputValue likewise holds INPUTVALUE commands back until
        ' the end.
        Dim lstGrid As New ArrayList
        Dim lstTreeview As New ArrayList
        Dim dttInputValue As New DataTable
        Dim oCtlPrimoFocus As Control = Nothing

        ' Holds the names of suspended containers as "name;" entries, which are resumed one by one
        ' after the loop.
        Dim sbContenitoriSospesi As New System.Text.StringBuilder

        Dim bTabFocus As Boolean = False
        Dim strUltimoCmd As String = ""
        Dim strPenultimoCmd As String = ""
        Dim strTerzultimoCmd As String = ""
        ' oCmdCC and oCmdCCForm receive "_CC" panels that the Finally block passes to
        ' DisponiComandiToolbar; oPnZoom and oPnParent hold the first panel of an extended form
        ' and the parent hidden under bLoadVisible.
        Dim oCmdCC As Control = Nothing
        Dim oCmdCCForm As Control = Nothing
        Dim oCtlFocus As Control = Nothing
        Dim oPnZoom As Control = Nothing
        Dim oPnParent As Control = Nothing
        Try
            ' Runs before the blank-reply check, so the menu toolbar closes even when there is
            ' nothing to build.
            ChiudiMenuToolbar()
            If strRespond.Trim = "" Then
                Return True
            End If
            ' Paired with ResumeDrawing in the Finally block, which runs even when an exception
            ' stops the build halfway.
            SuspendDrawing()
            If Not oForm Is Nothing Then
                ' With an existing form, that form becomes the current form, so parents named in
                ' CTRL commands are looked for inside it first.
                oFormBack = oForm
                WriteLog("CreaChild SU FORM CORRENTE OPPURE DA BUTTONMENU")
                'PRIMA NASCONDO LA VETRINA CHE PUO' ESSERE VISIBILE PER COPRIRE GLI EVENTUALI ELEMENTI NASCOSTI
                If bLoadVisible = False Then
                    ' Hides the whole pnChild area (argument Nothing) only when bLoadVisible is
                    ' False; with bLoadVisible True, only the first created control's parent is
                    ' hidden, further down.
                    pnChildNascondi(Nothing)
                End If


            Else
                WriteLog("CreaChild SU PULSANTE MENU")
            End If

            For i = 0 To strComandi.Length - 1
                ' Entries without "=" are skipped, such as an empty piece after a final "|".
                ' Example: "CTRL=LABEL;a;b" gives chiave "CTRL" and valore "LABEL;a;b". The key is
                ' trimmed, but the value is kept exactly, spaces included.
                Dim n As Integer = strComandi(i).IndexOf("=")
                If n = -1 Then Continue For
                chiave = strComandi(i).Substring(0, n).Trim
                valore = strComandi(i).Substring(n + 1)
                ' Keeps the last three raw commands for the error message. While command C runs
                ' after A and B, strUltimoCmd is C, strPenultimoCmd is B and strTerzultimoCmd is A.
                strTerzultimoCmd = strPenultimoCmd
                strPenultimoCmd = strUltimoCmd
                strUltimoCmd = strComandi(i)
                ' Each key either creates a new current control (CTRL) or acts on the current oCtl
                ' or the current form oFormBack; a property key that arrives before any CTRL has
                ' no control to act on.
                Select Case chiave
                    Case "CTRL"
                        oCtl = Nothing
                        ' The CTRL value has three ";" fields: the control type, the parent name
                        ' after a seven-character prefix, and the control name after a
                        ' five-character prefix.
                        Dim strCampiCtrl As String() = valore.Split(";")

                        ' Each case creates the control, sets type-specific defaults and attaches
                        ' the handlers that every control of that type gets, whatever ADDEVENT
                        ' commands follow; the name, parent and shared settings are applied after
                        ' this Select.
                        Select Case strCampiCtrl(0)
                            Case "FORM"
                                oCtl = New NTSUIFORM
                                ' Only the first FORM of a new screen is reported back: once
                                ' oFormBack is set, later FORM commands in the same reply become
                                ' the current form but leave oFormCreata unchanged.
                                If oForm Is Nothing And oFormBack Is Nothing Then oFormCreata = oCtl
                                oFormBack = oCtl

                                CType(oCtl, NTSUIFORM).AutoScroll = False

                                oCtl.Top = 0
                                oCtl.Left = 0

                                ' Default zoom for every new form; a later ZOOM command replaces
                                ' it.
                                CType(oCtl, NTSUIFORM).dPercZoom = 1.4D
                                AddHandler CType(oCtl, NTSUIFORM).SizeChanged, AddressOf Me.frmMain_ControlStateChanged

                                ' Click on forms, panels, labels, group boxes, tab pages, web
                                ' browsers and grids goes to the same Form_Leave handler.
                                AddHandler oCtl.Click, AddressOf Me.Form_Leave
                            Case "PANEL"
                                oCtl = New ZALLAVEXPanel
                                ' The SizeChanged handler for panels, group boxes and grids is
                                ' attached only when bSchermoSplittato is False. Forms always get it.
                                If bSchermoSplittato = False Then
                                    AddHandler oCtl.SizeChanged, AddressOf Me.frmMain_ControlStateChanged
                                End If


                                AddHandler oCtl.Click, AddressOf Me.Form_Leave

                                ' Only when extending an existing form does the first PANEL become
                                ' oPnZoom; a later SIZE for a control with the same name brings it
                                ' to the front if it is not docked. oPnZoom is cleared in the
                                ' Finally block.
                                If oForm Is Nothing = False And oPnZoom Is Nothing Then
                                    oPnZoom = oCtl
                                End If
                            Case "PANELFLOW"
                                oCtl = New ZALLAVEXPanel
                                ' Same setup as PANEL apart from bFlowLayout, and a flow panel
                                ' never becomes oPnZoom.
                                CType(oCtl, ZALLAVEXPanel).bFlowLayout = True
                                If bSchermoSplittato = False Then
                                    AddHandler oCtl.SizeChanged, AddressOf Me.frmMain_ControlStateChanged
                                End If


                                AddHandler oCtl.Click, AddressOf Me.Form_Leave
                            Case "BUTTON"
                                oCtl = New ZALLAVEXButton
                            Case "PICTUREBOX"
                                oCtl = New ZALLAVEXPictureBox
                            Case "CHECKBOX"
                                oCtl = New ZALLAVEXCheckBox
                                CType(oCtl, ZALLAVEXCheckBox).AutoSize = False
                                ImpostaIconaStdCheck(CType(oCtl, ZALLAVEXCheckBox))
                            Case "RADIOBUTTON"
                                oCtl = New ZALLAVEXRadioButton
                                CType(oCtl, ZALLAVEXRadioButton).AutoSize = False
                            ' The four editor types share one class; setType receives the type
                            ' word itself. Only MEMO wraps and scrolls vertically, while the
                            ' others keep WordWrap off even though Multiline is set.
                            Case "TEXTBOX", "NUMERIC", "DATE", "MEMO"
                                oCtl = New ZALLAVEXTextBox
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))

                                CType(oCtl, ZALLAVEXTextBox).setType(strCampiCtrl(0))

                                CType(oCtl, ZALLAVEXTextBox).Multiline = True
                                If strCampiCtrl(0) = "MEMO" Then
                                    CType(oCtl, ZALLAVEXTextBox).bMemo = True
                                    CType(oCtl, ZALLAVEXTextBox).ScrollBars = ScrollBars.Vertical
                                Else
                                    CType(oCtl, ZALLAVEXTextBox).WordWrap = False
                                End If

                            Case "RICHTEXTBOX"
                                oCtl = New ZALLAVEXRichTextBox
                                CType(oCtl, ZALLAVEXRichTextBox).BorderStyle = BorderStyle.FixedSingle
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))


                            ' Uses the same text box class as TEXTBOX but single-line; the masking
                            ' character itself comes from a later PASSWORDCHAR command.
                            Case "PASSWORD"
                                oCtl = New ZALLAVEXTextBox
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))
                                CType(oCtl, ZALLAVEXTextBox).setType(strCampiCtrl(0))
                                CType(oCtl, ZALLAVEXTextBox).Multiline = False
                                CType(oCtl, ZALLAVEXTextBox).bMemo = True
                                CType(oCtl, ZALLAVEXTextBox).ScrollBars = ScrollBars.Vertical
                            Case "LABEL"
                                oCtl = New ZALLAVEXLabel
                                CType(oCtl, ZALLAVEXLabel).AutoSize = False
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))
                                AddHandler oCtl.Click, AddressOf Me.Form_Leave
                            Case "SPLITTER"
                                oCtl = New ZALLAVEXSplitter
                            Case "GROUPBOX"
                                oCtl = New ZALLAVEXGroupBox
                                AddHandler oCtl.Click, AddressOf Me.Form_Leave
                                If bSchermoSplittato = False Then
                                    AddHandler oCtl.SizeChanged, AddressOf Me.frmMain_ControlStateChanged
                                End If

                            Case "TABCONTROL"
                                oCtl = New ZALLAVEXTabControl
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))


                            Case "COMBOBOX"
                                oCtl = New ZALLAVEXComboBox
                                oCtl.Font = New Font(oCtl.Font.Name, CSng(NN(14)))
                                CType(oCtl, ZALLAVEXComboBox).Properties.DropDownItemHeight = NN(20)

                                'AUMENTO LA LARGHEZZA DEL PULSANTE DEL COMBO
                                CType(oCtl, ZALLAVEXComboBox).Properties.Buttons(0).Width = NN(16)

                                ' Combo boxes use Combo_CaricaVoci for Click instead of the shared
                                ' Form_Leave.
                                AddHandler oCtl.Click, AddressOf Me.Combo_CaricaVoci
                            Case "LISTBOX"
                                oCtl = New ZALLAVEXListBox

                                ' Selection changes in list boxes go to SOLNONEXCombo_ItemCheck;
                                ' the entries themselves come from later ITEM commands.
                                AddHandler CType(oCtl, ZALLAVEXListBox).SelectedIndexChanged, AddressOf Me.SOLNONEXCombo_ItemCheck



                            Case "TABPAGE"
                                oCtl = New ZALLAVEXTabPage
                                AddHandler oCtl.Click, AddressOf Me.Form_Leave

                            Case "TREEVIEW"
                                oCtl = New ZALLAVEXTreeView
                                ' Above 96 DPI the image size and the indent are passed through
                                ' NN; at 96 DPI or less the tree keeps its default values.
                                If nDpi > 96 Then
                                    CType(oCtl, ZALLAVEXTreeView).ImageList.ImageSize = New Size(NN(20), NN(20))
                                    CType(oCtl, ZALLAVEXTreeView).Indent = NN(23)
                                End If
                                ' Added to lstTreeview so that its content is requested from the
                                ' server after the loop.
                                lstTreeview.Add(oCtl)
                                AddHandler CType(oCtl, ZALLAVEXTreeView).AfterSelect, AddressOf Me.TreeView_AfterSelect
                                AddHandler CType(oCtl, ZALLAVEXTreeView).NodeMouseClick, AddressOf Me.TreeView_MouseClick
                            Case "WEBBROWSER"
                                oCtl = New ZALLAVEXWebBrowser
                                AddHandler oCtl.Click, AddressOf Me.Form_Leave
                            Case "GRID"
                                oCtl = New ZALLAVEXGrid
                                ' Added to lstGrid for the BUILTONCREATION request made after all
                                ' commands are processed.
                                lstGrid.Add(oCtl)
                                If bSchermoSplittato = False Then
                                    AddHandler oCtl.SizeChanged, AddressOf Me.frmMain_ControlStateChanged
                                End If


                                ' Each grid gets its own ZALLAVEXGridView, set as MainView and
                                ' added to ViewCollection; later commands reach that same view
                                ' through oView or DefaultView.
                                CType(oCtl, ZALLAVEXGrid).oView = New ZALLAVEXGridView
                                CType(oCtl, ZALLAVEXGrid).MainView = CType(oCtl, ZALLAVEXGrid).oView
                                CType(oCtl, ZALLAVEXGrid).ViewCollection.Add(CType(oCtl, ZALLAVEXGrid).oView)

                                With CType(oCtl, ZALLAVEXGrid).oView
                                    .ActiveFilterEnabled = False
                                    .CustomizationFormBounds = New Rectangle(680, 326, 208, 170)
                                    .GridControl = CType(oCtl, ZALLAVEXGrid)
                                    .OptionsCustomization.AllowRowSizing = True
                                    .HorzScrollStep = 3
                                    .HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
                                    .OptionsNavigation.EnterMoveNextColumn = True
                                    .OptionsNavigation.UseTabKey = False
                                    .OptionsView.ColumnAutoWidth = False ' NO266
                                    .OptionsView.EnableAppearanceEvenRow = True   'NO533
                                    .OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
                                    .OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
                                    .OptionsView.ShowGroupPanel = False
                                    .OptionsCustomization.AllowColumnMoving = False
                                    .OptionsCustomization.AllowColumnResizing = True
                                    .OptionsSelection.EnableAppearanceFocusedRow = True

                                    .Appearance.FocusedRow.Options.UseBackColor = True  'NO430
                                    .Appearance.FocusedRow.BackColor = GrigliaColorRowSelected
                                    .Appearance.FocusedRow.Options.UseForeColor = True
                                    .Appearance.FocusedRow.ForeColor = Color.Black

                                    .bGridDisableExport = False
                                    ' Header row height 24 and indicator width 16 are used as
                                    ' given at 96 DPI and passed through NN above it. The
                                    ' indicator width also becomes the width of oMenuVert below.
                                    .ColumnPanelRowHeight = 24
                                    .IndicatorWidth = 16
                                    If nDpi > 96 Then
                                        .ColumnPanelRowHeight = NN(.ColumnPanelRowHeight)
                                        .IndicatorWidth = NN(.IndicatorWidth)
                                    End If

                                End With

                                '*** NO72  vista vuota x primo accesso
                                Dim bsr As New BindingSource
                                ' An empty DataTable named "temp" is bound through a
                                ' BindingSource, so the grid has a data source from the start; the
                                ' real content arrives with the BUILTONCREATION request after the
                                ' loop.
                                Dim oDTT As New DataTable("temp")
                                bsr.DataSource = oDTT
                                CType(oCtl, ZALLAVEXGrid).DataSource = bsr

                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.FocusedRowChanged, AddressOf Me.mEventGridViewFocusedRowChanged   'serve per aggiornare la variabile pNumRowPreview in Esporta della toolbar
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.FocusedColumnChanged, AddressOf Me.mEventGridViewFocusedColumnChanged
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.CellValueChanged, AddressOf Grid_CellValueChanged

                                ' MouseUp on the view is routed to GridView_MouseDown; a non-empty
                                ' NTSMENUCONTEXT later adds GridContext_MouseDown on the same
                                ' event.
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.MouseUp, AddressOf Me.GridView_MouseDown


                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.ColumnWidthChanged, AddressOf Me.GridColumnWidthChanged

                                'gestire colorazioni condizionali
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.RowCellStyle, AddressOf Me.SOLNONEXGrid_RowCellStyle

                                ' Both the custom and the standard column filter events call
                                ' GridFilter.
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.SOLNONEXColumnFilterChanged, AddressOf GridFilter
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.ColumnFilterChanged, AddressOf GridFilter

                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.SOLNONEXEndSorting, AddressOf Me.SOLNONEXGrid_ColumnSortChanged
                                AddHandler CType(oCtl, ZALLAVEXGrid).oView.SOLNONEXEndBestFitAllColumns, AddressOf Me.frmMain_Load_Eventi

                                AddHandler oCtl.Click, AddressOf Me.Form_Leave

                                ' Grids on forms not named frmMenu1 get a vertical strip,
                                ' oMenuVert, on their left edge, NN(24) from the top and the grid
                                ' height minus NN(22) twice, as wide as the indicator; anchoring
                                ' top and bottom makes it follow the grid's later height.
                                ' oFormBack must already be set here, so a GRID needs a preceding
                                ' FORM or a form passed in.
                                If oFormBack.Name <> "frmMenu1" Then
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert = New SOLNONEXGrMenuVert()

                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.nDpi = nDpi

                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Parent = oCtl
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.grvParent = CType(oCtl, ZALLAVEXGrid).oView
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Left = 0
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Top = NN(24)
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Height = CType(oCtl, ZALLAVEXGrid).Height - NN(22)
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Height -= NN(22)
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Width = CType(oCtl, ZALLAVEXGrid).oView.IndicatorWidth
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.RiposizionaControlli(NN(22))
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.BackColor = oFormBack.BackColor
                                    CType(oCtl, ZALLAVEXGrid).oMenuVert.BorderStyle = BorderStyle.None
                                End If
                                'FINE NO214

                                If oFormBack.Name = "frmMenu" Then


                                    ' Only grids on frmMenu accept drops; their DragDrop goes to
                                    ' Form_DragEnter and their DragEnter to Form_DragOver.
                                    AddHandler oCtl.DragDrop, AddressOf Form_DragEnter
                                    AddHandler oCtl.DragEnter, AddressOf Form_DragOver
                                    oCtl.AllowDrop = True
                                End If

                            ' An unknown type is reported and replaced by a plain panel, so the
                            ' name, parent and property commands that follow still have a control
                            ' to act on.
                            Case Else
                                MessageBox.Show(Me, "NO IMPLEMENTATO " & strCampiCtrl(0) & " CONTATTARE FABRIKAM.", TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                oCtl = New ZALLAVEXPanel

                        End Select
                        ' Example: a name field made of five prefix characters followed by
                        ' "txtCode" gives the name "txtCode". strNomeCtrl appears in the Catch
                        ' message if the build fails; a name field shorter than five characters
                        ' throws there.
                        strNomeCtrl = strCampiCtrl(2).Substring(5)
                        oCtl.Name = strCampiCtrl(2).Substring(5)
                        ' lbCaption is recognised by name and cast to Label, so a control with
                        ' that name must derive from Label.
                        If oCtl.Name = "lbCaption" Then
                            SettaColoreLbCaption(oCtl)
                            CType(oCtl, Label).TextAlign = ContentAlignment.MiddleLeft
                        End If
                        ' Name suffixes set defaults: "_CC" takes ColorPannelliCC as its back
                        ' colour, while "_DesLook" and "_Abi" leave the tab order.
                        If oCtl.Name.EndsWith("_CC") Then
                            oCtl.BackColor = ColorPannelliCC
                        End If
                        If oCtl.Name.EndsWith("_DesLook") Then
                            oCtl.TabStop = False
                        End If
                        If oCtl.Name.EndsWith("_Abi") Then
                            oCtl.TabStop = False
                        End If
                        ' A text box named frmTipoDocumento leaves the tab order and sends every
                        ' text change to ctrlTextBoxOmniBox.
                        If oCtl.Name = "frmTipoDocumento" Then
                            If oCtl.GetType.ToString = "SytaVan.ZALLAVEXTextBox" Then
                                oCtl.TabStop = False
                                AddHandler oCtl.TextChanged, AddressOf ctrlTextBoxOmniBox
                            End If
                        End If

                        ' The view name starts the name field at its eighth character, dropping
                        ' the first two characters of the control name: a grid named "grArticoli"
                        ' gets the view "grvArticoli".
                        If oCtl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                            'RINOMINARE LA default view ALL'INTERNO DEL RELATIVO GRID
                            CType(oCtl, ZALLAVEXGrid).oView.Name = "grv" & strCampiCtrl(2).Substring(7)
                        End If


                        'SEZIONE CHE GESTISCE GLI SPLITTER
                        'i contenitori vengono sospesi e messi in elenco
                        'alla fine si esegue il resume layout su ogni contenitore
                        'recuperato dall'elenco.
                        '==========================================================================
                        If oCtl.GetType.ToString = "SytaVan.ZALLAVEXPanel" Or oCtl.GetType.ToString = "SytaVan.ZALLAVEXSplitter" Or oCtl.GetType.ToString = "SytaVan.ZALLAVEXGroupBox" Or oCtl.GetType.ToString = "SytaVan.ZALLAVEXTabControl" Or oCtl.GetType.ToString = "SytaVan.ZALLAVEXTabPage" Then

                            'aggiungere alla lista con il ; e alla fine anche il resume layout
                            sbContenitoriSospesi.Append(oCtl.Name & ";")
                            ' The type checks compare full type names, so only these exact classes
                            ' are suspended. Each one is looked up again by name after the loop,
                            ' which resumes the first control found with that name.
                            oCtl.SuspendLayout()
                        End If
                        ' An empty parent field means a top-level form placed directly in pnChild.
                        ' Every NTSUIFORM already there is handed to ZorderAddChild and removed,
                        ' walking backwards so RemoveAt does not shift indexes still to be
                        ' visited; when the new control is frmVetrina, the existing forms stay in
                        ' place.
                        If strCampiCtrl(1).Substring(7).Trim = "" Then
                            For n = pnChild.Controls.Count - 1 To 0 Step -1
                                If pnChild.Controls(n).GetType.ToString = "SytaVan.NTSUIFORM" Then
                                    'la vetrina resta nel pannello, gli altri form passano nello zorder
                                    If oCtl.Name = "frmVetrina" Then
                                        Continue For
                                    Else
                                        pnChildNascondi(Nothing)
                                        ZorderAddChild(CType(pnChild.Controls(n), NTSUIFORM))
                                        pnChild.Controls.RemoveAt(n)
                                    End If
                                End If

                            Next
                            'SE SI STA CREANDO LA VETRINA DISABILITO I FORM PRESENTI
                            If oCtl.Name = "frmVetrina" Then
                                ' The cast expects pnChild to hold only NTSUIFORM controls; they
                                ' are disabled before frmVetrina itself is parented into pnChild.
                                For Each oCTLForm As Control In pnChild.Controls
                                    CType(oCTLForm, NTSUIFORM).Enabled = False
                                Next
                            End If


                            ' Setting Parent adds the control to pnChild's Controls after the
                            ' moves above.
                            oCtl.Parent = pnChild
                        Else
                            ' Parent lookup order: the current form itself by name, then a
                            ' recursive search inside it, then the form passed in as oForm, or,
                            ' when none was passed, the last control in pnChild, checked both by
                            ' its own name and recursively.
                            If oFormBack.Name = strCampiCtrl(1).Substring(7).Trim Then
                                oCtl.Parent = oFormBack
                            Else
                                Dim oCtlsF As Control() = oFormBack.Controls.Find(strCampiCtrl(1).Substring(7).Trim, True)
                                If oCtlsF.Length = 0 Then
                                    If Not oForm Is Nothing Then
                                        If oForm.Name = strCampiCtrl(1).Substring(7).Trim Then
                                            oCtl.Parent = oForm
                                        Else
                                            oCtlsF = oForm.Controls.Find(strCampiCtrl(1).Substring(7).Trim, True)
                                        End If
                                    Else
                                        If pnChild.Controls.Count > 0 Then
                                            ' The ByRef oForm now refers to that control for the
                                            ' rest of the call and for the caller, so the final
                                            ' layout branch and the Finally log treat the build as
                                            ' one on an existing form.
                                            oForm = pnChild.Controls.Item(pnChild.Controls.Count - 1)
                                        End If
                                        If oForm.Name = strCampiCtrl(1).Substring(7).Trim Then
                                            oCtl.Parent = oForm
                                        Else
                                            'cerco se esiste solo nell'ultimo form creato
                                            oCtlsF = oForm.Controls.Find(strCampiCtrl(1).Substring(7).Trim, True)
                                        End If

                                    End If
                                End If
                                ' When no match was found, oCtlsF is empty and indexing it throws,
                                ' so the Catch message reports this control as the one that
                                ' failed.
                                If oCtl.Parent Is Nothing Then
                                    oCtl.Parent = oCtlsF(0)
                                End If
                                ' bTabFocus later docks the passed-in form to fill, once any
                                ' control has been placed inside a "_CC" panel.
                                If oCtl.Parent.Name.EndsWith("_CC") Then
                                    bTabFocus = True
                                    'SE IL PARENT E UN PANNELLO CC ALLORA IMPEDISCO IL TAB 
                                    'AL PANNELLO 
                                    oCtl.TabStop = False
                                End If
                                'se stiamo aggiungendo una tabPage bisogna
                                'aggiungerla al tabcontrol 
                                'per tenere aggiornato il selectedpageindex di riferimento
                                If oCtl.GetType.ToString = "SytaVan.ZALLAVEXTabPage" Then
                                    ' The parent must be a ZALLAVEXTabControl. The page whose name
                                    ' equals strPageFocusedstartup, or contains it after "_", is
                                    ' selected and its index is stored in nLastPage; with "Dati",
                                    ' both "Dati" and "tpg_Dati" match.
                                    CType(oCtl.Parent, ZALLAVEXTabControl).TabPages.Add(CType(oCtl, ZALLAVEXTabPage))
                                    If oCtl.Name = CType(oCtl.Parent, ZALLAVEXTabControl).strPageFocusedstartup Or oCtl.Name.Contains("_" & CType(oCtl.Parent, ZALLAVEXTabControl).strPageFocusedstartup) Then
                                        CType(oCtl.Parent, ZALLAVEXTabControl).SelectedTabPage = CType(oCtl, ZALLAVEXTabPage)
                                        CType(oCtl.Parent, ZALLAVEXTabControl).nLastPage = CType(oCtl.Parent, ZALLAVEXTabControl).SelectedTabPageIndex
                                    End If

                                End If
                            End If

                        End If
                        ' With bLoadVisible, only the parent of the first created control is
                        ' hidden, and that same parent is shown again in the Finally block.
                        If bLoadVisible = True And oPnParent Is Nothing Then
                            oPnParent = oCtl.Parent
                            pnChildNascondi(oPnParent)
                        End If

                    Case "FORMNISTANCEID"
                        ' The value string is assigned as it is, relying on implicit conversion to
                        ' the type of nIstanceID; the id later goes into liChilds entries and
                        ' server requests.
                        CType(oFormBack, NTSUIFORM).nIstanceID = valore
                    Case "MODALE"
                        CType(oFormBack, NTSUIFORM).bModal = CBool(valore)

                        ' The menu and the disconnect button are disabled for a modal form;
                        ' nothing in this method enables them again.
                        If CBool(valore) = True Then
                            pnMenu.Enabled = False
                            cmdDisconnetti.Enabled = False

                        End If
                    Case "ZOOM"
                        CType(oFormBack, NTSUIFORM).dPercZoom = CDec(valore)
                    Case "TEXT"
                        SetText(oCtl, valore)
                    ' Only the value "STD" produces the "*" mask.
                    Case "PASSWORDCHAR"
                        CType(oCtl, ZALLAVEXTextBox).PasswordChar = CChar(IIf(valore = "STD", "*", ""))
                    Case "TABINDEX"
                        ' oCtlPrimoFocus keeps the tab-stop, enabled control with the lowest TabIndex seen
                        ' so far, and it gets focus at the end. TabStop and Enabled are read when
                        ' TABINDEX arrives, so TABSTOP or ENABLED commands sent after it are not
                        ' taken into account.
                        oCtl.TabIndex = valore
                        If oCtl.TabStop = True And oCtl.Enabled = True Then
                            If oCtlPrimoFocus Is Nothing = True Then
                                oCtlPrimoFocus = oCtl
                            Else
                                If oCtlPrimoFocus.TabIndex > oCtl.TabIndex Then
                                    oCtlPrimoFocus = oCtl
                                End If
                            End If

                        End If
                    ' A "_DesLook" control stays out of the tab order whatever the value says, as
                    ' set when the control was named.
                    Case "TABSTOP"

                        'NO262
                        If oCtl.Name.EndsWith("_DesLook") Then
                            oCtl.TabStop = False
                        Else
                            oCtl.TabStop = CBool(valore)
                        End If


                    Case "ENABLED"
                        SetEnable(oCtl, CBool(valore))
                    Case "VISIBLE"
                        SetVisible(oCtl, valore)
                    Case "LOCATION"
                        ' A LOCATION for a control named like the current form is ignored, so the
                        ' form keeps the position it gets elsewhere.
                        If oCtl.Name <> oFormBack.Name Then
                            SetLocation(oCtl, valore)
                        End If
                    Case "SIZE"
                        ' bInSetSize is True exactly while SetSize runs.
                        Me.bInSetSize = True
                        SetSize(oCtl, valore)
                        Me.bInSetSize = False
                        ' After resizing, the panel held in oPnZoom is brought to the front if
                        ' this SIZE was for it and it is not docked.
                        If oPnZoom Is Nothing = False Then
                            If oPnZoom.Name = oCtl.Name And oPnZoom.Dock = DockStyle.None Then
                                oPnZoom.BringToFront()
                            End If
                        End If
                    Case "AUTOSIZE"
                        SetAutoSize(oCtl, valore)
                    Case "AUTOSCROLL"
                        ' The cast to ZALLAVEXPanel limits AUTOSCROLL to panels.
                        CType(oCtl, ZALLAVEXPanel).AutoScroll = CBool(valore)
                    Case "ANCHOR"
                        oCtl.Anchor = CType(valore, System.Windows.Forms.AnchorStyles)

                    Case "DOCK"
                        Dim OSizeTMP = oCtl.Size
                        oCtl.Dock = valore
                        oCtl.Size = OSizeTMP
                    Case "FONTNAME"
                        ' The value is used as a font size through NNFont, and the family is kept.
                        ' Grids change the row font of their view, tab pages change the header
                        ' font of their whole tab control, and lbCaption always gets size 12
                        ' whatever the value.
                        If oCtl.GetType.ToString = "SytaVan.ZALLAVEXGrid" Then
                            CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).Appearance.Row.Font = New Font(CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).Appearance.Row.Font.Name, NNFont(valore))
                        ElseIf oCtl.GetType.ToString = "SytaVan.ZALLAVEXTabPage" Then

                            CType(oCtl, ZALLAVEXTabPage).TabControl.AppearancePage.Header.Font = New Font(CType(oCtl, ZALLAVEXTabPage).TabControl.AppearancePage.Header.Font.Name, NNFont(valore))

                        ElseIf oCtl.Name = "lbCaption" Then
                            oCtl.Font = New Font(oCtl.Font.Name, 12)


                        Else
                            oCtl.Font = New Font(oCtl.Font.Name, NNFont(valore), oCtl.Font.Style)

                        End If

                    Case "FONTFAMILY"
                        ' Only the family changes; size and style are kept.
                        oCtl.Font = New Font(valore, oCtl.Font.Size, oCtl.Font.Style)

                    Case "FONTBOLD"
                        ' The value is not read: any FONTBOLD sets the style to Bold alone,
                        ' dropping italic or underline set earlier.
                        oCtl.Font = New Font(oCtl.Font.Name, oCtl.Font.Size, FontStyle.Bold)
                    Case "BACKCOLOR"
                        setBackColor(oCtl, valore)
                    Case "FORECOLOR"
                        setForeColor(oCtl, valore)
                    Case "INPUTVALUE"
                        'valori da applicare al termine della creazione
                        If dttInputValue.Columns.Count = 0 Then
                            dttInputValue.Columns.Add("INPUTVALUE", GetType(String))
                            dttInputValue.Columns.Add("CTL", GetType(Object))
                        End If
                        ' Each row pairs the raw value with the control reference, and the two
                        ' columns are created on first use; after the loop the value is applied
                        ' through SetImage with False on the form found from that control.
                        dttInputValue.Rows.Add(New Object() {valore, oCtl})
                    Case "IMAGE"
                        ' IMAGE and ALIGN call SetImage with True, and IMAGEZOOM and IMAGEALIGN
                        ' with False, each on the current form and control.
                        SetImage(CType(oFormBack, NTSUIFORM), oCtl, valore, True)
                    Case "IMAGEZOOM"
                        SetImage(CType(oFormBack, NTSUIFORM), oCtl, valore, False)
                    Case "ALIGN"
                        SetImage(CType(oFormBack, NTSUIFORM), oCtl, valore, True)
                    Case "IMAGEALIGN"

                        SetImage(CType(oFormBack, NTSUIFORM), oCtl, valore, False)
                    Case "BORDER"
                        ' The value is ignored; BORDER always turns the label border on.
                        CType(oCtl, ZALLAVEXLabel).ShowBorder(True)
                    Case "BUTTONSTYLE"

                        If CBool(valore) = True Then
                            CType(oCtl, ZALLAVEXButton).ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
                        Else
                            CType(oCtl, ZALLAVEXButton).ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
                        End If
                    Case "SELECTIONMODE"
                        ' The value is converted to an integer, so it carries the numeric
                        ' SelectionMode.
                        CType(oCtl, ZALLAVEXListBox).SelectionMode = CInt(valore)
                    Case "ITEM"
                        ' Each item also resets the list font to size 9. A trailing "#" marks a
                        ' selected entry and is stripped: "Alpha#" adds "Alpha" and selects it,
                        ' while "Beta" adds "Beta" unselected.
                        oCtl.Font = New Font(oCtl.Font.Name, 9)
                        If valore.EndsWith("#") = True Then
                            'IL CARATTERE FINALE '#' INDICA L'ELEMENTO SELEZIONATO
                            CType(oCtl, ZALLAVEXListBox).Items.Add(valore.Substring(0, valore.Length - 1))
                            CType(oCtl, ZALLAVEXListBox).SetSelected(CType(oCtl, ZALLAVEXListBox).Items.Count - 1, True)
                        Else
                            CType(oCtl, ZALLAVEXListBox).Items.Add(valore)
                            CType(oCtl, ZALLAVEXListBox).SetSelected(CType(oCtl, ZALLAVEXListBox).Items.Count - 1, False)
                        End If
                    Case "IMAGEINDEX"
                        CType(oCtl, ZALLAVEXTreeView).ImageIndex = valore
                    Case "SELECTEDIMAGEINDEX"
                        CType(oCtl, ZALLAVEXTreeView).SelectedImageIndex = valore
                    Case "NTSMENUCONTEXT"
                        ' The context menu name is stored trimmed; only a non-empty name attaches
                        ' GridContext_MouseDown to the view's MouseUp, next to GridView_MouseDown
                        ' attached when the grid was created.
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).SOLNONEXMenuContext = valore.Trim
                        If valore.Trim <> "" Then
                            AddHandler CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).MouseUp, AddressOf Me.GridContext_MouseDown
                        End If
                    Case "DATETIME"
                        CType(oCtl, ZALLAVEXTextBox).TipoDatetime = valore

                    Case "SMARTART"
                        ' Colour prefixes map Blue to 0, Red to 1, Yellow to 2 and Green to 3;
                        ' without a match the property keeps its prior value. The parts "NEW=N",
                        ' "OPEN=N", "RECENT=N" and "MENU=N" each switch one option off and can
                        ' appear anywhere in the value.
                        If valore.StartsWith("Blue") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt = 0
                        End If
                        If valore.StartsWith("Red") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt = 1
                        End If
                        If valore.StartsWith("Yellow") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt = 2
                        End If
                        If valore.StartsWith("Green") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt = 3
                        End If

                        If valore.Contains("NEW=N") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt_New = False
                        End If
                        If valore.Contains("OPEN=N") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt_Open = False
                        End If
                        If valore.Contains("RECENT=N") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt_Recent = False
                        End If
                        If valore.Contains("MENU=N") Then
                            CType(oCtl, ZALLAVEXTextBox).SOLNONEXSmartArt_Menu = False
                        End If
                        'creare il pulsante zoom a destra del control
                        CType(oCtl, ZALLAVEXTextBox).oCmdZoom = New ZALLAVEXButton
                        ' The "..." button is built from the text box's current geometry, so SIZE,
                        ' LOCATION, ANCHOR and the CTRL parent must come before SMARTART. Example:
                        ' if NN(20) returns 20, a box at Left 100 and Width 200 shrinks to 180 and
                        ' the button sits at Left 280 with Width 20, filling the freed space.
                        With CType(oCtl, ZALLAVEXTextBox).oCmdZoom
                            .Name = "cmdZoom_" & oCtl.Name
                            .Text = "..."
                            .Height = oCtl.Height
                            oCtl.Width -= NN(20)
                            .Width = NN(20)
                            .Top = oCtl.Top
                            .Left = oCtl.Left + oCtl.Width
                            .Parent = oCtl.Parent
                            .TabStop = False
                            ' The button is visible only when IsControlExpanded returns True for
                            ' the text box; its clicks reach frmMain_MouseUP through MouseUp.
                            .Visible = IsControlExpanded(oCtl)
                            .Anchor = oCtl.Anchor

                            AddHandler .MouseUp, AddressOf frmMain_MouseUP


                        End With
                    Case "PICT"
                        ' Marks the picture box as editable and sends its Leave event to
                        ' Controllo_LostFocus.
                        CType(oCtl, ZALLAVEXPictureBox).SOLNONEXEdit = True
                        AddHandler oCtl.Leave, AddressOf Controllo_LostFocus
                    Case "PICTSIZEMODE"
                        CType(oCtl, ZALLAVEXPictureBox).Properties.SizeMode = valore
                    Case "SUBMENU"
                        ' Any control that is not a picture box is cast to ZALLAVEXButton here.
                        If TypeOf oCtl Is ZALLAVEXPictureBox Then
                            CType(oCtl, ZALLAVEXPictureBox).bSubmenu = True
                        Else
                            CType(oCtl, ZALLAVEXButton).bSubmenu = True
                        End If

                    Case "TOOLTIP"
                        If valore.Trim <> "" Then
                            ' A separate ToolTip for each control, disposed together with it; a
                            ' blank value creates none.
                            Dim oToolTip As New ToolTip
                            oToolTip.SetToolTip(oCtl, valore)
                            AddHandler oCtl.Disposed, Sub() oToolTip.Dispose()
                        End If
                    Case "NTSD"
                        'impostazione della scorciatoia da tastiera
                        Dim valori As String() = valore.Split("+")
                        CType(oFormBack, NTSUIFORM).dttShortCuts.Rows.Add(CType(oFormBack, NTSUIFORM).dttShortCuts.NewRow)
                        Dim dw As DataRow = CType(oFormBack, NTSUIFORM).dttShortCuts.Rows(CType(oFormBack, NTSUIFORM).dttShortCuts.Rows.Count - 1)
                        dw("CTL") = False
                        dw("ALT") = False
                        dw("SHIFT") = False
                        dw("CODICE") = ""
                        dw("TESTO") = valori(0)

                        For n = 1 To valori.Length - 1
                            Select Case valori(n)
                                Case "CTRL"
                                    dw("CTL") = True
                                Case "SHIFT"
                                    dw("SHIFT") = True
                                Case "ALT"
                                    dw("ALT") = True
                                Case Else
                                    dw("CODICE") = valori(n)
                            End Select

                        Next

                    Case "SIZEMEMO"
                        ' Both MaxLength and nMaxLen receive the value; any control that is not a
                        ' rich text box is cast to ZALLAVEXTextBox.
                        If TypeOf oCtl Is ZALLAVEXRichTextBox Then
                            CType(oCtl, ZALLAVEXRichTextBox).MaxLength = CInt(valore)
                            CType(oCtl, ZALLAVEXRichTextBox).nMaxLen = CInt(valore)
                        Else
                            CType(oCtl, ZALLAVEXTextBox).MaxLength = CInt(valore)
                            CType(oCtl, ZALLAVEXTextBox).nMaxLen = CInt(valore)
                        End If
                    Case "SELECTEDINDEX"
                        SetSelectedIndex(oCtl, valore)
                    Case "CHECKED"
                        SetChecked(oCtl, valore)
                    Case "WEBNAVIGATE"
                        WebNavigate(oCtl, valore)
                    Case "WEBDOCUMENT"
                        WebDocText(oCtl, valore)
                    Case "GRIDEXPORT"
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).bGridDisableExport = CBool(valore)

                    Case "GRIDSHOWINDICATOR"
                        ' Hiding the indicator also hides oMenuVert, which is as wide as the
                        ' indicator; grids on frmMenu1 have no oMenuVert.
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).OptionsView.ShowIndicator = CBool(valore)
                        'NO214
                        If CType(oCtl, ZALLAVEXGrid).oMenuVert IsNot Nothing Then CType(oCtl, ZALLAVEXGrid).oMenuVert.Visible = CBool(valore)

                    Case "GRIDSHOWCOLUMNHEADER"
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).OptionsView.ShowColumnHeaders = CBool(valore)
                    Case "GRIDSHOWVERTLINES"
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).OptionsView.ShowVertLines = CBool(valore)
                    Case "GRIDSHOWHORZLINES"
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).OptionsView.ShowHorzLines = CBool(valore)

                    Case "FORCESHOWGRPNAVBAR"
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).SOLNONEXForceShowGroupPanel = CInt(valore)

                    Case "GRIDGROUPCOLUMNS"
                        ' A ";" list of column names in which blank and unknown names are skipped;
                        ' the groups are expanded after the server has answered the grid's
                        ' creation request.
                        For Each strCol As String In valore.Split(";")
                            If strCol.Trim <> "" Then
                                If CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).Columns(strCol) IsNot Nothing Then
                                    CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).Columns(strCol).Group()
                                End If
                            End If
                        Next

                    Case "ROWHEIGHT"
                        ' Heights below 30 are raised to 30, and above 96 DPI to NN(30) when still
                        ' below it. Example: "22" becomes "30" at 96 DPI. The result is stored in
                        ' both RowHeight and nRowHeight.
                        If CInt(valore) < 30 Then
                            valore = "30"
                        End If
                        If nDpi > 96 Then
                            If CInt(valore) < NN(30) Then
                                valore = NN(30).ToString
                            End If
                        End If
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).RowHeight = CInt(valore)
                        CType(CType(oCtl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).nRowHeight = CInt(valore)


                    Case "GRIDALLOWINSERT"

                        ' Allowing inserts turns column sorting and filtering off, and forbidding
                        ' them turns it back on, so GRIDALLOWINSERT and GRIDENABLEFILTER override
                        ' each other by the order they arrive in.
                        If CBool(valore) = True Then
                            CType(oCtl, ZALLAVEXGrid).oView.bAllowInsert = True
                            CType(oCtl, ZALLAVEXGrid).oView.DisableColumnSortFilter()
                        Else
                            CType(oCtl, ZALLAVEXGrid).oView.bAllowInsert = False
                            CType(oCtl, ZALLAVEXGrid).oView.EnableColumnSortFilter()
                        End If
                    Case "GRIDCOLUMNS"
                        SetGridColumns(oCtl, valore)

                    Case "SETFOCUS"
                        ' Skipped when the first control in pnChild has this name. A name that is
                        ' not found is ignored. The control found is kept in oCtlFocus and focused
                        ' again in the Finally block, ahead of oCtlPrimoFocus.
                        If pnChild.Controls.Count > 0 Then
                            If pnChild.Controls(0).Name <> valore Then
                                Try
                                    oCtlFocus = CType(oFormBack, NTSUIFORM).Controls.Find(valore, True)(0)
                                    ' A tab page is selected in its tab control instead of
                                    ' focused; it is still focused again at the end like any other
                                    ' SETFOCUS target.
                                    If oCtlFocus.GetType.ToString.Contains("SytaVan.ZALLAVEXTabPage") Then
                                        CType(oCtlFocus, ZALLAVEXTabPage).TabControl.SelectedTabPage = CType(oCtlFocus, ZALLAVEXTabPage)
                                    Else
                                        oCtlFocus.Focus()
                                    End If


                                Catch ex As Exception

                                End Try
                            End If
                        End If


                    Case "GRIDENABLEFILTER"
                        If CBool(valore) = True Then
                            ' Here EnableColumnSortFilter is called with True, while
                            ' GRIDALLOWINSERT calls it without an argument.
                            CType(oCtl, ZALLAVEXGrid).oView.EnableColumnSortFilter(True)
                        Else
                            CType(oCtl, ZALLAVEXGrid).oView.DisableColumnSortFilter()
                        End If
                    Case "GROUPBOXCAPTION"
                        CType(oCtl, ZALLAVEXGroupBox).ShowCaption = CBool(valore)

                    Case "SETTOPCONTROL"
                        If valore.Trim <> "" Then
                            ' SETTOPCONTROL replaces the focus candidate directly, but a later
                            ' TABINDEX on an enabled tab-stop control with a lower TabIndex can
                            ' still take its place, and a SETFOCUS target takes precedence over
                            ' both.
                            Dim octlSetFocus As Control() = CType(oFormBack, NTSUIFORM).Controls.Find(valore, True)
                            If octlSetFocus.Length > 0 Then
                                oCtlPrimoFocus = octlSetFocus(0)
                            End If
                        End If
                    Case "PNSYNCSCROLLV"
                        CType(oCtl, ZALLAVEXPanel).SOLNONEXPanelLeftSyncScrollV = valore
                    Case "PNSYNCSCROLLH"
                        CType(oCtl, ZALLAVEXPanel).SOLNONEXPanelTopSyncScrollH = valore
                    Case "WORDWRAP"
                        ' Only check boxes and radio buttons wrap, other types ignore WORDWRAP,
                        ' and the value itself is not read.
                        If oCtl.GetType.ToString = "SytaVan.ZALLAVEXCheckBox" Then
                            CType(oCtl, ZALLAVEXCheckBox).Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap

                        End If
                        If oCtl.GetType.ToString = "SytaVan.ZALLAVEXRadioButton" Then
                            CType(oCtl, ZALLAVEXRadioButton).Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                        End If
                    Case "ADDEVENT"
                        Select Case valore
                            Case "CLICK"
                                ' The bSubmenu flag is read at this moment, so SUBMENU must come
                                ' before ADDEVENT=CLICK; otherwise the plain handler frmMain_MouseUP is
                                ' attached. Clicks are wired through MouseUp, not Click.
                                If oCtl.GetType.ToString = "SytaVan.ZALLAVEXButton" AndAlso CType(oCtl, ZALLAVEXButton).bSubmenu Then
                                    AddHandler oCtl.MouseUp, AddressOf Me.Controllo_MouseClick
                                ElseIf oCtl.GetType.ToString = "SytaVan.ZALLAVEXPictureBox" AndAlso CType(oCtl, ZALLAVEXPictureBox).bSubmenu Then
                                    AddHandler oCtl.MouseUp, AddressOf Me.Controllo_MouseClick
                                Else
                                    AddHandler oCtl.MouseUp, AddressOf Me.frmMain_MouseUP
                                End If
                            ' Double clicks go to frmMain_MouseDown through MouseDoubleClick.
                            Case "DBLCLICK"
                                AddHandler oCtl.MouseDoubleClick, AddressOf Me.frmMain_MouseDown
                            Case "ENTER"    'controllo insert-update_x tiporecord tbNDoc
                                ' Enter is wired only when ControlUI returns True for the
                                ' control.
                                If ControlUI(oCtl) = True Then
                                    AddHandler oCtl.Enter, AddressOf Me.frmMain_GotFocus
                                End If
                            Case "LEAVE"
                                ' LEAVE wires two handlers: Leave to Controllo_LostFocus and
                                ' TextChanged to mEventTextBoxEnter.
                                AddHandler oCtl.Leave, AddressOf Me.Controllo_LostFocus
                                AddHandler oCtl.TextChanged, AddressOf Me.mEventTextBoxEnter
                            Case "VALUECHANGED"
                                ' A tab control reports page changes to the same handler as combo
                                ' boxes; any other type is cast to ZALLAVEXComboBox.
                                If oCtl.GetType.ToString = "SytaVan.ZALLAVEXTabControl" Then
                                    AddHandler CType(oCtl, ZALLAVEXTabControl).SelectedPageChanged, AddressOf Me.Combo_SelectedIndexChanged
                                Else
                                    AddHandler CType(oCtl, ZALLAVEXComboBox).SelectedIndexChanged, AddressOf Me.Combo_SelectedIndexChanged
                                End If


                            Case "CHECKEDCHANGED"
                                ' Check boxes and radio buttons share Check_CheckedChanged; any
                                ' type that is not a check box is cast to ZALLAVEXRadioButton.
                                If oCtl.GetType.ToString = "SytaVan.ZALLAVEXCheckBox" Then
                                    AddHandler CType(oCtl, ZALLAVEXCheckBox).CheckedChanged, AddressOf Check_CheckedChanged
                                Else
                                    AddHandler CType(oCtl, ZALLAVEXRadioButton).CheckedChanged, AddressOf Check_CheckedChanged
                                End If
                        End Select

                End Select

            Next
            'SEZIONE CHE SISTEMA IL PANNELLO DESCRIZIONE LOOKUP
            'IN TESTA AL FORM E SISTEMA ANCHE LE BARRE Totali e NAVIGAZIONE IN BASSO
            If Not oFormCreata Is Nothing Then
                ' Runs only when a new form was created and none was passed in. Controls("_CC")
                ' looks only at direct children and yields Nothing when absent; when present,
                ' lbCaption must exist too, because its Text is set to strChildText.
                Dim oPnlLook As ZALLAVEXPanel = CType(oFormCreata.Controls("_CC"), ZALLAVEXPanel)
                ' frmMenu1 with empty text while bMenuBloccaLista is set disables liChilds. It also sets
                ' bSaveState, which keeps it out of liChilds below.
                If oFormCreata.Name = "frmMenu1" And oFormCreata.Text = "" And bMenuBloccaLista = True Then
                    liChilds.Enabled = False
                    bSaveState = True
                End If
                If Not oPnlLook Is Nothing Then
                    oFormCreata.Controls("lbCaption").Text = CType(oFormCreata, NTSUIFORM).strChildText
                End If
                ' frmVetrina gets a fixed layout: pnLook docked at the top and sized to its label,
                ' the navigation bar and bottom panels stacked under it, and the form centred in
                ' the main window. It expects pnLook, lbLook, spl, tbNavigate, pnTotal,
                ' pnRiepilogo1, Panel2 and Panel3 to exist.
                If oFormCreata.Name = "frmVetrina" Then
                    If bSchermoSplittato = True Then
                        oFormCreata.Controls("lbCaption").Dock = DockStyle.Top
                    End If


                    CType(oFormCreata.Controls("pnLook"), ZALLAVEXPanel).AutoScroll = True
                    CType(oFormCreata.Controls("pnLook").Controls("lbLook"), ZALLAVEXLabel).AutoSize = True
                    oFormCreata.Controls("pnLook").Dock = DockStyle.Top


                    ' When pnComandi exists, it moves into a new left-docked strip named
                    ' pnToolbarTRS, NN(40) wide, at the strip's top-left corner with an NN(40)
                    ' square size.
                    If oFormCreata.Controls("pnComandi") Is Nothing = False Then
                        'SPOSTA IL PANNELLO IN UNA BARRA A SINISTRA
                        Dim PnToolbar As New ZALLAVEXPanel
                        PnToolbar.Name = "pnToolbarTRS"
                        PnToolbar.Parent = oFormCreata.Controls("pnLook").Parent


                        PnToolbar.Dock = DockStyle.Left
                        PnToolbar.BringToFront()
                        PnToolbar.Width = NN(40)


                        oFormCreata.Controls("pnComandi").Top = 0
                        oFormCreata.Controls("pnComandi").Left = 0
                        oFormCreata.Controls("pnComandi").Size = New System.Drawing.Size(NN(40), NN(40))
                        oFormCreata.Controls("pnComandi").Parent = PnToolbar

                        oFormCreata.Controls("pnLook").BringToFront()
                    End If


                    oFormCreata.Controls("pnLook").Controls("lbLook").Dock = DockStyle.Fill
                    oFormCreata.Controls("pnLook").Controls("lbLook").Dock = DockStyle.Top
                    oFormCreata.Controls("pnLook").Controls("lbLook").Font = New Font(oFormCreata.Controls("pnLook").Controls("lbLook").Font.Name, 10)
                    ' pnLook takes the label's preferred size after the label is docked to the
                    ' top, then is capped at NN(600) wide and NN(309) high.
                    oFormCreata.Controls("pnLook").Size = CType(oFormCreata.Controls("pnLook").Controls("lbLook"), ZALLAVEXLabel).PreferredSize

                    If oFormCreata.Controls("pnLook").Width > NN(600) Then oFormCreata.Controls("pnLook").Width = NN(600)
                    If oFormCreata.Controls("pnLook").Height > NN(309) Then oFormCreata.Controls("pnLook").Height = NN(309)
                    oFormCreata.Controls("spl").Visible = False


                    ' n is the vertical offset under pnLook. Example, if NN returns its argument:
                    ' pnLook 100 high with a visible tbNavigate puts the bar at Top 130 and makes
                    ' n 30 + 120 = 150, so the bottom panels start at 250; with tbNavigate hidden,
                    ' n stays 30 and they start at 130.
                    Dim n As Integer = NN(30)
                    If oFormCreata.Controls("tbNavigate").Visible = True Then
                        oFormCreata.Controls("tbNavigate").Top = oFormCreata.Controls("pnLook").Height + n
                        oFormCreata.Controls("tbNavigate").Height -= NN(10)
                        n = n + (oFormCreata.Controls("pnLook").Height + NN(20))
                        ' When the left toolbar strip exists, the navigation bar is shifted right
                        ' by NN(20) and narrowed by the same amount.
                        If oFormCreata.Controls("pnToolbarTRS") Is Nothing = False Then
                            oFormCreata.Controls("tbNavigate").Left += NN(20)
                            oFormCreata.Controls("tbNavigate").Width -= NN(20)
                        End If
                    Else
                        ' With the navigation bar hidden, lbLook is replaced by lbCaptionTRS, a
                        ' read-only borderless text box copying its text, font, position, size and
                        ' dock, and lbLook is then detached.
                        Dim oLbCaption As New ZALLAVEXTextBox
                        oLbCaption.Name = "lbCaptionTRS"
                        oLbCaption.Multiline = True
                        oLbCaption.TabStop = False
                        oLbCaption.BorderStyle = BorderStyle.None
                        oLbCaption.Location = oFormCreata.Controls("pnLook").Controls("lbLook").Location
                        oLbCaption.Text = oFormCreata.Controls("pnLook").Controls("lbLook").Text
                        oLbCaption.Dock = oFormCreata.Controls("pnLook").Controls("lbLook").Dock
                        oLbCaption.ReadOnly = True
                        oLbCaption.Font = oFormCreata.Controls("pnLook").Controls("lbLook").Font
                        oLbCaption.Size = oFormCreata.Controls("pnLook").Controls("lbLook").Size
                        oLbCaption.Parent = oFormCreata.Controls("pnLook").Controls("lbLook").Parent
                        'SE LA BARRA NAVIGAZIONE E' INVISIBILE ALLORA TOLGO LA LABEL DEL NOME TABELLA
                        CType(oFormCreata.Controls("pnLook").Controls("lbLook"), ZALLAVEXLabel).Parent = Nothing

                    End If

                    oFormCreata.Controls("pnTotal").Top = oFormCreata.Controls("pnLook").Height + n


                    oFormCreata.Controls("pnRiepilogo1").Top = oFormCreata.Controls("pnLook").Height + n

                    oFormCreata.Controls("Panel2").Top = oFormCreata.Controls("pnLook").Height + n
                    oFormCreata.Controls("Panel3").Top = oFormCreata.Controls("pnLook").Height + n

                    'setta l'altezza
                    oFormCreata.Height = oFormCreata.Controls("pnTotal").Top + oFormCreata.Controls("pnTotal").Height + NN(10)
                    ' The height ends NN(10) below pnTotal, so pnTotal has to be the lowest panel.
                    ' The form is centred in the main window, shifted left by pnLeft's width, and
                    ' clamped at 0 on both axes: main width 1200, form width 600 and pnLeft 200
                    ' give Left 100.
                    oFormCreata.Left = CInt(Me.Width / 2 - oFormCreata.Width / 2) - pnLeft.Width
                    oFormCreata.Top = CInt(Me.Height / 2 - oFormCreata.Height / 2)

                    If oFormCreata.Top < 0 Then
                        oFormCreata.Top = 0
                    End If
                    If oFormCreata.Left < 0 Then
                        oFormCreata.Left = 0
                    End If
                    ' The visible bottom panels are spread evenly across the form using
                    ' pnRiepilogo1's width for all of them. Example: form 800 wide, panels 150
                    ' wide, three visible gives nSpacer (800 - 450) \ 4 = 87 and positions 87, 324
                    ' and 561. With none visible the divisor is 1 and nothing is placed.
                    Dim nTot As Integer = 0
                    If oFormCreata.Controls("pnRiepilogo1").Visible = True Then nTot += 1
                    If oFormCreata.Controls("pnTotal").Visible = True Then nTot += 1
                    If oFormCreata.Controls("Panel2").Visible = True Then nTot += 1
                    If oFormCreata.Controls("Panel3").Visible = True Then nTot += 1

                    Dim nSpacer As Integer = (oFormCreata.Width - (nTot * oFormCreata.Controls("pnRiepilogo1").Width)) \ (nTot + 1)
                    Dim nPosX As Integer = nSpacer

                    If oFormCreata.Controls("pnRiepilogo1").Visible = True Then
                        oFormCreata.Controls("pnRiepilogo1").Left = nPosX
                        nPosX += oFormCreata.Controls("pnRiepilogo1").Width + nSpacer
                    End If
                    If oFormCreata.Controls("pnTotal").Visible = True Then
                        oFormCreata.Controls("pnTotal").Left = nPosX
                        nPosX += oFormCreata.Controls("pnTotal").Width + nSpacer
                    End If
                    If oFormCreata.Controls("Panel2").Visible = True Then
                        oFormCreata.Controls("Panel2").Left = nPosX
                        nPosX += oFormCreata.Controls("Panel2").Width + nSpacer
                    End If
                    If oFormCreata.Controls("Panel3").Visible = True Then
                        oFormCreata.Controls("Panel3").Left = nPosX
                        nPosX += oFormCreata.Controls("Panel3").Width + nSpacer
                    End If


                    CType(oFormCreata, NTSUIFORM).BorderStyle = BorderStyle.FixedSingle
                End If

                ' With pnChild not empty, non-modal forms are listed in liChilds as strChildText,
                ' 100 spaces and "[name|instance id", except frmMenu1 under bSaveState; only a
                ' form with non-empty Text becomes the selected entry.
                If pnChild.Controls.Count > 0 Then
                    If CType(oFormCreata, NTSUIFORM).bModal = False Then
                        If oFormCreata.Name = "frmMenu1" And bSaveState = True Then
                        Else
                            liChilds.Items.Add(CType(oFormCreata, NTSUIFORM).strChildText & Space(100) & "[" & oFormCreata.Name & "|" & CType(oFormCreata, NTSUIFORM).nIstanceID.ToString)
                        End If
                        If CType(oFormCreata, NTSUIFORM).bModal = True Then
                            pnMenu.Enabled = False
                            cmdDisconnetti.Enabled = False
                        End If
                        If oFormCreata.Text <> "" Then
                            liChilds.SelectedIndex = liChilds.Items.Count - 1
                        End If

                    End If
                    ' An empty Text marks a program popup, which is not announced with AggiornaChildAttivo.
                    If oFormCreata.Text = "" Then
                        'INDICA UN POPUP DEL PROGRAMMA 
                    Else
                        AggiornaChildAttivo(oFormCreata.Name, CType(oFormCreata, NTSUIFORM).nIstanceID)
                    End If
                End If
            End If


            ' Each deferred INPUTVALUE is applied on the form that contains its control, found
            ' through FindFormFromControl, since one reply can switch the current form with
            ' several FORM commands.
            For Each drInput As DataRow In dttInputValue.Rows
                Dim oFormInput As Control = FindFormFromControl(drInput("CTL"))
                SetImage(CType(oFormInput, NTSUIFORM), drInput("CTL"), drInput("INPUTVALUE").ToString, False)
            Next
            ' One server request per grid, in the form
            ' "form|instance|control|BUILTONCREATION=True", with bSospendiEventi reset before each one.
            ' Groups are expanded only after the reply has been processed.
            For n = 0 To lstGrid.Count - 1
                Dim oFrm As Control = FindFormFromControl(lstGrid(n))
                ' Example: a grid grArticoli on form frmArt with instance 3 sends
                ' "frmArt|3|grArticoli|BUILTONCREATION=True". The reply reuses strRespond, whose
                ' original text has already been fully parsed.
                Dim strRichiesta As String = oFrm.Name & "|" & CType(oFrm, NTSUIFORM).nIstanceID & "|" & CType(lstGrid(n), ZALLAVEXGrid).Name & "|BUILTONCREATION=True"
                bSospendiEventi = False
                strRespond = InviaRicevi(strRichiesta)
                ProcessServerMessage(strRespond)
                ' Expands groups created by GRIDGROUPCOLUMNS or by the reply just processed.
                If CType(CType(lstGrid(n), ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).GroupedColumns.Count > 0 Then
                    CType(CType(lstGrid(n), ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ExpandAllGroups()
                End If
            Next n
            ' Tree views get the same creation request as grids, without any group expansion.
            For n = 0 To lstTreeview.Count - 1
                Dim oFrm As Control = FindFormFromControl(lstTreeview(n))
                Dim strRichiesta As String = oFrm.Name & "|" & CType(oFrm, NTSUIFORM).nIstanceID & "|" & CType(lstTreeview(n), ZALLAVEXTreeView).Name & "|BUILTONCREATION=True"
                bSospendiEventi = False
                strRespond = InviaRicevi(strRichiesta)
                ProcessServerMessage(strRespond)
            Next n


            ' Each suspended container is found again by name, first in the current form and then
            ' in oForm; names found in neither are skipped and stay suspended.
            If sbContenitoriSospesi.ToString.Trim <> "" Then
                Dim oCtlsSplit As String() = sbContenitoriSospesi.ToString.Split(";")
                For i2 = 0 To oCtlsSplit.Length - 1
                    If oCtlsSplit(i2) <> "" Then
                        Dim oCtlsF As Control() = oFormBack.Controls.Find(oCtlsSplit(i2), True)
                        If oCtlsF.Length = 0 Then
                            'SE IL CONTROLLO NON E' NEL FORM DI CREAZIONE LO CERCO NEL FORM CORRENTE
                            If Not oForm Is Nothing Then oCtlsF = oForm.Controls.Find(oCtlsSplit(i2), True)
                        End If
                        If oCtlsF.Length > 0 Then
                            oCtlsF(0).ResumeLayout()


                        End If
                    End If
                Next
            End If
            ' A new screen: frmVetrina keeps its centred size, while any other form is sized to
            ' pnChild and fills it. The first direct child whose name ends in "_CC" is passed to
            ' DisponiComandiToolbar in the Finally block.
            If oForm Is Nothing Then
                Me.ResumeLayout()
                If oFormBack.Name = "frmVetrina" Then
                Else
                    oFormBack.Size = pnChild.Size
                    oFormBack.Dock = DockStyle.Fill
                End If


                oFormBack.BringToFront()
                For Each oCtlx As Control In oFormBack.Controls
                    If oCtlx.Name.EndsWith("_CC") Then
                        oCmdCC = oCtlx
                        Exit For
                    End If
                Next
                ' In split mode pnChild scrolls back to the origin, and any form other than
                ' frmVetrina is moved to position 0,0.
                If bSchermoSplittato Then
                    'se splittato sposta verso l'alto
                    pnChild.VerticalScroll.Value = 0
                    pnChild.HorizontalScroll.Value = 0
                    If oFormBack.Name = "frmVetrina" Then
                    Else
                        oFormBack.Top = 0
                        oFormBack.Left = 0
                    End If

                End If
                ' dtFineCreaChild records when a new screen finished building; it is not set when
                ' an existing form was extended.
                dtFineCreaChild = Now

            Else
                ' When extending a form, the "_CC" panels of both the current form and the
                ' passed-in form go to DisponiComandiToolbar, and bTabFocus docks the passed-in
                ' form to fill.
                If oFormBack Is Nothing = False Then
                    oCmdCC = oFormBack.Controls.Item("_CC")
                    If bTabFocus = True And oForm Is Nothing = False Then
                        oForm.Dock = DockStyle.Fill
                    End If
                End If
                If oForm Is Nothing = False Then
                    oCmdCCForm = oForm.Controls.Item("_CC")
                End If
                Me.ResumeLayout()
            End If


            Return True
        Catch ex As Exception
            ' The message names the last control started and the last three commands, printed as
            ' last|third-to-last*second-to-last, followed by the exception text; the function then
            ' returns False.
            MessageBox.Show(Me, "ERRORE NEL COSTRUIRE IL MODULO " & strNomeCtrl & " IN PRESENZA DI ERRORE SEGNALARE LA SEQUENZA DI OPERAZIONI AL CENTRO ASSISTENZA FABRIKAM SRL.  VALUTARE L'IPOTESI DI USCIRE, SI CONSIGLIA DI RIPETERE IL PROCESSO DI ENTRATA NEL PROGRAMMA. " & vbCrLf & strUltimoCmd & "|" & strTerzultimoCmd & "*" & strPenultimoCmd & vbCrLf & " TECHNICAL REPORT " & vbCrLf & ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' This block runs after success, failure and a blank reply alike.
            oPnZoom = Nothing
            ' Shows again what was hidden: all of pnChild when bLoadVisible is False, otherwise
            ' the parent recorded for the first created control, if there was one.
            If bLoadVisible = False Then
                pnChildVisualizza(Nothing)
            Else
                If oPnParent Is Nothing = False Then
                    pnChildVisualizza(oPnParent)
                End If
            End If

            bInCreaChild = False
            ' Toolbar commands in the "_CC" panels found above are arranged only now, after
            ' bInCreaChild has been set back to False.
            If Not oCmdCC Is Nothing Then
                DisponiComandiToolbar(oCmdCC)
                oCmdCC = Nothing
            End If
            If Not oCmdCCForm Is Nothing Then
                DisponiComandiToolbar(oCmdCCForm)
                oCmdCCForm = Nothing
            End If
            If Not oForm Is Nothing Then
                WriteLog(" FINE CREACHILD SU FORM CORRENTE OPPURE DA BUTTONMENU ")
            Else
                WriteLog(" FINE CREACHILD SU PULSANTE MENU ")
            End If
            ResumeDrawing()
            ' Focus order: the main window is activated, the current form gets focus if none of
            ' its controls has it, then the SETFOCUS target or, when there is none, the tab-order
            ' candidate from oCtlPrimoFocus.
            Me.Activate()
            If Not oFormBack Is Nothing Then
                If oFormBack.ContainsFocus = False Then
                    oFormBack.Focus()
                End If
                ' A control found by SETFOCUS takes precedence over the tab-order candidate in
                ' oCtlPrimoFocus.
                If Not oCtlFocus Is Nothing Then
                    oCtlFocus.Focus()
                    oCtlFocus = Nothing
                Else
                    If oCtlPrimoFocus Is Nothing = False Then

                        oCtlPrimoFocus.Focus()
                        oCtlPrimoFocus = Nothing

                    End If
                End If
            End If


        End Try
    End Function

End Class
