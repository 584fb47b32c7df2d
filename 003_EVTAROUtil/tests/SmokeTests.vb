Public Class SmokeTests
    <Fact>
    Public Sub LoadApp_TaoTepCauHinh()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim app As New clsMyApp With {.AppStartupPath = dir}
        app.LoadApp()
        Assert.True(File.Exists(Path.Combine(dir, clsMyApp.CONFIG_FILE)))
        Assert.Equal("0", app.glbTuDongLayIP_VNACCS)
    End Sub
End Class
