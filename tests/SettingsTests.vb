Public Class SettingsTests

    <Fact>
    Public Sub SalvarStoresTheServiceAddresses()
        Dim seen As String = ""
        RunSta(Sub() Call New ValvoRio.modEnvia().mSubCriaParametros(1),
               Sub(f)
                   Dim p = TryCast(f, ValvoRio.frmParametro)
                   If p Is Nothing Then Exit Sub
                   seen = p.txtNfeRecepcao.Text
                   p.txtNfeConsulta.Text = "http://127.0.0.1:8765/NfeConsulta2.asmx"
                   p.cmdOK.PerformClick()
               End Sub)
        ' Load filled the addresses of the state, environment and version chosen in the combos.
        Assert.StartsWith("https://", seen)
        Assert.Equal("http://127.0.0.1:8765/NfeConsulta2.asmx", ValvoRio.gFunPegaRegistro("NfeConsulta", "", 1))
    End Sub
End Class
