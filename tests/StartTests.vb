Imports System.IO
Imports SytaVan

''' <summary>The start (frmMain_Shown, frmMain_Activated) and the connection profiles of Config.dll.</summary>
Public Class StartTests
    Private ReadOnly strConfig As String = Path.Combine(Application.StartupPath, "Config.dll")

    Private Function Avvia() As frmMain
        Dim frm As New frmMain
        AvviaSenzaArgomenti(frm)
        Return frm
    End Function

    <Fact>
    Public Sub StartShowsTheLoginPanelWithTheStylesAndTheProfilesOfConfigDll()
        Dim ds As New DataSet
        ds.Tables.Add("t_profili").Columns.AddRange({New DataColumn("idtablet"), New DataColumn("porta"), New DataColumn("pagina")})
        ds.Tables(0).Rows.Add("Demo", "127.0.0.1:8085", "")
        ds.Tables(0).Rows.Add("", "", "")
        ds.Tables(0).Rows.Add("Magazzino", "10.0.0.1:85", "")
        ds.Tables.Add("t_config").Columns.AddRange({New DataColumn("key"), New DataColumn("value")})
        ds.WriteXml(strConfig, XmlWriteMode.WriteSchema)

        Dim frm As frmMain = Avvia()

        Assert.True(frm.pnLogin.Visible)
        Assert.Equal({"Demo", "Magazzino"}, frm.liConfig.Items.Cast(Of String)())
        Assert.Equal(18, frm.cbStyle.Properties.Items.Count)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub WithoutConfigDllTheDialogOpensAndWhatItSavesIsFoundAtTheNextStart()
        File.Delete(strConfig)
        Dim frm As New frmMain
        Dim bAperto As Boolean = False
        Dim tm = QuandoSiApre(Function(f) TypeOf f Is frmConfig,
            Sub(f)
                Dim c As frmConfig = CType(f, frmConfig)
                bAperto = True
                c.edDescr0.Text = "Demo" : c.edServer0.Text = "127.0.0.1:8085" : c.edUser0.Text = "demo" : c.edPwd0.Text = "secret" : c.edParam0.Text = "APP1 APP2"
                c.ckTablet0.Checked = True
                c.edServer1.Text = "127.0.0.1:9999"
                c.edDescr2.Text = "Senza password" : c.edServer2.Text = "127.0.0.1:8085" : c.edUser2.Text = "demo"
                frm.cbStyle.Text = STYLEGREEN
                c.Close()
            End Sub)
        AvviaSenzaArgomenti(frm)
        tm.Stop()
        Assert.True(bAperto)
        Assert.Equal({"Demo", "Senza password"}, frm.liConfig.Items.Cast(Of String)())
        Assert.DoesNotContain("t_config", File.ReadAllText(strConfig))

        frm.Dispose()
        Dim frm2 As frmMain = Avvia()
        Assert.Equal({"Demo", "Senza password"}, frm2.liConfig.Items.Cast(Of String)())
        Assert.Equal(STYLEGREEN, frm2.cbStyle.Text)
        Dim strCampi As String = ""
        tm = QuandoSiApre(Function(f) TypeOf f Is frmConfig,
            Sub(f)
                Dim c As frmConfig = CType(f, frmConfig)
                strCampi = String.Join(",", c.edDescr0.Text, c.edServer0.Text, c.edUser0.Text, c.edPwd0.Text, c.edParam0.Text, c.ckTablet0.Checked)
                c.Close()
            End Sub)
        Chiama(frm2, "cmdConfig_Click", frm2, EventArgs.Empty)
        tm.Stop()
        Assert.Equal("Demo,127.0.0.1:8085,demo,secret,APP1 APP2,True", strCampi)
        frm2.Dispose()
    End Sub

    <Fact>
    Public Sub AStartStepThatFailsIsToldToTheUser()
        ' A file where the program keeps its screenshots: their folder cannot be made.
        Dim strCartella As String = Path.Combine(Application.StartupPath, "ScreenShot")
        If Directory.Exists(strCartella) Then Directory.Delete(strCartella, True)
        File.WriteAllText(strCartella, "")
        Try
            Using b As New Banco
                Assert.Contains("ScreenShot", b.Dialoghi.Single)
            End Using
        Finally
            File.Delete(strCartella)
        End Try
    End Sub
End Class
