' Runs the main form's start-up. Shown reads the command line into sParametri and sets the tablet,
' test, DPI and screen-scale state. It also fills the skin list and builds the empty menu tables.
' Activated then uses what is left of sParametri either to log in automatically or to show the
' login panel. sParametri is shared state used up in steps: Shown strips /MAX and the NTSAWP: and
' NTSWEB: prefixes, ImpostaStileAvvio removes the style markers, and Activated clears it after
' calling the connect handler, so later activations do not connect again.
Imports DevExpress.XtraEditors
Imports System.IO


Partial Public Class frmMain
    Inherits NTSFORM

  Private oLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
  Private dsMenu As New DataSet
  Private lFormOpen As List(Of FormOpen)
  Private sParametri As String = ""
  Private bTest As Boolean
  Private nScala As Decimal
  Private oWebListener As System.Net.HttpListener

  Private Sub frmMain_Shown(ByVal e As Object, ByVal m As EventArgs) Handles Me.Shown
    ' Any failure skips all the remaining start-up steps and is shown to the user.
    Try

      cmdDisconnetti.Visible = False

      pnLogin.Parent = Me
      pnLogin.BringToFront()
      pnLogin.Top = (Me.Height / 2) - (pnLogin.Height / 2)
      pnLogin.Left = (Me.Width / 2) - (pnLogin.Width / 2)
      cbProfili.Visible = False
      cbProfili.Enabled = False

      Dim nQta As Integer
      ' Count - 1 is the last index, so with no arguments the loop does not run and sParametri
      ' stays empty; each argument is followed by TRIS, which later code searches for as the
      ' separator.
      nQta = My.Application.CommandLineArgs.Count - 1
      For i As Integer = 0 To nQta
        sParametri = sParametri & My.Application.CommandLineArgs(i) & TRIS
      Next
      ' /MAX is taken out before the prefix checks below, so they see only the rest of the text.
      If sParametri.Contains("/MAX") Then
        sParametri = sParametri.Replace("/MAX", "")
        pnLeft.Visible = False
        pcWait.Parent = Me
        pcWait.Top = 0
        pcWait.Left = 0
      End If

      sParametri = sParametri.Trim()
      If sParametri.ToUpper.StartsWith("NTSAWP:") Then
        ' Substring(8) drops eight characters: the seven of NTSAWP: and the one after them.
        sParametri = sParametri.Substring(8)
        If sParametri.EndsWith("/") Then
          sParametri = sParametri.Substring(0, sParametri.Length - 1)
        End If
      End If

      ' In web mode the form stops here. If the server fails to start, the process is killed. If
      ' it starts, Activated hides the window; what follows the port is a start string, with
      ' which the rest of start-up goes on and Activated logs in, else the rest is skipped.
      If sParametri.ToUpper.StartsWith("NTSWEB:") Then
        If Not AvviaWebServer() Then
          DisinstallaReadBarcode()

          Process.GetCurrentProcess.Kill()
        Else
          sParametri = If(sParametri.Contains(TRIS), sParametri.Substring(sParametri.IndexOf(TRIS) + 1).Trim(), "")
          If sParametri = "" Then Exit Sub
        End If
      End If

      ' Any parameter left means Activated logs in automatically, so the manual login panel is not
      ' shown.
      If sParametri.Trim() <> "" Then
        pnLogin.Visible = False
      End If

      pcSolnonex.Visible = False

      AddHandler Application.ThreadException, AddressOf OnThreadException

      Dim nSmTabletPc As Integer = 86

      ' GetSystemMetrics with SM_TABLETPC (86) is non-zero on a tablet PC. A registry value of NO
      ' under READBARCODE_ROOT turns tablet mode off again, and a registry error leaves it on.
      bTabletPc = GetSystemMetrics(nSmTabletPc)
      If bTabletPc Then
        Try
          Dim oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(READBARCODE_ROOT, False)
          If Not oKey Is Nothing Then
            Dim sVal As String
            sVal = oKey.GetValue(READBARCODE_KEY)
            oKey.Close()
            oKey = Nothing
            If sVal = "NO" Then
              bTabletPc = False
            End If
          End If
        Catch ex As System.Exception

        End Try
      End If

      ' The major file version is appended to TTLMSG, the title of the message boxes shown below.
      TTLMSG &= TRIS & FileVersionInfo.GetVersionInfo(MyBase.GetType.Module.FullyQualifiedName).FileMajorPart.ToString
      strVersioneFile = FileVersionInfo.GetVersionInfo(MyBase.GetType.Module.FullyQualifiedName).FileVersion

      bTest = False
      Try
        ' A path starting with a backslash is the root of the current drive. The file only acts as
        ' a switch, and it must be under 1,000,000 bytes to turn test mode on.
        If File.Exists("\Test.txt") Then
          Dim fi As New FileInfo("\Test.txt")
          If fi.Length < 1000000 Then
            bTest = True
          End If
        End If
      Catch ex As System.Exception

      End Try

      cmdBarLogin.Visible = False

      Dim gr As Graphics = Me.CreateGraphics()
      nDpi = (gr.DpiX)

      ' Screen scale is the primary screen height over 768, rounded to four places: 900 pixels
      ' gives 1.171875, rounded to 1.1719.
      nRapportoSchermo = Screen.PrimaryScreen.Bounds.Height
      nRapportoSchermo = nRapportoSchermo / 768
      nRapportoSchermo = Math.Round(nRapportoSchermo, 4)

      gr.Dispose()

      If nDpi > 96 Then
        cbProfili.Properties.Buttons(0).Width = NN(16)
        cbStyle.Properties.Buttons(0).Width = NN(16)

        ImpostaIconaStdCheck(ckReset)
      End If

      frmAuto = New FRM__AUTO
      frmAuto.Name = "Automatismi"
      frmAuto.Visible = False
      frmAuto.Parent = Me

      nFontMolt = 0
      nFontRid = 0

      ' Si assume 96 dpi come minimo: ogni 25% in più aggiungo 0,05 e tolgo 0,1
      Dim nPasso As Decimal = 1
      ' Traced: at 96 DPI the loop never runs, so both factors become 1 below. At 120 DPI (ratio
      ' 1.25) it runs once, giving 1 and 0.8. At 144 DPI (1.5) it runs twice, giving 1.05 and 0.7.
      Do While nPasso < CDec(nDpi) / 96
        If nPasso < 1.25 Then
          nFontMolt = 1
          nFontRid = 0.8
        Else
          nFontMolt += 0.05D
          nFontRid -= 0.1D
        End If
        nPasso += 0.25D
      Loop
      If nFontMolt = 0 Then
        nFontMolt = 1
        nFontRid = 1
      End If

      ' At 144 DPI on a 900-pixel screen, nFontMolt becomes 1.05 x 1.1719 = 1.230495.
      nFontMolt *= nRapportoSchermo
      nFontRid *= nRapportoSchermo

      pcWait.Image = My.Resources.Attesa

      Me.MinimumSize = New Size(1024, 768)
      Me.WindowState = FormWindowState.Maximized
      Me.Top = 0
      Me.Left = 0

      nScala = 1
      ' The check uses the working area, which leaves out the taskbar, and it only warns; start-up
      ' carries on.
      If Screen.PrimaryScreen.WorkingArea.Height < 720 Then
        MessageBox.Show(Me, "La risoluzione del monitor attualmente impostata è inferiore allo standard minimo richiesto (1280x768)" & vbCrLf & Screen.PrimaryScreen.WorkingArea.Width & " x " & Screen.PrimaryScreen.WorkingArea.Height, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If

      DevExpress.UserSkins.BonusSkins.Register()
      oLookAndFeel = New DevExpress.LookAndFeel.DefaultLookAndFeel
      oLookAndFeel.LookAndFeel.UseWindowsXPTheme = False
      oLookAndFeel.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
      oLookAndFeel.LookAndFeel.SkinName = ""

      ' Extra skins come from .vvv assemblies next to the executable. A load failure is ignored,
      ' and only the other registered skins remain.
      Try
        If File.Exists(Application.StartupPath & "\" & STYLENTS & ".vvv") Then
          DevExpress.Skins.SkinManager.Default.RegisterAssembly(System.Reflection.Assembly.LoadFrom(Application.StartupPath & "\" & STYLENTS & ".vvv"))
        End If
        If File.Exists(Application.StartupPath & "\" & STYLELIGHT & ".vvv") Then
          DevExpress.Skins.SkinManager.Default.RegisterAssembly(System.Reflection.Assembly.LoadFrom(Application.StartupPath & "\" & STYLELIGHT & ".vvv"))
        End If
      Catch ex As System.Exception

      End Try

      cbStyle.Properties.Items.Clear()

      cbStyle.Properties.Items.Add(STYLE64)
      cbStyle.Properties.Items.Add(STYLEBANK)
      cbStyle.Properties.Items.Add(STYLEBASIC)
      cbStyle.Properties.Items.Add(STYLEBLACK)
      cbStyle.Properties.Items.Add(STYLEBLUE)
      cbStyle.Properties.Items.Add(STYLEDARKBLUE)
      cbStyle.Properties.Items.Add(STYLEBLUEREVOLUTION)
      cbStyle.Properties.Items.Add(STYLEBLUEPRINT)
      cbStyle.Properties.Items.Add(STYLECHRISTMAS)
      cbStyle.Properties.Items.Add(STYLECOFFE)
      cbStyle.Properties.Items.Add(STYLEEASTERN)
      cbStyle.Properties.Items.Add(STYLEELLIPSE)
      cbStyle.Properties.Items.Add(STYLEFOGGYDAY)
      cbStyle.Properties.Items.Add(STYLEFRESH)
      cbStyle.Properties.Items.Add(STYLEGREEN)
      cbStyle.Properties.Items.Add(STYLEHM)
      cbStyle.Properties.Items.Add(STYLELILIAN)
      cbStyle.Properties.Items.Add(STYLEMONEYTWINS)
      ' Only registered skins whose names start with STYLENTS or STYLELIGHT are added, and the
      ' Contains check keeps each name once.
      If File.Exists(Application.StartupPath & "\" & STYLENTS & ".vvv") Or File.Exists(Application.StartupPath & "\" & STYLELIGHT & ".vvv") Then
        For Each cst As DevExpress.Skins.SkinContainer In DevExpress.Skins.SkinManager.Default.Skins
          If cst.SkinName.StartsWith(STYLENTS) Or cst.SkinName.StartsWith(STYLELIGHT) Then
            If Not cbStyle.Properties.Items.Contains(cst.SkinName) Then
              cbStyle.Properties.Items.Add(cst.SkinName)
            End If
          End If
        Next
      End If

      DevExpress.Skins.SkinManager.DisableFormSkins()
      ' The style handler is called directly so the current skin is applied now. ImpostaStileAvvio
      ' must come after the list is filled, because it selects by index within it.
      cbStyle.Text = oLookAndFeel.LookAndFeel.SkinName
      cbStyle_SelectedValueChanged(cbStyle, Nothing)

      ImpostaStileAvvio()

      ' The menu tables are rebuilt from scratch on every start.
      dsMenu.Tables.Clear()
      dsMenu.Tables.Add(New DataTable)
      dsMenu.Tables(0).TableName = "FOGLIA"
      dsMenu.Tables(0).Columns.Add("FOCLASSE", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("FONOMETAB", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("FONOMENUOVO", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("FODESCRI", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("NOMEMENU", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("BMP", GetType(System.String))
      dsMenu.Tables(0).Columns.Add("ORDERMENU", GetType(System.String))

      dsMenu.Tables.Add(New DataTable)
      dsMenu.Tables(1).TableName = "SMDE"

      dsMenu.Tables(1).Columns.Add("KEYCODE", GetType(System.String))
      dsMenu.Tables(1).Columns.Add("NOMEREP", GetType(System.String))


      liChilds.Visible = False
      lbMenu.Visible = False
      lstChildZorder = New List(Of FormOpen)
      Me.Text = TTLMSG & (IIf(IsWin64Bit, Trim(NTSCORE.Python.STRFREE(959)), TRIS)).ToString & " Versione " & FileVersionInfo.GetVersionInfo(MyBase.GetType.Module.FullyQualifiedName).FileVersion

      pnMain.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
      pnScroll.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left

      pnMain.Size = Me.ClientSize
      pnScroll.Size = Me.ClientSize

      ' On a tablet the main panel is made taller and the form is set to scroll.
      If bTabletPc Then
        Me.AutoScroll = True
        pnMain.Height = pnMain.Height + NN(400)
      End If

      dtAvvio = Date.Now

      bInReadBarcode = False

      ' Both folders are created first because the enumeration below would throw on a missing
      ' folder.
      If Not Directory.Exists(Application.StartupPath & "\Report") Then
        Directory.CreateDirectory(Application.StartupPath & "\Report")
      End If
      If Not Directory.Exists(Application.StartupPath & "\ScreenShot") Then
        Directory.CreateDirectory(Application.StartupPath & "\ScreenShot")
      End If

      Dim sFile As String
      For Each sFile In Directory.EnumerateFiles(Application.StartupPath & "\Report")
        Dim dl As New FileInfo(sFile)
        ' Reports not accessed for two months are deleted; a file that cannot be deleted stays
        ' until the next start.
        If dl.LastAccessTime < Date.Now.AddMonths(-2) Then
          Try
            File.Delete(sFile)
          Catch ex As System.Exception

          End Try
        End If
      Next

      CreaDtEdit()

    Catch ex As Exception
      MessageBox.Show(Me, ex.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Try

  End Sub

  ''' <summary>
  ''' Makes dtEdit a zero-size date editor outside the tab order, using the form font for its text,
  ''' dropdown and header. It routes DateTimeChanged to TXcall_EditValueChanged, and each call
  ''' attaches one more handler.
  ''' </summary>
  Public Sub CreaDtEdit()
    dtEdit.Height = 0
    dtEdit.Width = 0
    dtEdit.Top = 0
    dtEdit.Left = 0
    dtEdit.TabStop = False
    dtEdit.Properties.Appearance.Font = Me.Font
    dtEdit.Properties.Appearance.Options.UseFont = True
    dtEdit.Properties.AppearanceDropDown.Font = Me.Font
    dtEdit.Properties.AppearanceDropDown.Options.UseFont = True
    dtEdit.Properties.AppearanceDropDownHeader.Font = Me.Font
    dtEdit.Properties.AppearanceDropDownHeader.Options.UseFont = True
    AddHandler dtEdit.DateTimeChanged, AddressOf TXcall_EditValueChanged
  End Sub

  ''' <summary>
  ''' Takes the style markers out of sParametri. STYLESTARTUP loads ntsbanner.gif into the banner,
  ''' and STYLETOUSE followed by a number selects that index in cbStyle. Every error is ignored, so
  ''' a bad marker only leaves the style as it was.
  ''' </summary>
  Private Sub ImpostaStileAvvio()
    Try
      If sParametri.Contains(STYLESTARTUP) Then
        sParametri = sParametri.Replace(STYLESTARTUP, "")
        If File.Exists(Application.StartupPath & "\ntsbanner.gif") Then
          Try
            pcSolnonex.Image = System.Drawing.Image.FromFile(Application.StartupPath & "\ntsbanner.gif")
          Catch ex As System.Exception

          End Try
        End If
      End If
      pcSolnonex.Visible = True
      If sParametri.Contains(STYLETOUSE) Then
        ' The number starts six characters past the marker and runs to the next TRIS or the end.
        ' With 20 styles listed, 3 selects the fourth style, while an empty or non-numeric value
        ' gives -1 and selects nothing.
        Dim i As Integer = sParametri.IndexOf(STYLETOUSE) + 6
        Dim j As Integer = sParametri.IndexOf(TRIS, i)
        If j = -1 Then
          j = sParametri.Length
        End If
        If (j - i) > 0 AndAlso IsNumeric(sParametri.Substring(i, j - i)) Then
          j = sParametri.Substring(i, j - i)
        Else
          j = -1
        End If
        ' The marker and its number are removed because any text left would make Activated try an
        ' automatic login.
        sParametri = sParametri.Replace(STYLETOUSE & j.ToString, "")
        If j > -1 AndAlso j < cbStyle.Properties.Items.Count Then
          cbStyle.SelectedIndex = j

        End If
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Font multiplier and reduction factors, computed in Shown from the DPI and the screen height.
  ''' </summary>
  Dim nFontMolt As Decimal
  Dim nFontRid As Decimal

  Dim nRapportoSchermo As Decimal
  Dim dtAvvio As Date
  Dim bTabletPc As Boolean


  ''' <summary>
  ''' Runs on every activation, so both the system-menu item and the automatic login are guarded
  ''' against repeating.
  ''' </summary>
  Private Sub frmMain_Activated(ByVal e As Object, ByVal m As EventArgs) Handles Me.Activated
    Try
      ' A running web listener means headless mode, so the window stays hidden and out of the
      ' taskbar. ShowInTaskbar comes first: changing it recreates the window, which would show it
      ' again. A start string left by Shown then logs in as below, in the hidden window.
      If Not oWebListener Is Nothing Then
        Me.ShowInTaskbar = False
        Me.Visible = False
        If sParametri.Trim() = "" Then Exit Sub
      End If
      Dim hmenu As IntPtr
      hmenu = GetSystemMenu(MyBase.Handle(), False)

      Dim nItems As Integer
      nItems = GetMenuItemCount(hmenu)

      ' Flag 1024 (MF_BYPOSITION) puts the item at the top of the system menu with id 1001. The
      ' item of an earlier activation is removed first (flag 0, MF_BYCOMMAND), so it is there once.
      RemoveMenu(hmenu, 1001, 0)
      InsertMenu(hmenu, 0, 1024, 1001, "Informazioni &Versione")

      If sParametri.Trim() <> "" Then
        MostraLogin(False)
        If sParametri.StartsWith(TASTO_SEL_PROFILO) Then
          ' The number after the first three characters is 1-based, and 0 also means the first
          ' profile: with three profiles, 2 selects index 1 and 4 is refused. Out of range,
          ' sParametri is kept and the next activation tries again; a non-numeric value throws
          ' into the empty Catch.
          If cbProfili.Properties.Items.Count > 0 AndAlso cbProfili.Properties.Items.Count >= CInt(sParametri.Substring(3)) AndAlso CInt(sParametri.Substring(3)) >= 0 Then
            If CInt(sParametri.Substring(3)) = 0 Then
              cbProfili.SelectedIndex = 0
            Else
              cbProfili.SelectedIndex = CInt(sParametri.Substring(3)) - 1
            End If
            Me.Refresh()

            cmdConn_Click(cmdConn, EventArgs.Empty)
            ' As for the start string, clearing the parameters stops later activations from
            ' connecting again.
            sParametri = ""
          End If
        Else
          ' /NTSPROF: is replaced by TRIS, the same separator used between joined arguments.
          sParametri = sParametri.Replace("/NTSPROF:", TRIS)
          If sParametri.ToUpper.StartsWith("NTSAWP:" & My.Application.Info.Version.Major & "") Then
            sParametri = sParametri.Substring(8)
          End If
          If sParametri.Trim() <> "" Then
            Me.Refresh()
            ' The profile combo stays visible only for /USER: parameters. It is shown again if the
            ' connect button is still enabled after the connect handler runs.
            If Not sParametri.ToUpper.StartsWith("/USER:") Then
              cbProfili.Visible = False
            End If
            cmdConn_Click(cmdConn, EventArgs.Empty)
            If cmdConn.Enabled Then
              cbProfili.Visible = True
            End If
            sParametri = ""
          End If
        End If
      Else
        pcSolnonex.Visible = True
        ' Without parameters the login panel is shown; if MostraLogin returns False, the
        ' configuration screen opens instead.
        If Not MostraLogin(False) Then
          cmdConfig_Click(cmdConfig, Nothing)
        End If
      End If
      pnChild.BackgroundImageLayout = ImageLayout.Stretch
      pnChild.BackgroundImage = My.Resources.Sfondo
    Catch ex As Exception
    Finally
      ' Finally runs even after Exit Sub or an error, so the banner is visible after every
      ' activation, web mode included.
      pcSolnonex.Visible = True
    End Try

  End Sub

End Class
