' Switches the custom controls on a form between editable and locked states, applies colours
' parsed from colon-separated text, and plays sounds that are fetched through InviaRicevi when
' they are not already on disk. SetEnable picks its behaviour from the control's exact runtime
' type name. Disabled check boxes and radio buttons take their background from the shared
' AppearanceColor field. PlaySound keeps downloaded sounds under the startup folder, so later
' calls for the same name read the local copy.
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraRichEdit
Imports Microsoft.Win32
Imports DevExpress.XtraPrinting
Imports System.IO
Imports System.Data.SqlClient
Imports SytaVan.SOLNONEXCore.MainConfig.UserInfo
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class frmMain
  Inherits NTSFORM
  ''' <summary>
  ''' Background given to check boxes and radio buttons when SetEnable disables them.
  ''' </summary>
  Private AppearanceColor As Color

  Public Sub SetEnable(ByVal ctrl As Control, ByVal bEnable As Boolean)
    ' The match is on the full type name string, so a subclass of a listed control, or any
    ' unlisted type, falls through and is left unchanged.
    Select Case ctrl.GetType.ToString
      Case "SytaVan.ZALLAVEXTextBox"
        If bEnable Then
          ' Memo text boxes toggle ReadOnly and TabStop instead of Enabled, so the control itself
          ' stays enabled while locked.
          If CType(ctrl, ZALLAVEXTextBox).bMemo Then
            CType(ctrl, ZALLAVEXTextBox).ReadOnly = False
            CType(ctrl, ZALLAVEXTextBox).TabStop = True
          Else
            ctrl.Enabled = True
          End If
          If CType(ctrl, ZALLAVEXTextBox).SOLNONEXTipo() = csSOLNONEXTextHyperLink Then ctrl.AllowDrop = True
          If Not CType(ctrl, ZALLAVEXTextBox).oCmdZoom Is Nothing Then CType(ctrl, ZALLAVEXTextBox).oCmdZoom.Enabled = True
        Else
          If CType(ctrl, ZALLAVEXTextBox).bMemo Then
            CType(ctrl, ZALLAVEXTextBox).ReadOnly = True
            CType(ctrl, ZALLAVEXTextBox).TabStop = False
          Else
            ctrl.Enabled = False
          End If
          ctrl.AllowDrop = False
          If Not CType(ctrl, ZALLAVEXTextBox).oCmdZoom Is Nothing Then CType(ctrl, ZALLAVEXTextBox).oCmdZoom.Enabled = False
          ' Locked text boxes are forced to black on white whatever colours were applied before.
          ctrl.ForeColor = Color.Black
          ctrl.BackColor = Color.White
        End If
      Case "SytaVan.ZALLAVEXRichTextBox"
        If bEnable Then
          ctrl.Enabled = True
          ctrl.AllowDrop = True
        Else
          ctrl.Enabled = False
          ctrl.AllowDrop = False
          ctrl.ForeColor = Color.Black
          ctrl.BackColor = Color.White
        End If
      Case "SytaVan.ZALLAVEXButton"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXPictureBox"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXCheckBox", "SytaVan.ZALLAVEXRadioButton"
        If bEnable Then
          ctrl.Enabled = True
          ctrl.BackColor = Color.Transparent
        Else
          ctrl.Enabled = False
          ctrl.BackColor = AppearanceColor
        End If
      Case "SytaVan.ZALLAVEXTabControl"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXTabPage"
        ctrl.Enabled = bEnable
        ' A tab page is also shown or hidden along with its enabled state.
        CType(ctrl, ZALLAVEXTabPage).SetVisible(bEnable)
      Case "SytaVan.ZALLAVEXComboBox"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXGroupBox"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXPanel"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXSplitter"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXGrid"
        ' While editable, a grid shows the new-item row at the bottom only if its view allows
        ' inserts, and column sort and filter are turned off; locking reverses both.
        CType(ctrl, ZALLAVEXGrid).oView.OptionsBehavior.Editable = bEnable
        If bEnable Then
          If CType(ctrl, ZALLAVEXGrid).oView.bAllowInsert Then CType(ctrl, ZALLAVEXGrid).oView.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
          CType(ctrl, ZALLAVEXGrid).oView.DisableColumnSortFilter()
        Else
          CType(ctrl, ZALLAVEXGrid).oView.OptionsView.NewItemRowPosition = NewItemRowPosition.None
          CType(ctrl, ZALLAVEXGrid).oView.EnableColumnSortFilter()
        End If
      Case "SytaVan.ZALLAVEXGridColumn"
        ctrl.Enabled = bEnable
      Case "SytaVan.ZALLAVEXListBox"
        ctrl.Enabled = bEnable
    End Select
  End Sub

  ''' <summary>
  ''' The colour text is "R:G:B:A", and Color.FromArgb takes alpha first, so element 3 goes first:
  ''' "255:0:0:255" gives opaque red. VB converts each string part to Integer on the call. Controls
  ''' named csNomeClasseCustomComponent are skipped.
  ''' </summary>
  Public Sub setBackColor(ByVal oCtrl As Control, ByVal strColor As String)
    If oCtrl.Name <> csNomeClasseCustomComponent Then
      Dim strRGBA() As String
      strRGBA = strColor.Split(":")
      If oCtrl.GetType.ToString = "SytaVan.ZALLAVEXButton" Then
        ' AndAlso keeps an empty string from reaching strRGBA(3), since splitting "" yields one
        ' element. Matching csZERO/csNO parts restore the default button look.
        If strColor.Trim <> "" AndAlso (strRGBA(3) <> csNO Or strRGBA(0) <> csZERO Or strRGBA(1) <> csZERO Or strRGBA(2) <> csZERO) Then
          CType(oCtrl, ZALLAVEXButton).Appearance.Options.UseBackColor = True
          ' A custom colour comes with a HotFlat border, and the default border returns with the
          ' default look.
          CType(oCtrl, ZALLAVEXButton).BorderStyle = BorderStyles.HotFlat
          CType(oCtrl, ZALLAVEXButton).Appearance.BackColor = Color.FromArgb(strRGBA(3), strRGBA(0), strRGBA(1), strRGBA(2))
        Else
          CType(oCtrl, ZALLAVEXButton).Appearance.Options.UseBackColor = False
          CType(oCtrl, ZALLAVEXButton).BorderStyle = BorderStyles.Default
        End If
      Else
        ' Empty or short colour text throws here, because strRGBA needs four elements.
        oCtrl.BackColor = Color.FromArgb(strRGBA(3), strRGBA(0), strRGBA(1), strRGBA(2))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Uses the same "R:G:B:A" order as setBackColor but has no empty-string guard.
  ''' </summary>
  Public Sub setForeColor(ByVal oCtrl As Control, ByVal strColor As String)
    Dim strRGBA() As String
    strRGBA = strColor.Split(":")
    oCtrl.ForeColor = Color.FromArgb(strRGBA(3), strRGBA(0), strRGBA(1), strRGBA(2))
  End Sub

  ''' <summary>
  ''' strValue is "path?name". If it has no "?", IndexOf returns -1 and Substring throws. The
  ''' extension is the last four characters of the path, so "sounds/ding.wav?alarm" gives strExt
  ''' ".wav" and a local file named "alarm.wav".
  ''' </summary>
  Public Sub PlaySound(ByRef oFrm As NTSUIFORM, ByVal ctrl As Control, ByVal strValue As String)
    Dim intPos As Integer = 0
    intPos = strValue.IndexOf("?"c)
    Dim strPath As String = strValue.Substring(0, intPos).Trim
    Dim strExt As String = strPath.Substring(strPath.Length - 4)
    Dim strFileName As String = strValue.Substring(intPos + 1)
    Dim strAppoggio As String = ""

    ' This rejects names containing path separators, so the file stays inside csSOLNONEXPath.
    If (strFileName & strExt).IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Exit Sub

    If File.Exists(Application.StartupPath & csSOLNONEXPath & strFileName & strExt) Then
      '.wav già presente sulla macchina locale... è normale
    Else
      Dim strIdRic As String = ""

      ' Request key joins form name, instance id and control name with csSOLNONEXSeparatore, then
      ' "???" and the path before the "?".
      strIdRic = oFrm.Name & csSOLNONEXSeparatore & oFrm.nIstanceID & csSOLNONEXSeparatore & ctrl.Name & "???" & strPath
      strAppoggio = InviaRicevi(strIdRic)
      intPos = strAppoggio.IndexOf(csSOLNONEXFileContent)
      If intPos > -1 Then
        ' Content starts six characters past where csSOLNONEXFileContent begins.
        strAppoggio = strAppoggio.Substring(intPos + 6)
      Else
        strAppoggio = ""
      End If
      If strAppoggio.Trim <> "" Then
        ' Reverses the transport substitutions for "&" and "+", and turns Chr(172) back into line
        ' feeds.
        strAppoggio = strAppoggio.Replace(csANDUrl, csAND).Replace(csPlusUrl, csPlus).Replace(Chr(172), Chr(10))
        Dim bytes As Byte() = New Byte(strAppoggio.Length - 1) {}

        ' Each character becomes one byte. Convert.ToByte throws OverflowException for any
        ' character above 255.
        For i As Integer = 0 To strAppoggio.Length - 1
          bytes(i) = Convert.ToByte(strAppoggio(i))
        Next

        Dim ms As New MemoryStream(bytes)

        File.WriteAllBytes(Application.StartupPath & csSOLNONEXPath & strFileName & strExt, bytes)
      End If
    End If
    ' If the download returned no content, no file exists and nothing plays.
    If File.Exists(Application.StartupPath & csSOLNONEXPath & strFileName & strExt) Then
      My.Computer.Audio.Play(Application.StartupPath & csSOLNONEXPath & strFileName & strExt)
    End If
  End Sub

End Class
