' Scales pixel and font sizes for the screen DPI and toggles redraw of pnMain. NN multiplies a
' size by dF when ggDpi is set, else by nDpi/96, and NN2 divides by the same factor to convert
' back. NNFont scales fonts by dFFont. OnThreadException lets the user abort the application after
' an unhandled thread exception.
Imports System.Threading
Imports DevExpress.Skins
Imports SytaVan.StringProtection

Partial Public Class frmMain
    Inherits NTSFORM

    Dim ggDpi As Boolean
    Dim dF As Decimal
    Dim dFFont As Decimal
    Dim DRateo As Decimal
    Dim bDrawingSuspended As Boolean

    Public Sub SuspendDrawing()
        bDrawingSuspended = True
        ' Message 11 is WM_SETREDRAW; False stops pnMain repainting until ResumeDrawing sends
        ' True.
        SendMessage(Me.pnMain.Handle, 11, False, 0)
    End Sub

    Public Sub ResumeDrawing()
        bDrawingSuspended = False
        ' Re-enabling redraw does not repaint by itself, so Refresh follows.
        SendMessage(Me.pnMain.Handle, 11, True, 0)
        ' Refresh
        Me.pnMain.Refresh()
    End Sub

    Private Sub OnThreadException(ByVal sender As Object,
                                  ByVal t As ThreadExceptionEventArgs)
        Dim result As DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Exceptions whose text contains this table entry are ignored without a dialog.
        If t.Exception.ToString().Contains(StringTable.GetString(12972)) Then
            result = System.Windows.Forms.DialogResult.Ignore
        Else
            Dim sBox As String = StringTable.GetString(13122) +
                t.Exception.Message &
                StringTable.GetString(13318) + t.Exception.StackTrace
            result = MessageBox.Show(Me,
                        sBox, TTLMSG, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
        End If
        Try
        Catch
            Try
                MessageBox.Show(Me,
                            StringTable.GetString(13352), TTLMSG, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
            Finally
                Application.Exit()
            End Try

        End Try
        ' Retry and Ignore both return and leave the application running.
        If result = System.Windows.Forms.DialogResult.Abort Then
            Application.Exit()

        End If
    End Sub
    Public Function IsWin64Bit() As Boolean
        Dim ptrSize As Integer = 0
        ' 4 for 32-bit, 8 for 64-bit
        ptrSize = IntPtr.Size
        If ptrSize = 4 Then
            ' Return False for 32-bit
            Return False
        End If
        ' Otherwise return True for 64-bit
        Return True
    End Function

    Public Function NN(nIn As Integer) As Integer
        If nDpi > 96 Then
            If ggDpi Then
                Return nIn * dF
            End If
            ' At nDpi 144 the factor is 1.5, so NN(10) returns 15; the Decimal product is rounded
            ' to Integer on return.
            Return nIn * (nDpi / 96D)
        End If
        If ggDpi And DRateo > 1 Then
            Return nIn * dF
        End If
        Return nIn
    End Function
    Public Function NN2(nIn As Integer) As Integer
        If nDpi > 96 Then
            If ggDpi Then
                Return nIn / dF
            End If
            Return nIn / (nDpi / 96D)
        End If
        If ggDpi And DRateo > 1 Then
            Return nIn / dF
        End If
        Return nIn
    End Function
    Public Function NNFont(nIn As Integer) As Decimal
        Dim nRet As Decimal
        ' The result keeps fractions and is unchanged unless both conditions hold.
        If nDpi > 96 And ggDpi Then
            nRet = nIn * dFFont
        Else
            nRet = nIn
        End If

        Return nRet
    End Function


End Class
