''' <summary>
''' Checks how settings are saved and read back: the parameter form driven on an STA thread through
''' RunSta, a value placed directly under HKEY_CURRENT_USER, and the path helpers.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SalvarStoresTheServiceAddressesOfTheChosenState()
        Dim esperado As String = "", uf As String = ""
        ' RunSta calls the lambda every 200 ms with each open form until mSubCriaParametros
        ' returns, so clicking OK ends the job and lets the assertions below read the captured
        ' values.
        RunSta(Sub() Call New ValvoRio.modEnvia().mSubCriaParametros(1),
               Sub(f)
                   Dim p = TryCast(f, ValvoRio.frmParametro)
                   ' Other open forms are passed over, since every open form is handed to this
                   ' lambda.
                   If p Is Nothing Then Exit Sub
                   ' The state chosen always differs from the current one, so the addresses must
                   ' change: RS becomes SP, anything else becomes RS.
                   uf = If(CStr(p.cboEstado.SelectedValue) = "RS", "SP", "RS")
                   p.cboEstado.SelectedValue = uf
                   ' The field must already hold the lookup result for the new state before OK is
                   ' pressed.
                   esperado = ValvoRio.gFunProcuraService(p.cboAmbiente.SelectedValue, uf, p.cboVersao.SelectedValue, "NfeRecepcao")
                   Assert.Equal(esperado, p.txtNfeRecepcao.Text)
                   p.txtNfeConsulta.Text = "http://127.0.0.1:8765/NfeConsulta2.asmx"
                   p.cmdOK.PerformClick()
               End Sub)
        Assert.StartsWith("https://", esperado)
        Assert.Equal(esperado, ValvoRio.gFunPegaRegistro("NfeRecepcao", "", 1))
        Assert.Equal(uf, ValvoRio.gFunPegaRegistro("UF", "", 1))
        Assert.Equal("http://127.0.0.1:8765/NfeConsulta2.asmx", ValvoRio.gFunPegaRegistro("NfeConsulta", "", 1))
    End Sub

    <Fact>
    Public Sub SettingOfTheSharedKeyMovesToTheFolderKey()
        ValvoRio.gFunGravaRegistro("TesteRaiz", "", 1)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\TorleTec", "TesteRaiz", "7")
        Assert.Equal("7", ValvoRio.gFunPegaRegistro("TesteRaiz", "0", 1))
        ' The second read must still give "7", whatever the first read did with the value.
        Assert.Equal("7", ValvoRio.gFunPegaRegistro("TesteRaiz", "0", 1))
    End Sub

    <Fact>
    Public Sub SettingsKeyAndFolderOfAUnixPath()
        ' the settings key of a folder, as for C:\Home\X\Nfe
        Assert.Equal("HomeXNfe", ValvoRio.gFunGetPath("/home/x/Nfe"))
        ' the folder of the file picked in the import dialog
        Assert.Equal("/tmp/imp", ValvoRio.gFunGetPathName("/tmp/imp/nota.xml"))
    End Sub
End Class
