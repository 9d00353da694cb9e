' Locates open child forms by form name and instance number, finds the form that owns a control,
' sends a stored procedure request to the server and then restores focus, and converts images to
' and from strings. TrovaFormAperto searches pnChild's direct children first, then every nested
' control through the recursive TrovaFormXX, and, while pnMenu is disabled, the forms held in
' lstChildZorder. LanciaStoredProcedure needs pnChild to hold at least one control, and treats
' Controls(0) as the current form.
Imports SytaVan.fg2PJi9rg2PZJTRibT.Jt2rFMj0rAJpW3F0FN

Partial Public Class frmMain
    Inherits NTSFORM

    Private bInRipristinoFocus As Boolean
    ''' <summary>
    ''' Forms kept in z-order, which TrovaFormAperto searches only while the menu panel is disabled.
    ''' </summary>
    Private lstChildZorder As List(Of FormOpen)

    ''' <summary>
    ''' Returns True and sets oForm on the first match. On an exception it shows the error, and the
    ''' function returns False, its default value, leaving oForm unchanged.
    ''' </summary>
    Private Function TrovaFormAperto(strFormName As String, nIstance As Integer, ByRef oForm As NTSUIFORM) As Boolean
        Try
            Dim f As Control
            '-- cerco prima nel child, normalmente ci sono tutte perchè non sono modali e vengono
            '-- oscurate da quella appena aperta che è modale. 
            '-- Modali possono esserci invece se appaiono delle msgbox
            For Each f In pnChild.Controls
                ' Direct children must match the name exactly. Instance numbers are compared as
                ' text, which gives the same result as comparing the integers.
                If f.Name = strFormName And CType(f, NTSUIFORM).nIstanceID.ToString = nIstance.ToString Then
                    oForm = CType(f, NTSUIFORM)
                    Return True
                End If
            Next

            Dim f2 As Control
            Dim oCtrl As Control = pnChild
            f2 = TrovaFormXX(oCtrl, strFormName, nIstance)
            If f2 IsNot Nothing Then
                oForm = CType(f2, NTSUIFORM)
                Return True
            End If
            ' With the menu disabled, each saved form is checked itself and then through its
            ' descendants, in list order, before the next form is tried.
            If Not pnMenu.Enabled Then
                Dim i As Integer
                For i = 0 To lstChildZorder.Count - 1
                    If lstChildZorder(i).Form.Name = strFormName And lstChildZorder(i).Form.nIstanceID.ToString = nIstance.ToString Then
                        oForm = lstChildZorder(i).Form
                        Return True
                    End If
                    oCtrl = lstChildZorder(i).Form
                    f2 = TrovaFormXX(oCtrl, strFormName, nIstance)
                    If f2 IsNot Nothing Then
                        oForm = CType(f2, NTSUIFORM)
                        Return True
                    End If
                Next
            End If
            Return False
        Catch e1 As Exception
            MessageBox.Show(Me, e1.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Searches depth first, testing each control before its children, so the first match in
    ''' collection order wins. The name test uses EndsWith, so a form named "xfrmA" matches "frmA".
    ''' Returns Nothing when nothing matches or oCtrlStart has no children.
    ''' </summary>
    Public Function TrovaFormXX(ByRef oCtrlStart As Control, strFormName As String, nIstance As Integer) As Control
        Dim w As Control = Nothing

        For Each c As Control In oCtrlStart.Controls
            '-- se è un form controllo che sia quello cercato
            If TypeOf c Is NTSUIFORM Then
                If c.Name.EndsWith(strFormName) And CType(c, NTSUIFORM).nIstanceID.ToString = nIstance.ToString Then Return c
            End If

            If c.Controls.Count > 0 Then
                w = TrovaFormXX(c, strFormName, nIstance)
                If w IsNot Nothing Then Return w
            End If

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the nearest ancestor whose type is exactly NTSUIFORM. The loop moves oCtlStart up
    ''' until its parent is that form.
    ''' </summary>
    Public Function FindFormFromControl(oCtlStart As Control) As NTSUIFORM
        If oCtlStart Is Nothing Then Return Nothing

        ' A control with no parent cannot be inside a form.
        If oCtlStart.Parent Is Nothing Then Return Nothing

        ' Matches only when the parent's runtime type is exactly SytaVan.NTSUIFORM, so a subclass
        ' is not matched. Reaching a control with no parent returns Nothing.
        While oCtlStart.Parent.GetType.ToString <> "SytaVan.NTSUIFORM"
            oCtlStart = oCtlStart.Parent
            If oCtlStart Is Nothing OrElse oCtlStart.Parent Is Nothing Then Return Nothing
        End While

        Return CType(oCtlStart.Parent, NTSUIFORM)
    End Function

