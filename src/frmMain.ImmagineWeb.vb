' Puts images and simple values on controls of a form driven by a server. SetImage takes an image
' reference and looks for a PNG in a local cache folder under the startup path. On a miss it asks
' the server through InviaRicevi, decodes the reply, saves it to the cache, and then assigns the
' image in the way that suits each control type. SetSelectedIndex, SetChecked, WebNavigate and
' WebDocText each apply one string value to a tab control, a check box or radio button, or a web
' browser.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Partial Public Class frmMain
    Inherits NTSFORM
    ''' <summary>
    ''' Reset to False by SetImage just before each image request it sends through InviaRicevi.
    ''' </summary>
    Dim bLongPacketRec As Boolean

    ''' <summary>
    ''' Resolves strImage to an image and attaches it to ctrl. Only strings that start with
    ''' cIMMAGINE yield an image; any other string reaches the clearing branch at the end. bImgCkOn
    ''' picks the checked or unchecked picture for check boxes, radio buttons and grids.
    ''' </summary>
    Public Sub SetImage(ByRef oFrm As NTSUIFORM, ByVal ctrl As Control, ByVal strImage As String, ByVal bImgCkOn As Boolean)
        Dim nPosDati As Integer = 0
        Dim strImgName As String = ""
        Dim img As System.Drawing.Image = Nothing
        Dim nCurSX As Integer = 0
        Dim strTVImg As String = ""
        ctrl.BackgroundImageLayout = ImageLayout.Center

        ' Tree view references carry a node index before the first "_" and the real reference
        ' after the Chr(185) separator. For example, "4_" + separator + rest gives nCurSX = 4 and
        ' strImage = rest. If there is no "_", Substring(0, -1) throws.
        If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXTreeView" Then
            nCurSX = CType(strImage.Substring(0, strImage.IndexOf("_"c)), Integer)
            strImage = strImage.Substring(strImage.IndexOf(Chr(185) + "") + 1)
        End If

        If strImage.StartsWith(cIMMAGINE) Then
            ' Drops the first character of the reference. For example, a remaining "a/b c" becomes
            ' the cache name "a_bc".
            strImgName = strImage.Substring(1)
            ' Characters a file name may not hold become "_", and spaces are dropped.
            strImgName = strImgName.Replace("\", "_").Replace("/", "_").Replace(":", "_").Replace("*", "_").Replace("?", "_").Replace("""", "_").Replace("<", "_").Replace(">", "_").Replace("|", "_").Replace(" ", "")
            ' strImage is cleared here because it is reused below to hold the server reply.
            strImage = ""
            ' A cached file means no server round trip. The same path is rebuilt at each use
            ' below, so all of them must stay identical.
            If File.Exists(Application.StartupPath + csSOLNONEXPath + strImgName + cIMMAGINE_EXT) Then
                'Verifica data ultimo accesso
                Try
                    Dim fInf As FileInfo
                    fInf = New FileInfo(Application.StartupPath + csSOLNONEXPath + strImgName + cIMMAGINE_EXT)
                    ' The access time is rewritten at most once a day. Any IO error is swallowed
                    ' so that the cached file still loads.
                    If fInf.LastAccessTime < Date.Now.AddDays(-1) Then
                        'Aggiorna Data Ultimo Accesso
                        fInf.LastAccessTime = Date.Now
                    End If
                Catch
                End Try

                img = Image.FromFile(Application.StartupPath + csSOLNONEXPath + strImgName + cIMMAGINE_EXT)
            Else
                'Ricevo dal server web...
                strTVImg = ""
                If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXCheckBox" Or ctrl.GetType().ToString() = "SytaVan.ZALLAVEXRadioButton" Then
                    If bImgCkOn Then
                        strTVImg = ""
                    Else
                        strTVImg = ""
                    End If
                End If

                If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXGrid" Then
                    If bImgCkOn Then
                        strTVImg = ""
                    Else
                        strTVImg = ""
                    End If
                End If

                Dim strRichiesta As String = ""
                ' A request for the form itself ends with the form name after the image marker. A
                ' request for a child control ends with strTVImg and a separator.
                If ctrl.GetType().ToString().EndsWith("NTSUIFORM") Then
                    strRichiesta = oFrm.Name + cSH + CType(oFrm.nIstanceID, String) + cSH + oFrm.Name + cIMMAGINE_RICHIESTA + ctrl.Name
                Else
                    strRichiesta = oFrm.Name + cSH + CType(oFrm.nIstanceID, String) + cSH + ctrl.Name + cIMMAGINE_RICHIESTA + strTVImg + cSH
                End If

                If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXTreeView" Then
                    ' Tree view requests also append the node index taken from the reference.
                    strRichiesta = strRichiesta + nCurSX.ToString()
                End If

                Me.bLongPacketRec = False
                ' Blocks until the server answers.
                strImage = InviaRicevi(strRichiesta)
                nPosDati = strImage.IndexOf(cIMMAGINE_DATI)
                If nPosDati > -1 Then
                    ' Keeps only the text that lies a fixed offset past the data marker. A reply
                    ' without the marker leaves an empty payload.
                    strImage = strImage.Substring(nPosDati + 7)
                Else
                    strImage = ""
                End If

                img = IS_StringToImage(strImage)

                If Not img Is Nothing Then
                    Dim bmpImg As New System.Drawing.Bitmap(img)
                    ' Saved as PNG through a Bitmap copy, whatever cIMMAGINE_EXT is. Later calls
                    ' for the same name then take the cache branch at the file check above.
                    bmpImg.Save(Application.StartupPath + csSOLNONEXPath + strImgName + cIMMAGINE_EXT, System.Drawing.Imaging.ImageFormat.Png)
                    bmpImg.Dispose()
                    bmpImg = Nothing
                    Try
                        Dim fInf As FileInfo
                        fInf = New FileInfo(Application.StartupPath + csSOLNONEXPath + strImgName + cIMMAGINE_EXT)
                        ' Stamps the new file so that the daily check above treats it as fresh.
                        fInf.LastAccessTime = Date.Now    'setto data ultimo Accesso
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If

        ' Dispatch compares the exact runtime type name. A subclass of one of these controls
        ' matches none of the branches and falls through to the final button cast.
        If Not img Is Nothing Then
            'Bisogna amorevolmente spacchettare
            If ctrl.Parent.Name.EndsWith(csBar) Then
                ctrl.BackgroundImage = img

                CType(ctrl, ZALLAVEXButton).Image = img
                CType(ctrl, ZALLAVEXButton).ImageLocation = ImageLocation.MiddleCenter
                CType(ctrl, ZALLAVEXButton).Appearance.TextOptions.VAlignment = VertAlignment.Bottom
                CType(ctrl, ZALLAVEXButton).Appearance.Options.UseTextOptions = True
                CType(ctrl, ZALLAVEXButton).Appearance.Options.UseImage = True
            Else
                If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXTreeView" Then
                    ' The list size is raised only while the list is still empty, because changing
                    ' ImageSize on a WinForms ImageList discards the images it holds. For example,
                    ' a 16x16 list whose first image is 24 high becomes 24x24, and later images
                    ' are scaled to that size.
                    If CType(ctrl, ZALLAVEXTreeView).ImageList.Images.Count = 0 And CType(ctrl, ZALLAVEXTreeView).ImageList.ImageSize.Height < img.Height Then
                        CType(ctrl, ZALLAVEXTreeView).ImageList.ImageSize = New System.Drawing.Size(img.Height, img.Height)
                    End If
                    ' Images are appended with an empty key. A node's index is therefore set by
                    ' the order of SetImage calls, not by nCurSX.
                    CType(ctrl, ZALLAVEXTreeView).ImageList.Images.Add("", img)
                Else
                    If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXCheckBox" Then
                        If bImgCkOn Then
                            CType(ctrl, ZALLAVEXCheckBox).Properties.PictureChecked = img
                        Else
                            CType(ctrl, ZALLAVEXCheckBox).Properties.PictureUnchecked = img
                        End If
                        ' UserDefined makes the editor draw the pictures set above instead of the
                        ' standard check glyph.
                        CType(ctrl, ZALLAVEXCheckBox).Properties.CheckStyle = CheckStyles.UserDefined
                    Else
                        If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXRadioButton" Then
                            If bImgCkOn Then
                                CType(ctrl, ZALLAVEXRadioButton).Properties.PictureChecked = img
                            Else
                                CType(ctrl, ZALLAVEXRadioButton).Properties.PictureUnchecked = img
                            End If
                            CType(ctrl, ZALLAVEXRadioButton).Properties.CheckStyle = CheckStyles.UserDefined
                        Else
                            If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXGrid" Then
                                If bImgCkOn Then
                                    CType(CType(ctrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ckOn = img
                                Else
                                    CType(CType(ctrl, ZALLAVEXGrid).DefaultView, ZALLAVEXGridView).ckOff = img
                                End If
                            Else
                                If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXPictureBox" Then
                                    ' A Text equal to cIMMAGINE_ADATTA acts as a one-time flag to
                                    ' fit the image. It is cleared so that the flag is not shown
                                    ' as text.
                                    If ctrl.Text = cIMMAGINE_ADATTA Then
                                        'questo è + grande: non proporzionato... va riscalata
                                        ctrl.Text = ""
                                        If CType(ctrl, ZALLAVEXPictureBox).SOLNONEXEdit Then
                                            CType(ctrl, ZALLAVEXPictureBox).SOLNONEXEdit_Reset()
                                        Else
                                            If CType(ctrl, ZALLAVEXPictureBox).Properties.SizeMode = PictureSizeMode.Clip Then
                                                ' Bitmap(img, w, h) stretches to the control's size
                                                ' and does not keep the aspect ratio.
                                                CType(ctrl, ZALLAVEXPictureBox).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                            Else
                                                CType(ctrl, ZALLAVEXPictureBox).Image = img
                                            End If
                                        End If
                                    Else
                                        If CType(ctrl, ZALLAVEXPictureBox).Properties.SizeMode = PictureSizeMode.Clip Then
                                            ' In Clip mode the image is shrunk only when one of
                                            ' its sides is larger than the control. For example,
                                            ' 120x40 into 100x50 is stretched to 100x50, while
                                            ' 80x40 is kept as it is.
                                            If img.Height > ctrl.Height Or img.Width > ctrl.Width Then
                                                CType(ctrl, ZALLAVEXPictureBox).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                            Else
                                                CType(ctrl, ZALLAVEXPictureBox).Image = img
                                            End If
                                        Else
                                            CType(ctrl, ZALLAVEXPictureBox).Image = img
                                        End If
                                    End If
                                Else
                                    If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXButton" Then
                                        CType(ctrl, ZALLAVEXButton).Appearance.Options.UseTextOptions = True
                                        CType(ctrl, ZALLAVEXButton).Appearance.Options.UseImage = True
                                        If ctrl.Text = cIMMAGINE_ADATTA Then
                                            'questo è + grande: non proporzionato... va riscalata
                                            ctrl.Text = ""
                                            CType(ctrl, ZALLAVEXButton).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                        Else
                                            If img.Height > ctrl.Height Or img.Width > ctrl.Width Then
                                                CType(ctrl, ZALLAVEXButton).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                            Else
                                                CType(ctrl, ZALLAVEXButton).Image = img
                                            End If
                                        End If
                                        ' With no caption the image is centred; otherwise it sits
                                        ' to the left of the text.
                                        If CType(ctrl, ZALLAVEXButton).Text = "" Then
                                            CType(ctrl, ZALLAVEXButton).ImageLocation = ImageLocation.MiddleCenter
                                        Else
                                            CType(ctrl, ZALLAVEXButton).ImageLocation = ImageLocation.MiddleLeft
                                        End If
                                        ' Large buttons (at least NN(100) on either side) get a
                                        ' flat, borderless look so that the image fills them.
                                        If ctrl.Height >= NN(100) Or ctrl.Width >= NN(100) Then
                                            CType(ctrl, ZALLAVEXButton).LookAndFeel.UseDefaultLookAndFeel = False
                                            CType(ctrl, ZALLAVEXButton).LookAndFeel.Style = LookAndFeelStyle.Flat
                                            CType(ctrl, ZALLAVEXButton).BorderStyle = BorderStyles.NoBorder
                                            ' ToArgb() = 0 means the back colour is unset or fully
                                            ' transparent black. Only in that case is white
                                            ' forced, so an explicit colour is kept.
                                            If CType(ctrl, ZALLAVEXButton).Appearance.BackColor.ToArgb() = 0 Then
                                                CType(ctrl, ZALLAVEXButton).Appearance.BackColor = System.Drawing.Color.White
                                                CType(ctrl, ZALLAVEXButton).Appearance.BackColor2 = System.Drawing.Color.White
                                                CType(ctrl, ZALLAVEXButton).Appearance.BorderColor = System.Drawing.Color.White
                                            End If
                                            ' Draws white pixels at the bottom-left corner of the
                                            ' button image itself. When the image was not resized,
                                            ' that image is the same object that was loaded or
                                            ' decoded above.
                                            Dim gr As Graphics = System.Drawing.Graphics.FromImage(CType(ctrl, ZALLAVEXButton).Image)
                                            gr.DrawRectangle(Pens.White, 0, CType(ctrl, ZALLAVEXButton).Image.Height - 1, 1, 1)
                                            gr.Dispose()
                                        End If
                                    Else
                                        If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXPanel" Then
                                            CType(ctrl, ZALLAVEXPanel).BackColor = Color.Transparent
                                            CType(ctrl, ZALLAVEXPanel).BackgroundImage = img
                                            CType(ctrl, ZALLAVEXPanel).BackgroundImageLayout = ImageLayout.Stretch
                                            CType(ctrl, ZALLAVEXPanel).LookAndFeel.UseWindowsXPTheme = True
                                            CType(ctrl, ZALLAVEXPanel).LookAndFeel.UseDefaultLookAndFeel = False
                                            CType(ctrl, ZALLAVEXPanel).LookAndFeel.Style = LookAndFeelStyle.Flat
                                            ' Only direct child panels are made transparent;
                                            ' deeper panels keep their colour.
                                            For Each childCtrl As Control In CType(ctrl, ZALLAVEXPanel).Controls
                                                If childCtrl.GetType().ToString() = "SytaVan.ZALLAVEXPanel" Then
                                                    CType(childCtrl, ZALLAVEXPanel).BackColor = Color.Transparent
                                                End If
                                            Next
                                        Else
                                            If ctrl.GetType().ToString().EndsWith("Label") Then
                                                'ho meno altezza
                                                If img.Height = 20 And ctrl.Height = 26 Then
                                                    CType(ctrl, Label).Image = img
                                                Else
                                                    CType(ctrl, Label).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                                End If
                                            Else
                                                ' Any remaining control type is cast to ZALLAVEXButton
                                                ' and throws if it is not one.
                                                CType(ctrl, ZALLAVEXButton).Image = New System.Drawing.Bitmap(img, ctrl.Width, ctrl.Height)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            'Elimino eventuale immagine dell'oggetto
            ctrl.BackgroundImage = Nothing
            'PATCH: Opero solo su bottone...
            If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXButton" Then
                ' Reached when no image was resolved: the reference lacked the prefix, or neither
                ' the cache nor the server gave one. Only buttons have their image removed.
                CType(ctrl, ZALLAVEXButton).Image = Nothing

                'PATCH: Devo ripristinare codice originale per standard bottone, poich se ho cambiato stilre con immagine il .NET applicava codice proprio per skin
                CType(ctrl, ZALLAVEXButton).LookAndFeel.UseDefaultLookAndFeel = True
                ' Undoes the flat, borderless look that the large-button branch may have set.
                CType(ctrl, ZALLAVEXButton).LookAndFeel.Style = LookAndFeelStyle.Skin
                CType(ctrl, ZALLAVEXButton).BorderStyle = BorderStyles.Default
                CType(ctrl, ZALLAVEXButton).Appearance.BackColor = System.Drawing.Color.Transparent
                CType(ctrl, ZALLAVEXButton).Appearance.BackColor2 = System.Drawing.Color.Transparent
                CType(ctrl, ZALLAVEXButton).Appearance.BorderColor = System.Drawing.Color.Transparent
            End If
        End If

    End Sub
    ''' <summary>
    ''' Selects a page by name, first as given and then prefixed with the owning form's name. For
    ''' example, page "Dati" on form "frmX" is tried as "frmX_Dati". Controls that are not tab
    ''' controls are ignored.
    ''' </summary>
    Public Sub SetSelectedIndex(ByVal ctrl As Control, ByVal strPageName As String)
        If ctrl.GetType().ToString() <> "SytaVan.ZALLAVEXTabControl" Then
            Exit Sub
        End If

        Dim currG As Control = CType(ctrl, ZALLAVEXTabControl)(strPageName)
        If currG Is Nothing Then
            Dim curFRM As NTSUIFORM = FindFormFromControl(ctrl)
            currG = CType(ctrl, ZALLAVEXTabControl)(curFRM.Name + "_" + strPageName)
        End If
        If Not currG Is Nothing Then
            CType(ctrl, ZALLAVEXTabControl).SelectedTabPage = CType(currG, ZALLAVEXTabPage)
            ' nLastPage records the selected index so the tab control's own code can compare
            ' against it later.
            CType(ctrl, ZALLAVEXTabControl).nLastPage = CType(ctrl, ZALLAVEXTabControl).SelectedTabPageIndex
        Else
            ' An unknown page name is kept in strPageFocusedstartup rather than dropped, so the
            ' tab control can select it later.
            CType(ctrl, ZALLAVEXTabControl).strPageFocusedstartup = strPageName
        End If
    End Sub
    ''' <summary>
    ''' The VB string-to-Boolean conversion accepts "True"/"False" and numeric text, where "0" is
    ''' False and any other number is True. Other text throws InvalidCastException. Any control that
    ''' is not a check box is cast to a radio button.
    ''' </summary>
    Public Sub SetChecked(ByVal ctrl As Control, ByVal strValue As String)
        If ctrl.GetType().ToString() = "SytaVan.ZALLAVEXCheckBox" Then
            CType(ctrl, ZALLAVEXCheckBox).Checked = CType(strValue, Boolean)
        Else
            CType(ctrl, ZALLAVEXRadioButton).Checked = CType(strValue, Boolean)
        End If
    End Sub
    ''' <summary>
    ''' Stops any load in progress, then clears the URL on blank input or navigates to an absolute
    ''' URI. Before the URI is built, csANDUrl and csPlusUrl are replaced with csAND and csPlus.
    ''' Relative or malformed text throws UriFormatException, which is shown in a message box rather
    ''' than propagated.
    ''' </summary>
    Public Sub WebNavigate(ByVal ctrl As Control, ByVal strValue As String)
        Try
            CType(ctrl, ZALLAVEXWebBrowser).Stop()
            If strValue.Trim() = "" Then
                CType(ctrl, ZALLAVEXWebBrowser).Url = Nothing
            Else
                CType(ctrl, ZALLAVEXWebBrowser).Url = New System.Uri(strValue.Replace(csANDUrl, csAND).Replace(csPlusUrl, csPlus), UriKind.Absolute)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the browser's content with the HTML in strValue, after the same token replacement
    ''' as WebNavigate. Errors are shown in a message box.
    ''' </summary>
    Public Sub WebDocText(ByVal ctrl As Control, ByVal strValue As String)
        Try
            CType(ctrl, ZALLAVEXWebBrowser).Stop()
            strValue = strValue.Replace(csANDUrl, csAND).Replace(csPlusUrl, csPlus)
            If CType(ctrl, ZALLAVEXWebBrowser).Document Is Nothing Then
                ' Navigating to about:blank is how a browser that has never loaded a page is meant
                ' to get a Document.
                CType(ctrl, ZALLAVEXWebBrowser).Url = New System.Uri("about:blank")
            End If
            ' OpenNew(False) starts a fresh document without keeping the old history entry.
            ' Content is then written directly when there is no body yet, or set as the body's
            ' inner HTML when there is.
            CType(ctrl, ZALLAVEXWebBrowser).Document.OpenNew(False)
            If CType(ctrl, ZALLAVEXWebBrowser).Document.Body Is Nothing Then
                CType(ctrl, ZALLAVEXWebBrowser).Document.Write(strValue)
            Else
                CType(ctrl, ZALLAVEXWebBrowser).Document.Body.InnerHtml = strValue
            End If
            CType(ctrl, ZALLAVEXWebBrowser).Refresh()
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
