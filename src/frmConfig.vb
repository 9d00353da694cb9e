''' <summary>
''' Launches an external admin executable for a server the user picks from ten text boxes. Entering
''' any of those boxes stores it in dbctrl, so the button reads the last box entered even after
''' focus moves to the button. A message appears instead if no box was entered or the box is empty.
''' OK only closes the form.
''' </summary>
Public Class frmConfig
	Private dbctrl As Control = Nothing

	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		Close()
	End Sub

    Private Sub edDBServerEnter(ByVal sender As Object, ByVal e As EventArgs) _
	Handles edServer9.Enter, edServer8.Enter, edServer7.Enter, edServer6.Enter, edServer5.Enter, edServer4.Enter, edServer3.Enter, edServer2.Enter, edServer1.Enter, edServer0.Enter

		dbctrl = CType(sender, Control)
	End Sub


	Private Sub CmdSbsadmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSbsadmin.Click
		Try
			If dbctrl Is Nothing Then
				MessageBox.Show(CType(Me, IWin32Window),
							  "Posizionarsi su di un server dove deve essere eseguito SBSADMIN.EXE.",
							  My.Resources.menuErrore,
							  MessageBoxButtons.OK,
							  MessageBoxIcon.Error)
				Return
			End If
			' An empty box gets the same message as no box at all.
			If dbctrl.Text = "" Then
				MessageBox.Show(CType(Me, IWin32Window),
							  "Posizionarsi su di un server dove deve essere eseguito SBSADMIN.EXE.",
							  My.Resources.menuErrore,
							  MessageBoxButtons.OK,
							  MessageBoxIcon.Error)
				Return
			End If
			' The server in the box is the program's argument.
			Process.Start("C:\Program Files (x86)\Common Files\IntegraNT\Shared\Library2017\SBSADMIN.exe", dbctrl.Text)
		Catch ex As Exception
			' Any failure starting the process is shown in full rather than rethrown.
			MessageBox.Show(CType(Me, IWin32Window), ex.ToString, My.Resources.menuErrore, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub
End Class
