''' <summary>
''' Smart-art popup shown beside a field or grid cell that has a smart art (frmMain.VisualizzaSmartArt).
''' lbNew asks the server for the field's pattern (Alt+F2), the quick search (Alt+F3) asks for its
''' zoom; both go through frmMain.CallSmartArt.
''' </summary>
Public Class BNTXTPOP
    Inherits Form

    Public lbNew As New Label
    Public lbZoom As New Label
    Private oCtrl As Control = Nothing
    Private oMain As frmMain = Nothing

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Size = New Size(48, 24)
        lbNew.SetBounds(0, 0, 24, 24)
        lbZoom.SetBounds(24, 0, 24, 24)
        lbNew.ImageAlign = ContentAlignment.MiddleCenter
        lbZoom.ImageAlign = ContentAlignment.MiddleCenter
        ' Framed, so the two buttons show even where their images are blank.
        lbNew.BorderStyle = BorderStyle.FixedSingle
        lbZoom.BorderStyle = BorderStyle.FixedSingle
        Controls.Add(lbNew)
        Controls.Add(lbZoom)
        AddHandler lbNew.Click, Sub() CallAltF2()
        AddHandler lbZoom.Click, Sub() CallAltF3()
    End Sub

    ''' <summary>The popup's own images, used when the server sends none for lbNew.</summary>
    Public Sub SetImage2015()
        lbNew.Image = My.Resources.CHECK_ICO_SMALL
        lbZoom.Image = My.Resources.iconfinder_Sort_Ascending_64
    End Sub

    Public Sub Init(ctrl As Control, frm As frmMain)
        oCtrl = ctrl
        oMain = frm
        ' Owned by the main window, so the window manager keeps it above that window.
        If Owner Is Nothing Then Owner = frm
    End Sub

    ''' <summary>nMode 0: the field is enabled; 2: read-only, so only the quick search is offered.</summary>
    Public Sub Visualizza(nMode As Integer, ctrl As Control)
        oCtrl = ctrl
        lbNew.Enabled = (nMode = 0)
        Show()
    End Sub

    Private Function FocusedColumn() As ZALLAVEXGridColumn
        If TypeOf oCtrl Is ZALLAVEXGrid Then Return CType(oCtrl, ZALLAVEXGrid).oView.FocusedColumn
        Return Nothing
    End Function

    Public Sub CallAltF2()
        If oMain Is Nothing OrElse Not lbNew.Enabled Then Exit Sub
        oMain.CallSmartArt(oCtrl, FocusedColumn(), ConstSmartArt.CONSTRICHIEDIPATTERN)
    End Sub

    Public Sub CallAltF3()
        If oMain Is Nothing Then Exit Sub
        oMain.CallSmartArt(oCtrl, FocusedColumn(), ConstSmartArt.CONSTRICERCAVELOCE)
    End Sub
End Class
