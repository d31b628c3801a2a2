Imports System.Text

''' <summary>
''' Starting a game program from the window: its options written out, then the program started
''' in its own folder.
''' </summary>
Public Class LaunchTests

    <Fact>
    Public Sub StartWritesTheOptionsThenRunsTheClientInItsFolder()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim program As String = Path.Combine(folder, "GameHost.exe")
        ' The test later reads GameHost.log from this folder and expects the started program's
        ' process id on the first line and its working folder on the second.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GameHost.exe"), program)
        WriteSettings(Path.Combine(folder, "launcher.ini"), "Options")
        ' The layout file is seeded with the scene names for 800 by 600 and 1024 by 768. After the
        ' launch it must also hold the name for the chosen 1280 by 1024.
        WriteLayout(Path.Combine(folder, "layout.dat"), SceneName(800, 600), SceneName(1024, 768))
        ResetSettings()
        SaveSetting(AppContext.ApplicationName, S(-503802352), S(-503797642), program)
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797699), "1")
        ' The resolution is stored as width, separator, height. The launch must split it so that
        ' the Options section gets Width 1280 and Height 1024.
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797500), "1280" & S(-503796728) & "1024")
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797468), S(-503802368))
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797381), "70")
        Dim form As frmMain = OpenWindow()

        Click(form, -503802587)
        Dim settings As New IniFile()
        Assert.True(settings.Load(Path.Combine(folder, "launcher.ini")))
        ' Windowed 1 and MusicVolume 70 come from the "1" and "70" saved above. All four keys must
        ' read back as integers.
        For Each expected As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"Width", 1280}, {"Height", 1024}, {"Windowed", 1}, {"MusicVolume", 70}}
            Dim value As Integer
            Assert.True(settings.TryGetValue("Options", expected.Key, value))
            Assert.Equal(expected.Value, value)
        Next
        Dim host As String = Nothing
        Assert.True(settings.TryGetValue("Hosts", "Directory", host, True))
        ' This is the same value that the window selects by default in its local address list.
        Assert.Equal(S(-503796824), host)
        Assert.Contains(SceneName(1280, 1024), Encoding.UTF8.GetString(File.ReadAllBytes(Path.Combine(folder, "layout.dat"))))

        Dim log As String = Path.Combine(folder, "GameHost.log")
        ' The program is polled up to 50 times at 100 ms, about five seconds. If the log never
        ' appears, ReadAllLines throws and the test fails.
        For wait As Integer = 1 To 50
            If File.Exists(log) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim lines() As String = File.ReadAllLines(log)
        ' The started program is killed before the folder is checked, so it does not outlive a
        ' failing assertion.
        Process.GetProcessById(CInt(lines(0))).Kill()
        Assert.Equal(folder, lines(1))
        form.Close()
    End Sub

End Class
