' The program's constants: separators, protocol keys, layout and profile names, messages. The
' server stand-in (stubs/server) compiles this same file, so both ends speak with the same values.

''' <summary>Where the NCT DataCenter login page lives: the web application or the core one.</summary>
Public Enum ApplicationTypeEnum
    Web
    Core
End Enum

''' <summary>Separators and fixed words of the login exchange and of the start string.</summary>
Public NotInheritable Class SOLNONEXParStringa
    Public Const Spazio As String = " "
    Public Const DueP As String = ":"
    Public Const Apice As String = "'"
    Public Const DueApici As String = "''"
    Public Const Con_Slash As String = "/"
    Public Const Uguale As String = "="
    ''' <summary>A space written in a start string that arrives from a link.</summary>
    Public Const SpazioUrl As String = "%20"
    Public Const Sconosciuto As String = "?"
    Public Const NullChar As String = "NULL"
    ''' <summary>What frmPwd leaves after Cancel: an empty answer ends the login.</summary>
    Public Const Exit_Key As String = ""
    Public Const Ospite_Key As String = "OSPITE"
    ''' <summary>The password sent when the user signs in with an NCT DataCenter token.</summary>
    Public Const NCT As String = "#NCT#"
    Public Const PV As String = ";"
    Public Const PuntoVirgola As String = ";"
    ''' <summary>Completes two application codes to three fields.</summary>
    Public Const PV_Due As String = ";"
    ''' <summary>Completes one application code to three fields.</summary>
    Public Const PV_Uno As String = ";;"
    Public Const DueP_MC_DueP As String = ":MC:"
    Public Const GraDx As String = "}"
    Public Const Con_C As String = "{C:"
    Public Const ComputerName_Key As String = "{H:"
    Public Const Risposta_OK_Key As String = "OK"
    Public Const Risposta_KO_Key As String = "KO"
    Public Const Conferma_OK_Key As String = "CONFERMA"
    Public Const PuntoEsc As String = "." & vbCrLf
End Class

Public NotInheritable Class SOLNONEXParChar
    Public Const DueP As Char = ":"c
End Class

''' <summary>Words of the login request.</summary>
Public NotInheritable Class SOLNONEXOperazioniC
    Public Const LoginC As String = "LOGIN"
    Public Const AB As String = "AB"
    ''' <summary>Eight characters: with Uguale it marks the 9-character head of the culture block.</summary>
    Public Const Versione As String = "VERSIONE"
End Class

Public NotInheritable Class SOLNONEXOperazioni
    Public Const LoginI As String = "I"
    ''' <summary>The login of a client that asks the server to reset its session (ckReset).</summary>
    Public Const LoginII As String = "II"
End Class

Public NotInheritable Class NTSCONSTANTSTRINGS
    Public NotInheritable Class SOLNONEXApplicazione
        Public Const All As String = "*;;"
    End Class
End Class

''' <summary>Names of forms and layout values used across the program.</summary>
Public NotInheritable Class Costanti
    Public Const NameFormPartenza As String = "frmPartenza"
    Public Const NameFormConferma As String = "frmConferma"
    ''' <summary>The text a server sends for an empty field.</summary>
    Public Const Vuoto As String = "(vuoto)"
    Public Const XMLTipoTREE As String = "TREE"
End Class

Public NotInheritable Class Lingua
    ''' <summary>The text of the first screen of a session in the open-screens list.</summary>
    Public Const PRIMA_FINESTRA As String = "Menu"
End Class

''' <summary>The configuration file and its tables.</summary>
Public NotInheritable Class SBC2015
    Public Const TABLE_REG As String = "t_config"
    Public Const REG_FILE As String = "\Config.dll"
    Public Const STARTER_NAME As String = "frmStarter"
    Public Const FORM_XTRA_CAL As String = "frmXtraCal"
End Class

