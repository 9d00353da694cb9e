' Declares the main form's controls, its state fields and the Win32 imports for the system menu,
' window handling and the CryptoAPI. It also holds the web mode. AvviaWebServer opens an
' HttpListener on loopback and starts AscoltaWeb on a background thread. That thread blocks on
' each request and hands the body to RispondiWeb on the UI thread through Invoke. It then writes
' the returned string back as UTF-8 text. AscoltaWeb and RispondiWeb share netStream, lbStato and
' the bWs flags, so a request is only answered once the listener is started.
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits NTSFORM

    'Richiesto da Progettazione Windows Form

    Friend WithEvents pcWait As PictureBox
    Friend WithEvents cmdConfig As Button
    Friend WithEvents cbProfili As SytaVan.ZALLAVEXComboBox
    Friend WithEvents cmdBarLogin As ZALLAVEXButton
    Friend WithEvents pcSolnonex As PictureBox
    Friend WithEvents liChilds As ListBox
    Friend WithEvents cbStyle As SytaVan.ZALLAVEXComboBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer3 As Timer
    Friend WithEvents cmdLog As Button
    Friend WithEvents cmdAdm As Button
    Friend WithEvents cmdLocalFile As ZALLAVEXButton
    Friend WithEvents liConfig As ListBox
    Friend WithEvents lbConn As Label
    Friend WithEvents pnLogin As Panel

#Region "Dichiarazione variabili"
    ''' <summary>
    ''' Holds only the major part of the assembly version as text, so version 5.2.1 gives "5".
    ''' </summary>
    Dim strVersione As String = CStr(My.Application.Info.Version.Major) & ""
    ''' <summary>
    ''' RispondiWeb treats a Nothing netStream as not connected and answers with the status label
    ''' instead of sending anything.
    ''' </summary>
    Public server As TcpClient = Nothing
    Public netStream As NetworkStream
    Dim bInDisable As Boolean = False
    Dim blockLogin As Boolean = False
    Dim bInChkVersion As Boolean = False
    Dim bInLogin As Boolean = False
    Dim bInUpdate As Boolean = False
    Dim bInWizardUpdate As Boolean = False
    Dim bInConnect As Boolean = False
    Dim bInDisconnect As Boolean = False
    Dim bInReset As Boolean = False
    Dim bInConfig As Boolean = False
    Dim bInClose As Boolean = False

    Private lookAndFeel As DefaultLookAndFeel
    Private lvMenu As ListView = Nothing
    Private dsData As New DataSet
    Public frmAuto As FRM__AUTO = Nothing
    Dim bExecNonstop As Boolean = False
    Public TTLMSG As String = "@msg"
    Dim bFirstTime As Boolean = True
    Dim bFirstTimeLogin As Boolean = False
    Dim bFirstOpen As Boolean = True
    Dim objSb As Text.StringBuilder = New Text.StringBuilder()
    ''' <summary>
    ''' Declared without New, so it stays Nothing until some code assigns a list.
    ''' </summary>
    Dim ChildFormOpen As List(Of FormOpen)
    Dim bInitialize As Boolean = False
    Dim SBCData As String = ""
    Dim SBCEVENT As Integer = 0

    Dim bmask1 As Color = Color.FromArgb(&HFF7F7C72)
    Dim bmask2 As Color = Color.Transparent
    Dim bmask3 As Color = Color.Transparent
    Dim bmask4 As Color = Color.FromArgb(255, 91, 135, 211)
    Dim bmask5 As Color = Color.FromArgb(255, 153, 192, 236)
    Dim bmask6 As Color = Color.FromArgb(255, 239, 239, 239)
    Dim bmask7 As Color = Color.FromArgb(255, 255, 255, 155)
    Dim bmask8 As Color = Color.FromArgb(255, 255, 255, 231)

    Dim bShutDown As Boolean = False
    ''' <summary>
    ''' Assigning Nothing to a Date gives Date.MinValue, not a null, so code must compare against
    ''' that value.
    ''' </summary>
    Dim FromRunLogin As Date = Nothing
    Dim bFirstSetScale As Boolean = False
    Dim WScale As Decimal = 1
    Dim bLoadingOpen As Boolean = False
    Private lvForms As ListView = Nothing
