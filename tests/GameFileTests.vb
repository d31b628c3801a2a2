Imports System.Drawing
Imports System.Linq
Imports System.Text

''' <summary>
''' The parts that write a game's files: IniFile, LayoutLoader.ChooseVariant and the random
''' source behind its choice.
''' </summary>
Public Class GameFileTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random folder under
    ''' the temp path.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        AppContext.Initialize()
        Directory.CreateDirectory(folder)
    End Sub

    <Fact>
    Public Sub IniFileKeepsSectionsAndQuotedValues()
        Dim fileName As String = Path.Combine(folder, "game.ini")
        ' Video holds a number and a quoted value, and a second section, Old, follows it; the
        ' markers come from the same strings IniFile parses with.
        File.WriteAllLines(fileName, {S(-503799547) & "Video" & S(-503799523), "Width" & S(-503798423) & "640", "Title" & S(-503798423) & S(-503798416) & "a b" & S(-503798416), S(-503799547) & "Old" & S(-503799523), "Gone" & S(-503798423) & "1"})
        Dim settings As New IniFile()
        Assert.True(settings.Load(fileName))
        settings.SetValue("Video", "Width", 1280)
        settings.SetValue("Video", "Height", 1024)
        Assert.True(settings.RemoveValue("Video", "Title"))
        Assert.True(settings.RemoveSection("Old"))
        ' Save writes back to the path given to Load, and a new IniFile reads it again below.
        Assert.True(settings.Save())

        settings = New IniFile()
        Assert.True(settings.Load(fileName))
        Dim number As Integer
        Assert.True(settings.TryGetValue("Video", "Width", number))
        Assert.Equal(1280, number)
        Assert.True(settings.TryGetValue("Video", "Height", number))
        Assert.Equal(1024, number)
        Assert.False(settings.TryGetValue("Video", "Title", Nothing, False))
        ' Removing a section drops its keys along with it.
        Assert.False(settings.TryGetValue("Old", "Gone", number))
    End Sub

    <Fact>
    Public Sub IniFileKeepsGlobalSettingsAndComments()
        Dim fileName As String = Path.Combine(folder, "game" & S(-503799303))
        ' A comment line and two keys come before the first section header; those keys belong to
        ' the section named by String.Empty.
        File.WriteAllLines(fileName, {S(-503799310) & " note", S(-503799160) & S(-503798423) & "1", "Name" & S(-503798423) & "plain text", S(-503799547) & "Video" & S(-503799523), "Width" & S(-503798423) & "640"})
        Dim settings As New IniFile()
        Assert.True(settings.Load(fileName))
        settings.SetValue(String.Empty, "Name", "other text", False)
        settings.SetValue(String.Empty, "Added", "new text", False)
        Assert.True(settings.Save())

        Dim lines() As String = File.ReadAllLines(fileName)
        ' The reread comment shows that Save rewrites it as marker, spacer and the trimmed text,
        ' not as it was read.
        Assert.Equal(S(-503799310) & S(-503792027) & "note", lines(0))
        settings = New IniFile()
        Assert.True(settings.Load(fileName))
        Dim value As String = Nothing
        Assert.True(settings.TryGetValue(String.Empty, "Name", value, False))
        Assert.Equal("other text", value)
        Assert.True(settings.TryGetValue(String.Empty, "Added", value, False))
        Assert.Equal("new text", value)
        Assert.True(settings.TryGetValue("Video", "Width", value, False))
    End Sub

    <Fact>
    Public Sub IniFileRefusesBadLinesAndDuplicateKeys()
        Dim section As String = S(-503799547) & "Video" & S(-503799523)
        ' The three Width lines each repeat the Width=640 line above them; the other two lines
        ' lack "=" or a section end. Each one must make Load fail.
        For Each badLine As String In {"no equals sign", "Width" & S(-503798423) & "wide", "Width" & S(-503798423) & "1", S(-503799547)}
            Dim fileName As String = Path.Combine(folder, "bad.ini")
            File.WriteAllLines(fileName, {section, "Width" & S(-503798423) & "640", badLine})
            Dim settings As New IniFile()
            Assert.False(settings.Load(fileName))
            Assert.False(settings.Save())
            ' A failed Load leaves no source path, so Save has nowhere to write and returns False.
            Assert.True(settings.HasNoSourcePath())
        Next
    End Sub

    <Fact>
    Public Sub ChooseVariantKeepsALayoutThatNamesTheScreen()
        Dim fileName As String = Path.Combine(folder, "layout.dat")
        WriteLayout(fileName, SceneName(800, 600), SceneName(1280, 1024))
        Dim before() As Byte = File.ReadAllBytes(fileName)

        ' The file already has a scene named for 1280x1024, so ChooseVariant succeeds without
        ' touching a byte.
        Assert.True(New LayoutLoader().ChooseVariant(LayoutLoader.DisplayMode.Width800Max, fileName, New Size(1280, 1024)))
        Assert.Equal(before, File.ReadAllBytes(fileName))
    End Sub

    <Fact>
    Public Sub ChooseVariantAdaptsAWiderSceneToTheScreen()
        Dim fileName As String = Path.Combine(folder, "layout.dat")
        WriteLayout(fileName, SceneName(800, 600), SceneName(1024, 768))

        ' With no 1280x1024 scene, the 1024x768 scene's name is replaced by the screen's.
        Assert.True(New LayoutLoader().ChooseVariant(LayoutLoader.DisplayMode.Width800Max, fileName, New Size(1280, 1024)))
        Dim adapted() As Byte = File.ReadAllBytes(fileName)
        Assert.Contains(SceneName(1280, 1024), Encoding.UTF8.GetString(adapted))
        Assert.DoesNotContain(SceneName(1024, 768), Encoding.UTF8.GetString(adapted))
        ' A second call finds the name it wrote and leaves the file unchanged.
        Assert.True(New LayoutLoader().ChooseVariant(LayoutLoader.DisplayMode.Width800Max, fileName, New Size(1280, 1024)))
        Assert.Equal(adapted, File.ReadAllBytes(fileName))
    End Sub

    <Fact>
    Public Sub ChooseVariantRefusesSmallScreensAndShortFiles()
        Dim fileName As String = Path.Combine(folder, "layout.dat")
        WriteLayout(fileName, SceneName(800, 600), SceneName(1024, 768))
        Assert.False(New LayoutLoader().ChooseVariant(LayoutLoader.DisplayMode.Width800Min, fileName, New Size(640, 480)))
        ' The header and record end at byte 4034 and the two counts at 4042; each rectangle takes
        ' 30 bytes, so a 4095-byte cut ends inside the second rectangle.
        File.WriteAllBytes(fileName, File.ReadAllBytes(fileName).Take(4095).ToArray())
        Assert.False(New LayoutLoader().ChooseVariant(LayoutLoader.DisplayMode.Width800Max, fileName, New Size(1280, 1024)))
    End Sub

    <Fact>
    Public Sub RandomSourceRepeatsForTheSameSeedAndPicksWithinRange()
        ' Seed 42 must give the same four values twice, and seed 43 must give different ones.
        Dim first As New RandomSource(42UL), second As New RandomSource(42UL), other As New RandomSource(43UL)
        Dim firstValues() As ULong = Enumerable.Range(0, 4).Select(Function(i) first.NextUInt64()).ToArray()
        Assert.Equal(firstValues, Enumerable.Range(0, 4).Select(Function(i) second.NextUInt64()).ToArray())
        Assert.NotEqual(firstValues, Enumerable.Range(0, 4).Select(Function(i) other.NextUInt64()).ToArray())
        Assert.Equal(0, first.Pick(0))
        ' InRange is inclusive, so each of the 100 picks with bound 2 may be 0, 1 or 2.
        Assert.All(Enumerable.Range(0, 100).Select(Function(i) first.Pick(2)), Sub(value) Assert.InRange(value, 0, 2))
    End Sub

End Class