#Region "LANCIO UNA STORED PROCEDURE E NE ESAMINO IL MESSAGGIO"

    Private Function LanciaStoredProcedure(strNome As String, nIstance As Integer) As Boolean

        Try
            ' The flag is cleared before the request is sent and its reply processed.
            bSospendiEventi = False

            Dim sMessage As String
            ' The message joins the procedure name, the instance number and the name again,
            ' separated and ended by fixed strings.
            sMessage = strNome & eSFm2vGuYq(3328) & nIstance & eSFm2vGuYq(3328) & strNome & eSFm2vGuYq(23840)
            Dim ris As String = InviaRicevi(sMessage)
            ProcessServerMessage(ris)

            If bInCreaChild Then
                ' se è un cambio strutturale gestisce quella funzionalità lasciando tutto lo stack dei form aperti e attivo in sessione.
            Else
                ' Outside a structural change, the first control in pnChild is treated as the
                ' active form, and its state change handler is called by hand.
                frmMain_ControlStateChanged(pnChild.Controls(0), Nothing)
            End If

            ' Focus returns to the control saved before a modal form was shown, and only when that
            ' control is not already focused. frmMain_GotFocus is then called directly with that
            ' control.
            If CType(pnChild.Controls(0), NTSUIFORM).oCtrlFocusBeforeShowModalform IsNot Nothing Then
                If Not CType(pnChild.Controls(0), NTSUIFORM).oCtrlFocusBeforeShowModalform.Focused Then
                    ' bInRipristinoFocus is True only around the Focus call, and the Finally clears it
                    ' even if Focus throws.
                    bInRipristinoFocus = True
                    Call CType(pnChild.Controls(0), NTSUIFORM).oCtrlFocusBeforeShowModalform.Focus()
                    bInRipristinoFocus = False
                    Call frmMain_GotFocus(CType(pnChild.Controls(0), NTSUIFORM).oCtrlFocusBeforeShowModalform, New EventArgs())
                End If
            End If
        Catch e1 As Exception
            MessageBox.Show(Me, e1.ToString, TTLMSG, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bInRipristinoFocus = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Empty input gives Nothing. After three substring replacements, each character becomes one
    ''' byte, so every character must have a code from 0 to 255, or Convert.ToByte throws. For
    ''' example, "AB" gives bytes 65 and 66, and the bytes must form a readable image.
    ''' </summary>
    Private Function IS_StringToImage(strImg As String) As Drawing.Image
        Dim imgRisultato As Drawing.Image
        If strImg <> "" Then
            strImg = strImg.Replace(eSFm2vGuYq(23286), eSFm2vGuYq(8798)).Replace(eSFm2vGuYq(23302), eSFm2vGuYq(14874)).Replace(eSFm2vGuYq(23858), eSFm2vGuYq(23874))

            Dim byteImg(strImg.Length - 1) As Byte
            Dim memoryStream As System.IO.MemoryStream
            Dim i1 As Integer
            For i1 = 0 To strImg.Length - 1
                byteImg(i1) = Convert.ToByte(strImg(i1))
            Next

            memoryStream = New System.IO.MemoryStream(byteImg)
            ' A copy, since an image read from a stream needs that stream, closed below.
            Using imgLetta As Drawing.Image = Image.FromStream(memoryStream)
                imgRisultato = New Bitmap(imgLetta)
            End Using
            memoryStream.Close()
            memoryStream.Dispose()
            memoryStream = Nothing
        Else
            imgRisultato = Nothing
        End If
        Return imgRisultato
    End Function

    ''' <summary>
    ''' Draws the image into a new Bitmap, saves it as PNG and returns a fixed prefix followed by
    ''' the Base64 of those bytes. Nothing gives an empty string.
    ''' </summary>
    Public Function IS_ImageToString(ByVal img As Image) As String
        If img Is Nothing Then Return ""
        Dim memoryStream As New System.IO.MemoryStream()
        Dim bm As New Bitmap(img)
        bm.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Png)
        bm.Dispose()
        Dim bytesPng As Byte() = memoryStream.ToArray()
        memoryStream.Close()
        memoryStream.Dispose()
        memoryStream = Nothing
        Return eSFm2vGuYq(23880) & System.Convert.ToBase64String(bytesPng)
    End Function

End Class