#End Region

#Region "OpenForm"

    Public nDpi As Integer = 0
    Private lScaleTop As Decimal = 0
    Private lScaleLeft As Decimal = 0
    Private lScaleHeight As Decimal = 0
    Private LastChangeDate As Date = Nothing
    Public strKeyDown As String = ""
    Public bInReadBarcode As Boolean = False
    Private bTestHotKey As Boolean = False
    Private bExit As Boolean = False
    ''' <summary>
    ''' Initialised when the form object is constructed, not when it is first shown.
    ''' </summary>
    Private LastKeyDate As Date = Now

#End Region

#Region "Gestione Messaggi Real-Time"
    Public frmPopup As New BNTXTPOP
    Dim strMessage As String = ""
#End Region

#Region "Adapt React"

    Dim bFirstCheck As Boolean = False
    Dim thListen As Threading.Thread = Nothing

#End Region

    Dim bInMoveSize As Boolean = False
    Dim psW As Integer = 0, prW As Integer = 0
    Dim strLastUser As String = ""
    Dim nLastId As Integer = 0
    Dim strLastCode As String = ""
    Dim strLastDesc As String = ""
    Dim nMaxTry As Integer = 3
    Dim bInCheck As Boolean = False
    Dim bInReconnect As Boolean = False

    ''' <summary>
    ''' Field initialisers such as this one run before the constructor body, so this editor already
    ''' exists when InitializeComponent runs.
    ''' </summary>
    Dim dtEdit As New DevExpress.XtraEditors.DateEdit

#Region "WebSocket"
    ''' <summary>
    ''' Filled by Integer.TryParse in AvviaWebServer; it stays 0 when parsing fails.
    ''' </summary>
    Dim nWsPort As Integer = 0
    ''' <summary>
    ''' Set only after the listener has started, so it is True only when the port was actually
    ''' bound.
    ''' </summary>
    Dim bWsStarted As Boolean = False
    ''' <summary>
    ''' True while the AscoltaWeb loop is running; it is reset when the loop exits.
    ''' </summary>
    Dim bWsRunning As Boolean = False
    Dim bWsClosing As Boolean = False
    Dim lstWsMessages As New List(Of String)
    Dim bWsBusy As Boolean = False
    ''' <summary>
    ''' Checked at every loop pass and in the error handler of AscoltaWeb; setting it alone does not
    ''' wake a thread blocked in GetContext.
    ''' </summary>
    Dim bWsStop As Boolean = False
    Dim wsListener As HttpListener = Nothing
    Dim thWebSocket As System.Threading.Thread = Nothing
#End Region

#Region "SIZE/COLOR EVENTI"

    Dim bInNotify As Boolean = False

#End Region

#Region "Spegnimento PC"
    ''' <summary>
    ''' Passing True for bRevert resets the system menu to its default and returns no handle, so only
    ''' False gives a menu that InsertMenu and RemoveMenu can edit.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetSystemMenu")>
    Private Shared Function GetSystemMenu(hWnd As IntPtr, bRevert As Boolean) As IntPtr
    End Function

    ''' <summary>
    ''' A DllImport with no CharSet is ANSI by default, so this binds InsertMenuA and lpNewItem is passed
    ''' as ANSI text.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="InsertMenu")>
    Private Shared Function InsertMenu(hMenu As IntPtr, uPosition As Integer, uFlags As Integer, uIDNewItem As Integer, lpNewItem As String) As Boolean
    End Function

    ''' <summary>
    ''' Returns the number of items in the menu, or -1 if the handle is not valid.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetMenuItemCount")>
    Private Shared Function GetMenuItemCount(hMenu As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' With the flags set to by position, uPosition counts from 0, so removing the last item uses
    ''' GetMenuItemCount minus 1.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="RemoveMenu")>
    Private Shared Function RemoveMenu(hMenu As IntPtr, uPosition As Integer, uFlags As Integer) As Integer
    End Function
#End Region