''' <summary>Markers of the grid and tree batches that the server sends (SetDataInGrid, SetDataInTreeView).</summary>
Public NotInheritable Class ConstSession
    ''' <summary>Ends a batch header (followed by a 5-character batch code); inside a value it stands for NewDelimitedKey.</summary>
    Public Const BreakNotifyKey As String = ChrW(2)
    ''' <summary>Between a column name and its value.</summary>
    Public Const NewDelimitedKey As String = ChrW(3)
    ''' <summary>A line break inside a value.</summary>
    Public Const BreakCRLFKey As String = ChrW(1)
    ''' <summary>A "|" inside a value is sent as EscapeNewDelimitedKey and restored as EscapeNewDelimitedKey2.</summary>
    Public Const EscapeNewDelimitedKey As String = ChrW(4)
    Public Const EscapeNewDelimitedKey2 As String = "|"
    ''' <summary>The parent of a tree node that sits at the root.</summary>
    Public Const NodoRadice As String = "(root)"
    Public NotInheritable Class TipoControllo
        Public Const Numerico As String = NTSCLNField.Field_Number
    End Class
End Class

''' <summary>Column types and flags of GRIDCOLUMNS.</summary>
Public NotInheritable Class NTSCLNField
    Public Const Field_CheckBox As String = "checkbox"
    Public Const Field_Button As String = "button"
    Public Const Field_Memo As String = "memo"
    Public Const Field_Number As String = "Number"
    Public Const Field_Date As String = "DataBox"
    Public Const Field_True As String = "True"
    ''' <summary>Field 9 of GRIDCOLUMNS when the column has no starting sort.</summary>
    Public Const Field_X As String = "SORT=X"
    ''' <summary>Nine characters: the tag of field 11.</summary>
    Public Const Field_TypeDateTime As String = "DATETIME="
End Class

Public NotInheritable Class NTSCLNVariable
    Public Const varSmartBtnAll As String = "ALL"
    Public Const varNone As String = ""
    Public Const varModule_GrpBox_Operations As String = "|UPLOADDIR"
    Public Const varModule_CopyFileFromClient As String = "|COPYFILE|"
    Public Const varModule_SetQueueFile As String = "|SETQUEUEFILE|"
End Class

Public NotInheritable Class NTSCLNMask
    ''' <summary>Field 10 of GRIDCOLUMNS when the column keeps its own number format.</summary>
    Public Const varNumeric As String = "NFMT="
    Public Const varSep As String = "|"
End Class

''' <summary>Date masks of GRIDCOLUMNS (keys) and the formats some of them give.</summary>
Public NotInheritable Class NTSCLNMaskST
    Public Const varDD_MM_YY As String = "DD/MM/YY"
    Public Const varDD_Mmm_YYYY As String = "DD/MMM/YYYY"
    Public Const varDD_MM_YYYY As String = "dd/MM/yyyy"
    Public Const varYYYY As String = "yyyy"
End Class

Public NotInheritable Class NTSCLNMaskT
    Public Const varDD_MM_YY_HH_MM As String = "DD/MM/YY HH:MM"
End Class

''' <summary>Smart-art kinds of a grid column (its SOLNONEXSmartArt) and the year-only date mask.</summary>
Public NotInheritable Class NTSCLNMaskSmartBtnST
    Public Const varBtnM As String = "2"
    Public Const varBtnR As String = "3"
    Public Const varBtnA As String = "4"
    Public Const varBtnSingleValue As String = "5"
    Public Const varBtnY As String = "YYYY"
End Class

Public NotInheritable Class ConstSmartArt
    Public Const CONSTRICHIEDIPATTERN As String = "PATTERN"
    ''' <summary>The quick search of the smart-art popup (Alt+F3).</summary>
    Public Const CONSTRICERCAVELOCE As String = "1020"
End Class

''' <summary>Texts of the file upload.</summary>
Public NotInheritable Class NTSCLNMessage
    Public Const Msg_SelectFile As String = "Seleziona il file da inviare"
    Public Const Msg_Step1MsgMaxSize As String = "Il file"
    Public Const Msg_Step2MsgMaxSize As String = "supera la dimensione massima di "
    Public Const Msg_Step3MsgMaxSize As String = " MB e non può essere inviato."
    Public Const Msg_StepLongUpload As String = "L'invio del file richiederà del tempo:"
    Public Const Msg_StepLenght As String = "Dimensione: "
    Public Const Msg_StepMBDoYouWantContinue As String = " MB. Vuoi continuare?"
    Public Const Msg_ErrFileOpenBeforeUpload As String = "Impossibile leggere il file"
    Public Const Msg_ErrInstallProgram As String = "Chiudere il programma che lo tiene aperto e riprovare."
End Class

