Imports System.Linq

''' <summary>
''' The main window's own jobs: open, keep settings, browse and clear a path, refresh the local
''' addresses.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub OpensWithItsListsFilledFromDefaults()
        ResetSettings()
        Dim form As frmMain = OpenWindow()

        Assert.Equal(AppContext.WindowTitle & S(-503802650), form.Text)
        Dim resolution As ComboBox = Find(Of ComboBox)(form, -503803330)
        Assert.Contains(S(-503797278), resolution.Items.Cast(Of String)())
        ' With settings reset, the default resolution is both offered in the list and selected.
        Assert.Equal(S(-503797278), resolution.Text)
        Assert.Equal(S(-503796824), Find(Of ComboBox)(form, -503800819).SelectedItem)
        ' Until a program path is browsed, the applications list holds only this one entry.
        Assert.Equal(New Object() {S(-503802137)}, Find(Of ComboBox)(form, -503802607).Items.Cast(Of Object)().ToArray())
        Assert.Equal(50, Find(Of TrackBar)(form, -503803167).Value)
        form.Close()
    End Sub

    <Fact>
    Public Sub KeepsWhatWasChosenUntilTheNextStart()
        ResetSettings()
        Dim resolution As String = "1024" & S(-503796728) & "768"
        Dim form As frmMain = OpenWindow()
        ' Closing the window saves these choices, and opening it again must restore each one.
        Find(Of TrackBar)(form, -503803202).Value = 70
        Find(Of CheckBox)(form, -503803115).Checked = True
        Find(Of ComboBox)(form, -503803330).Text = resolution
        Find(Of TextBox)(form, -503800509).Text = "motd"
        form.Close()

        form = OpenWindow()
        Assert.Equal(70, Find(Of TrackBar)(form, -503803202).Value)
        Assert.True(Find(Of CheckBox)(form, -503803115).Checked)
        Assert.Equal(resolution, Find(Of ComboBox)(form, -503803330).Text)
        Assert.Equal("motd", Find(Of TextBox)(form, -503800509).Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ClampsOrFallsBackOnBadStoredValues()
        ResetSettings()
        ' Each stored value is bad in its own way. A timeout of 5000 is clamped to 1000, -5 falls
        ' back to 50, a 24-character argument string gives way to the single default argument,
        ' "yes" does not tick the box, and an empty text gets the default.
        SaveSetting(AppContext.ApplicationName, S(-503796851), S(-503796808), "5000")
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797396), "-5")
        SaveSetting(AppContext.ApplicationName, S(-503796851), S(-503797567), New String("a"c, 24))
        SaveSetting(AppContext.ApplicationName, S(-503797261), S(-503797468), "yes")
        SaveSetting(AppContext.ApplicationName, S(-503796798), S(-503796770), String.Empty)
        Dim form As frmMain = OpenWindow()

        Assert.Equal(1000, AppContext.Services.SocketTimeout)
        Assert.Equal(50, Find(Of TrackBar)(form, -503803167).Value)
        Assert.Equal(New String() {S(-503797547)}, AppContext.Services.ExtraArguments)
        Assert.False(Find(Of CheckBox)(form, -503803115).Checked)
        Assert.Equal(S(-503792027), Find(Of TextBox)(form, -503800509).Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub BrowseAndClearChangeThePathAndTheApplications()
        ResetSettings()
        ' GetTempFileName creates a real empty file, so the browsed path exists. The file is
        ' deleted at the end.
        Dim program As String = Path.GetTempFileName()
        Dim form As frmMain = OpenWindow()
        Dim label As Label = Find(Of Label)(form, -503803461)
        Dim applications As ComboBox = Find(Of ComboBox)(form, -503802607)

        ' The dialog answer is armed before the click, because the dialog is modal and the click
        ' does not return until the dialog closes.
        ChooseInFileDialog(program)
        Click(form, -503803409)
        Assert.Equal(program, label.Text)
        ' Browsing adds a second entry built from two fixed parts.
        Assert.Equal(New Object() {S(-503802137), S(-503802179) & S(-503802308)}, applications.Items.Cast(Of Object)().ToArray())

        ' Clearing empties the path and drops the list back to its single default entry.
        Click(form, -503803456)
        Assert.Equal(String.Empty, label.Text)
        Assert.Equal(1, applications.Items.Count)
        form.Close()
        File.Delete(program)
    End Sub

    <Fact>
    Public Sub RefreshRefillsTheLocalAddresses()
        ResetSettings()
        Dim form As frmMain = OpenWindow()
        Dim localIp As ComboBox = Find(Of ComboBox)(form, -503800819)
        localIp.Items.Add("stale")

        ' Refresh rebuilds the list, so the added entry goes away and the default address is
        ' selected again.
        Click(form, -503800605)
        Assert.DoesNotContain("stale", localIp.Items.Cast(Of String)())
        Assert.Equal(S(-503796824), localIp.SelectedItem)
        form.Close()
    End Sub

    ''' <summary>
    ''' Answers the next file dialog as its user would: types the full path into the file name
    ''' box, which the window preset, and presses Open.
    ''' </summary>
    Private Shared Sub ChooseInFileDialog(ByVal fileName As String)
        ' A Windows Forms timer ticks on the UI thread's message loop. That loop keeps running
        ' while the modal dialog is open, so the handler can reach the dialog.
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' The open forms are copied to an array first, because pressing Open closes the
                ' dialog and changes the collection during the loop.
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If TypeOf dialog IsNot frmMain Then
                        ' The timer is stopped first so that only one dialog is answered.
                        timer.Stop()
                        ' The file name box is found by the text the window preset in it.
                        dialog.Controls.Cast(Of Control)().First(Function(c) c.Text = S(-503802846)).Text = fileName
                        dialog.AcceptButton.PerformClick()
                    End If
                Next
            End Sub
        timer.Start()
    End Sub

End Class