#Region "API"
    <DllImport("user32.dll", EntryPoint:="MoveWindow")>
    Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Int32, ByVal y As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal bRepaint As Boolean) As Boolean
    End Function

    Private Declare Auto Function GetSystemMetrics Lib "user32.dll" (ByVal nIndex As Integer) As Integer

    <DllImport("user32.dll", EntryPoint:="WindowFromPoint")>
    Private Shared Function WindowFromPoint(p As Point) As IntPtr
    End Function

    ''' <summary>
    ''' wParam is declared Boolean and is marshalled as a 4-byte Win32 BOOL, so it arrives as 1 or
    ''' 0.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(
ByVal hWnd As IntPtr, ByVal wMsg As Integer,
ByVal wParam As Boolean, ByVal lParam As Integer) As Integer
    End Function

    Private Declare Function GetLastError Lib "kernel32.dll" Alias "GetLastError" () As Integer
    ''' <summary>
    ''' The Alias selects the ANSI entry point. phProv receives the provider handle that the other
    ''' Crypt calls take, and it must be given to CryptReleaseContext when done.
    ''' </summary>
    Private Declare Function CryptAcquireContext Lib "advapi32.dll" Alias "CryptAcquireContextA" (ByRef phProv As IntPtr,
                                                                                              ByVal pszContainer As String,
                                                                                              ByVal pszProvider As String,
                                                                                              ByVal dwProvType As Integer,
                                                                                              ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' hKey is 0 for a plain hash without a key. hHash receives the handle that CryptHashData fills
    ''' and CryptDeriveKey reads.
    ''' </summary>
    Private Declare Function CryptCreateHash Lib "advapi32.dll" (ByVal hProv As IntPtr,
                                                        ByVal AlgId As Integer,
                                                        ByVal hKey As Integer,
                                                        ByVal dwFlags As Integer,
                                                        ByRef hHash As IntPtr) As Integer
    ''' <summary>
    ''' Derives a session key from the current state of the hash, so the data must be hashed before
    ''' this call.
    ''' </summary>
    Private Declare Function CryptDeriveKey Lib "advapi32.dll" (ByVal hProv As IntPtr,
                                                       ByVal AlgId As Integer,
                                                       ByVal hHash As IntPtr,
                                                       ByVal dwFlags As Integer,
                                                       ByRef hKey As IntPtr) As Integer
    Private Declare Function CryptDestroyHash Lib "advapi32.dll" (ByVal hHash As IntPtr) As Integer

    Private Declare Function CryptDestroyKey Lib "advapi32.dll" (ByVal hKey As IntPtr) As Integer

    ''' <summary>
    ''' The data is worked on in place. pdwDataLen goes in as the plaintext length and comes back as
    ''' the output length, and dwBufLen is the capacity of the buffer.
    ''' </summary>
    Private Declare Function CryptEncrypt Lib "advapi32.dll" (ByVal hKey As IntPtr,
                                                     ByVal hHash As IntPtr,
                                                     ByVal Final As Integer,
                                                     ByVal dwFlags As Integer,
                                                     ByVal pbData As String,
                                                     ByRef pdwDataLen As Integer,
                                                     ByVal dwBufLen As Integer) As Integer
    ''' <summary>
    ''' There is no buffer-size argument, because decryption never grows the data. pdwDataLen goes
    ''' in as the ciphertext length and comes back as the plaintext length.
    ''' </summary>
    Private Declare Function CryptDecrypt Lib "advapi32.dll" (ByVal hKey As IntPtr,
                                              ByVal hHash As IntPtr,
                                              ByVal final As Integer,
                                              ByVal dwFlags As Integer,
                                              ByVal pbData As String,
                                              ByRef pdwDataLen As Integer) As Integer
    ''' <summary>
    ''' Despite its name, pdwDataLen is passed by value here and is simply the number of bytes to
    ''' hash.
    ''' </summary>
    Private Declare Function CryptHashData Lib "advapi32.dll" (ByVal hHash As IntPtr,
                                              ByVal pbData As String,
                                              ByVal pdwDataLen As Integer,
                                              ByVal dwFlags As Integer) As Integer
    Private Declare Function CryptReleaseContext Lib "advapi32.dll" (ByVal phProv As IntPtr,
                                                        ByVal dwFlags As Integer) As Integer

#End Region

    ''' <summary>
    ''' InitializeComponent creates every WithEvents control, so nothing may touch those fields
    ''' before it has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Web mode ("NTSWEB:port" in the start string): the program runs without a window and
    ''' answers on http://127.0.0.1:port/. A request's body is a command for the application
    ''' server; the answer is its reply (an empty body gets the connection state). False when the
    ''' port is missing or can't be taken.
    ''' </summary>
    Private Function AvviaWebServer() As Boolean
        Try
            ' Skips the seven-character prefix and keeps the first word without a trailing slash,
            ' so "NTSWEB:8080/ x" becomes "8080".
            Dim strPort As String = sParametri.Substring(7).Trim.Split(" "c)(0).TrimEnd("/"c)
            ' A zero, negative or non-numeric port returns False before any listener is created.
            If Not Integer.TryParse(strPort, nWsPort) OrElse nWsPort <= 0 Then Return False
            wsListener = New HttpListener
            ' Binds only to loopback, so the listener cannot be reached from other machines.
            ' HttpListener requires a prefix to end with a slash.
            wsListener.Prefixes.Add("http://127.0.0.1:" & nWsPort & "/")
            ' Start throws if the port is in use or the URL cannot be reserved, and the Catch then
            ' returns False. A port above 65535 makes Prefixes.Add throw the same way.
            wsListener.Start()
            oWebListener = wsListener
            bWsStarted = True
            thWebSocket = New System.Threading.Thread(AddressOf AscoltaWeb)
            ' A background thread does not keep the process alive once the form closes.
            thWebSocket.IsBackground = True
            thWebSocket.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub AscoltaWeb()
        bWsRunning = True
        Do While Not bWsStop
            Try
                ' Blocks until a request arrives, and throws once the listener is stopped or
                ' closed.
                Dim oContext As HttpListenerContext = wsListener.GetContext()
                Dim strRichiesta As String
                Using sr As New IO.StreamReader(oContext.Request.InputStream, System.Text.Encoding.UTF8)
                    strRichiesta = sr.ReadToEnd()
                End Using
                ' Invoke runs RispondiWeb on the UI thread and waits for its result. This lets it
                ' read lbStato and netStream there, and it means requests are answered one at a
                ' time, in order.
                Dim strRisposta As String = CStr(Me.Invoke(New Func(Of String, String)(AddressOf RispondiWeb), strRichiesta))
                Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(strRisposta)
                oContext.Response.ContentType = "text/plain; charset=utf-8"
                ' The length is set before the body is written, so the response is sent with a
                ' fixed length rather than in chunks.
                oContext.Response.ContentLength64 = data.Length
                oContext.Response.OutputStream.Write(data, 0, data.Length)
                oContext.Response.Close()
            Catch ex As Exception
                ' An error on a single request, such as a client dropping the connection, keeps
                ' the loop running. Only the stop flag or a listener that is no longer listening
                ' ends it.
                If bWsStop Or Not wsListener.IsListening Then Exit Do
            End Try
        Loop
        bWsRunning = False
    End Sub

    Private Function RispondiWeb(ByVal strRichiesta As String) As String
        ' ReadToEnd never returns Nothing, so Trim is safe to call. A blank body or a missing
        ' stream returns the status label text instead of calling the server.
        If strRichiesta.Trim = "" Or netStream Is Nothing Then Return lbStato.Text
        ' The command is passed unchanged to InviaRicevi, and whatever it returns becomes the HTTP
        ' body.
        Return InviaRicevi(strRichiesta)
    End Function

    ''' <summary>Removes the barcode-reader setting that the tablet detection reads.</summary>
    Private Sub DisinstallaReadBarcode()
        Try
            ' Opening with writable True is required for DeleteValue. OpenSubKey returns Nothing
            ' when the key does not exist, which is simply skipped.
            Dim oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(READBARCODE_ROOT, True)
            If oKey IsNot Nothing Then
                ' Passing False means a value that is already missing raises no exception.
                oKey.DeleteValue(READBARCODE_KEY, False)
                oKey.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, the call comes from finalisation, and managed components are
        ' left alone.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally makes sure the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
