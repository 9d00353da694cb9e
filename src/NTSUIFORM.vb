''' <summary>
''' A panel used as a screen surface. The constructor builds an empty shortcut table with three
''' modifier flags and text and code columns. Public fields hold modal state, an instance id, child
''' text, the control that had focus before a modal form, and a zoom factor. Clicking the panel
''' hides the soft keyboard. A Ctrl+Shift press hands the panel to the hosting frmMain's
''' CtrlShiftClick.
''' </summary>
Public Class NTSUIFORM
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Runs once per instance, so each panel owns its own table. AcceptChanges leaves the new,
    ''' empty schema with no pending changes.
    ''' </summary>
    Sub New()
        'setting per shortcuts() 
        dttShortCuts.Columns.Add("CTL", GetType(Boolean))
        dttShortCuts.Columns.Add("ALT", GetType(Boolean))
        dttShortCuts.Columns.Add("SHIFT", GetType(Boolean))
        dttShortCuts.Columns.Add("TESTO", GetType(String))
        dttShortCuts.Columns.Add("CODICE", GetType(String))
        dttShortCuts.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Only passes through to the base Enabled, so reading and setting behave as on a plain Panel.
    ''' </summary>
    Public Overloads Property Enabled As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property


    Public bModal As Boolean = False
    Public nIstanceID As Integer = 0
    Public strChildText As String = ""

    ''' <summary>
    ''' Public and set outside this class; the panel itself only declares it.
    ''' </summary>
    Public oCtrlFocusBeforeShowModalform As Control = Nothing

    ''' <summary>
    ''' Defaults to 1.4, where 1 would mean unscaled.
    ''' </summary>
    Public dPercZoom As Decimal = 1.4D

    Public dttShortCuts As New DataTable


    Private Sub UIFORM_Click(sender As Object, e As EventArgs) Handles Me.Click
        SoftKeyboard.hideKeyBoard()
    End Sub

    Private Sub NTSUIFORM_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown

        ' Fires only when exactly Ctrl and Shift are held, and only on a screen hosted by frmMain.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso Control.ModifierKeys <> (Keys.Alt) AndAlso TypeOf Me.FindForm Is frmMain Then
            CType(Me.FindForm, frmMain).CtrlShiftClick(Me)
        End If
    End Sub

End Class
