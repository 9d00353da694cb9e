Imports System.Reflection

''' <summary>
''' What the tests need to drive frmMain's own code: its private members, and the modal windows
''' (dialogs, message boxes, input boxes) that the code opens on the test's thread.
''' </summary>
Public Module Modali
    ''' <summary>Calls a member of obj by name, private ones included.</summary>
    Public Function Chiama(obj As Object, nome As String, ParamArray args() As Object) As Object
        Return obj.GetType().InvokeMember(nome, BindingFlags.InvokeMethod Or BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, obj, args)
    End Function

    ''' <summary>Reads a field of obj by name, private ones included.</summary>
    Public Function Campo(obj As Object, nome As String) As Object
        Return obj.GetType().GetField(nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(obj)
    End Function

    ''' <summary>
    ''' Starts frmMain as a start without arguments does: Show (its Shown event), then Activated,
    ''' which Xvfb without a window manager never raises. The test runner's own arguments, which
    ''' Shown reads as start parameters, are left out.
    ''' </summary>
    Public Sub AvviaSenzaArgomenti(frm As SytaVan.frmMain)
        frm.Show()
        frm.GetType().GetField("sParametri", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, "")
        Chiama(frm, "frmMain_Activated", frm, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each time an open window matches condizione (a dialog shown with ShowDialog, a message box,
    ''' an input box), azione runs on it, from a timer on the test's thread, which keeps ticking
    ''' inside the modal loop. Returns the timer: Stop it when the test is done.
    ''' </summary>
    Public Function QuandoSiApre(condizione As Func(Of Form, Boolean), azione As Action(Of Form)) As Timer
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso condizione(f) Then
                        azione(f)
                        Exit For
                    End If
                Next
            End Sub
        tm.Start()
        Return tm
    End Function

    ''' <summary>A left click released on c, with the mouse on it as a user's click has it.</summary>
    Public Sub ClicSu(c As Control)
        Cursor.Position = c.PointToScreen(New Point(5, 5))
        Chiama(c, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
    End Sub

    ''' <summary>A message box or input box: a modal window that is not one of the program's forms.</summary>
    Public Function EMessaggio(f As Form) As Boolean
        Return f.Modal AndAlso Not f.GetType().Namespace = "SytaVan"
    End Function

    ''' <summary>The text of a message box (its labels), to check what the program said.</summary>
    Public Function TestoDi(f As Form) As String
        Dim s As String = ""
        For Each c As Control In f.Controls
            s &= c.Text & " "
        Next
        Return s
    End Function
End Module
