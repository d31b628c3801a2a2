''' <summary>
''' The reset network box: the system tool (its stand-in, found on the search path) runs once and
''' the chosen launch goes on.
''' </summary>
Public Class NetworkResetTests

    <Fact>
    Public Sub TickedBoxRunsTheToolOnceThenLaunches()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim tool As String = Path.Combine(folder, S(-503802059))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NetworkTool.exe"), tool)
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & Path.PathSeparator & searchPath)
        ResetSettings()
        ' No service ticked, so the launch of the services entry starts nothing.
        SaveSetting(AppContext.ApplicationName, S(-503796851), S(-503797699), "0")
        Dim form As frmMain = OpenWindow()
        Dim box As CheckBox = Find(Of CheckBox)(form, -503802461)
        box.Checked = True

        Click(form, -503802587)
        Assert.False(box.Checked)
        Assert.Single(File.ReadAllLines(tool & ".log"))
        Assert.Equal(S(-503802003), Find(Of StatusStrip)(form, -503800494).Items(0).Text)
        form.Close()
        Environment.SetEnvironmentVariable("PATH", searchPath)
        Directory.Delete(folder, True)
    End Sub

End Class