''' <summary>Tooltips and messages of the grid's side menu.</summary>
Public NotInheritable Class Messaggi
    Public Const NTSGRV_MENUVERT_VISCONFIG As String = "Configurazione griglia"
    Public Const NTSGRV_MENUVERT_ABILITAFILTRO As String = "Abilita il filtro"
    Public Const NTSGRV_MENUVERT_APRIFILTRO As String = "Ordina e filtra"
    Public Const NTSGRV_MENUVERT_APRIORDINAMENTO As String = "Ordina e filtra con i totali"
    Public Const NTSGRV_MENUVERT_ESPORTAEXCEL2003 As String = "Esporta in Excel"
    Public Const NTSGRV_MENUVERT_ESPORTAHTML As String = "Esporta in HTML"
    Public Const NTSGRV_MENUVERT_ESPORTACSV As String = "Esporta in CSV"
    Public Const NTSGRV_MENUVERT_ANTEPRIMAGS As String = "Anteprima di stampa"
    Public Const NTSGRV_MENUVERT_STAMPA As String = "Stampa"
    Public Const NTSGRV_XLSMODEERROR As String = "La griglia ha troppe righe per il formato Excel: usare l'esportazione CSV."
End Class

''' <summary>Another naming of the shortcut table's columns (NTSUIFORM.dttShortCuts names them CTL, ALT, SHIFT, TESTO, CODICE, as NTSD writes them: the fourth is the name of the button the shortcut stands for).</summary>
Public Enum eTranslateCode
    sct_Usa_CancelButton
    sct_AcceptButton
    sct_KeyPreview
    sct_ctrl_button_name
    sct_ctrl_Text
End Enum

Public Module CostantiProgramma
    ''' <summary>Follows every command-line argument when they are joined.</summary>
    Public Const TRIS As String = " "
    Public Const READBARCODE_ROOT As String = "Software\SytaVan"
    Public Const READBARCODE_KEY As String = "READBARCODE"
    ''' <summary>Start-string prefix of a profile number: "/P:2" connects with the second profile.</summary>
    Public Const TASTO_SEL_PROFILO As String = "/P:"

    ' Skins: the style list, and the prefixes of the optional skin assemblies (*.vvv).
    Public Const STYLENTS As String = "NTS"
    Public Const STYLELIGHT As String = "Light"
    Public Const STYLESTARTUP As String = "/STARTUP"
    ''' <summary>Six characters, followed by the index of the skin to use.</summary>
    Public Const STYLETOUSE As String = "/SKIN:"
    Public Const STYLE64 As String = "Sessantaquattro"
    Public Const STYLEBANK As String = "Bank"
    Public Const STYLEBASIC As String = "Basic"
    Public Const STYLEBLACK As String = "Black"
    Public Const STYLEBLUE As String = "Blue"
    Public Const STYLEDARKBLUE As String = "Dark Blue"
    Public Const STYLEBLUEREVOLUTION As String = "Blue Revolution"
    Public Const STYLEBLUEPRINT As String = "Blueprint"
    Public Const STYLECHRISTMAS As String = "Christmas"
    Public Const STYLECOFFE As String = "Coffee"
    Public Const STYLEEASTERN As String = "Eastern"
    Public Const STYLEELLIPSE As String = "Ellipse"
    Public Const STYLEFOGGYDAY As String = "Foggy Day"
    Public Const STYLEFRESH As String = "Fresh"
    Public Const STYLEGREEN As String = "Green"
    Public Const STYLEHM As String = "Harmony"
    Public Const STYLELILIAN As String = "Lilian"
    Public Const STYLEMONEYTWINS As String = "Money Twins"

    ' The profile table (t_profili, written by the configuration dialog) as CONNETTI reads it.
    Public Const SOLNONEXProfili_Key As String = "t_profili"
    Public Const SOLNONEXProfili_Profilo_Key As String = "idtablet='"
    Public Const SOLNONEXProfili_AddressIP_Key As String = "porta"
    Public Const SOLNONEXProfili_Utente_Key As String = "format"
    Public Const SOLNONEXProfili_Password_Key As String = "azienda"
    Public Const SOLNONEXProfili_LicenseSOLNONEX_Key As String = "pagina"
    Public Const SOLNONEXProfili_Tablet_Key As String = "tablet"

    ' Login texts and the client description sent with the login.
    Public Const SOLNONEXPrompt2_Information_Key As String = "Selezionare un profilo di connessione valido."
    Public Const SOLNONEXPrompt2_Compatibilita_Tablet_Key As String = "La modalità tablet non è disponibile con questa risoluzione: viene disattivata."
    Public Const SOLNONEXPrompt2_Password_Key As String = "Inserire la password"
    Public Const SOLNONEXPrompt2_KeyPass_Key As String = "Inserire l'utente per la password '"
    Public Const SOLNONEXPrompt2_Scelta_Settore__Key As String = "Sono disponibili più sessioni: vuoi sceglierne una?"
    Public Const SOLNONEXPrompt2_Conferma_Settore_Key As String = "È disponibile una sessione: vuoi collegarti?"
    Public Const SOLNONEXPrompt2_Tablet_True_Key As String = "TABLET"
    Public Const SOLNONEXPrompt2_Tablet_False_Key As String = "DESKTOP"
    Public Const SOLNONEXPrompt2_InfoClient_ScalaDpi_Key As String = ",DPI="
    Public Const SOLNONEXPrompt2_InfoClient_Monitor_Key As String = ",MONITOR="
    Public Const SOLNONEXPrompt2_InfoClient_Monitor_Per_Key As String = "x"
    Public Const SOLNONEXPrompt2_InfoClient_PC_Key As String = ",PC="
    Public Const SOLNONEXDebug_F_Key As String = ",DEBUG"
    Public Const SOLNONEXPromptConnessione_Connesso_Key As String = "Connesso: "
    ' Texts of the exceptions that mean the server can't be reached (host, port, no reply), as
    ' Mono words them.
    Public Const SOLNONEXPrompt2_Server_Key As String = "Could not resolve host"
    Public Const SOLNONEXPrompt2_Porta_Key As String = "Connection refused"
    Public Const SOLNONEXPrompt2_Risposta_Key As String = "Unable to read data from the transport connection"
    Public Const NTSVERIFICA_LAVORO_ONLINE As String = "Impossibile contattare il server"
    Public Const NTSCONTROLLA_SERVER_PORTA_ONLINE As String = "Controllare che il server sia avviato e che indirizzo e porta siano corretti"
    Public Const SOLNONEXVerifica_Configurazione_File_INI As String = "Verificare la configurazione del profilo (Config Personale)."

    ' Requests after the login and their answers.
    Public Const SOLNONEXSi_Controlla_DB_Key As String = "CONTROLLADB?"
    Public Const SOLNONEXConfermaFISCALE As String = "FISCALE"
    Public Const SOLNONEXDivisori_Key As String = "DIVISORI?"
    ''' <summary>Fourteen characters, followed by the number.</summary>
    Public Const SOLNONEXDivisori_Nominativo_Cliente_Key As String = "NOMINATIVOCLI="
    ''' <summary>Eleven characters, followed by the number.</summary>
    Public Const SOLNONEXDivisori_Ritenuta_Key As String = "RITENUTA_A="
    Public Const SOLNONEXSettoriDisponibili_Key As String = "SETTORI?"

    ' Error replies of the login, and the upgrade that the first one starts.
    Public Const Codici_Errore_Key As String = "E:UPGRADE"
    ''' <summary>Two characters, dropped before the message is shown.</summary>
    Public Const Errore_Key As String = "E:"
    Public Const SOLNONEXMessage_UPGRADE As String = "È disponibile una nuova versione del programma: viene scaricata e installata."
    Public Const SOLNONEXUpgrade_Richiesta_Key As String = "UPGRADE "
    Public Const SOLNONEXUpgrade_Percorso_Key As String = "\"
    Public Const SOLNONEXUpgrade_Da_Key As String = ".EXE"
    Public Const SOLNONEXUpgrade_A_Key As String = ".UPG.EXE"
    Public Const SOLNONEXUpgrade_Argomenti_Inizio_Key As String = """"
    Public Const SOLNONEXUpgrade_Argomenti_Fine_Key As String = """"
    Public Const SOLNONEXUpgrade_Errore_Inizio_Key As String = "Impossibile avviare l'aggiornamento: il file "
    Public Const SOLNONEXUpgrade_Errore_Fine_Key As String = " non è stato ricevuto."

    ' Names and texts of the layouts (CreaChild, ChiudiChild, SetText, SetVisible).
    Public Const cnMDI As String = "frmMDI"
    ''' <summary>Between a form's name and its instance id.</summary>
    Public Const cSH As String = "|"
    ''' <summary>Two characters before the "name|id" key at the end of an open-screens list entry.</summary>
    Public Const cARROW As String = " ["
    Public Const cLBTITLE As String = "lbCaption"
    Public Const cARROW_TAG As String = "#ARROW#"
    Public Const cCR_TAG As String = "#CR#"
    Public Const cCR As String = vbCrLf
    Public Const cINAPOSTROFI_TAG As String = "#APOS#"
    Public Const cINAPOSTROFI As String = "'"
    Public Const cIDENTIFICATIVO_UPARROW As String = "^"
    Public Const cTABREPLACE As String = "&"
    Public Const cTRUE As String = "True"
    ''' <summary>The name suffix of the zoom panels.</summary>
    Public Const cPARAZOOM As String = "ZOOMP"

    ' Colours, sounds and panels (frmMain.Aspetto, ZALLAVEXPanel).
    Public Const csNomeClasseCustomComponent As String = "CustomComponent"
    Public Const csNO As String = "0"
    Public Const csZERO As String = "0"
    Public Const csSOLNONEXTextHyperLink As String = "HYPERLINK"
    ''' <summary>Between StartupPath and a kept picture or sound: "/", which Windows takes too, since
    ''' Mono's native picture loading and saving (Image.FromFile, Bitmap.Save) ignore MONO_IOMAP.</summary>
    Public Const csSOLNONEXPath As String = "/"
    Public Const csSOLNONEXSeparatore As String = "|"
    ''' <summary>Six characters before a file's content in a reply.</summary>
    Public Const csSOLNONEXFileContent As String = "#FILE#"
    Public Const csANDUrl As String = "%26"
    Public Const csAND As String = "&"
    Public Const csPlusUrl As String = "%2B"
    Public Const csPlus As String = "+"
    ''' <summary>The name suffix of the toolbar panels: the command panels ("_CC") that CreaChild
    ''' hands to DisponiComandiToolbar.</summary>
    Public Const csBar As String = "_CC"
    Public Const csXForceDialog As String = "frmXForceDialog"

    ' Pictures (SetImage): an IMAGE value that starts with cIMMAGINE names a picture, kept beside
    ' the program as csSOLNONEXPath & name & cIMMAGINE_EXT once the server has sent it. The request
    ' is "form|id|control" & cIMMAGINE_RICHIESTA & state & "|" (a tree adds its node index).
    Public Const cIMMAGINE As String = "@"
    Public Const cIMMAGINE_EXT As String = ".png"
    Public Const cIMMAGINE_RICHIESTA As String = "|IMAGE?"
    ''' <summary>Seven characters before a picture's data in the server's reply.</summary>
    Public Const cIMMAGINE_DATI As String = "#IMAGE#"
    ''' <summary>The text of a picture box or button whose first picture is stretched to its size.</summary>
    Public Const cIMMAGINE_ADATTA As String = "#FIT#"

    ' Grid column types (ZALLAVEXGridColumn.SOLNONEXTipoColonna) and the grid's inner type names.
    Public Const SOLNONEX_TEXT As String = "S"
    Public Const SOLNONEX_TEXT_ROW As String = "SR"
    Public Const SOLNONEX_TEXTCOMBO As String = "C"
    Public Const SOLNONEX_TEXTCOMBO_ROW As String = "CR"
    Public Const SOLNONEX_TEXTDROPBOX As String = "D"
    Public Const SOLNONEX_TEXTDROPBOX_ROW As String = "DR"
    Public Const SOLNONEX_TEXTCRMAGNETCOMBO As String = "M"
    Public Const SOLNONEX_TEXTCRMAGNETCOMBO2 As String = "M2"
    Public Const SOLNONEX_TEXTCRMAGNETCOMBO_ROW As String = "MR"
    ''' <summary>The full type name of the in-cell combo editor.</summary>
    Public Const SOLNONEX_TEXTCOMBO_CS As String = "DevExpress.XtraEditors.ComboBoxEdit"
    ''' <summary>Part of the horizontal scroll bar's type name; it does not occur in the vertical one's.</summary>
    Public Const SOLNONEX_SCROLLBAR_CS As String = "HCrkScrollBar"
    Public Const SOLNONEX_SCROLLBARV_CS As String = "VCrkScrollBar"
End Module
