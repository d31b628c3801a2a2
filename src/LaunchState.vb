''' <summary>
''' The chosen program and the options the window hands to it.
''' </summary>
Public NotInheritable Class LaunchState

#Region "Constants"
    ' The game's settings file and layout file in the program's folder, and the names the options
    ' are written under.
    Private Const SettingsFile As String = "launcher.ini"
    Private Const LayoutFile As String = "layout.dat"
    Private Const OptionsSection As String = "Options"
    Private Const HostsSection As String = "Hosts"
    Private Shared ReadOnly OptionKeys() As String = {"Width", "Height", "Software", "Windowed", "Backdrop", "Fps", "Spacedust", "MasterVolume", "MusicVolume", "VoiceVolume"}
    Private Shared ReadOnly HostKeys() As String = {"Directory", "Gamespy", "Http", "Irc"}
#End Region
#Region "Structures"
    ''' <summary>Hosts of the directory, Gamespy, HTTP and IRC services.</summary>
    Public Structure Hosts
        Public Directory, Gamespy, Http, Irc As String
    End Structure
    ''' <summary>Software, Windowed, Backdrop, Fps and Spacedust hold 1 or 0.</summary>
    Public Structure Options
        Public Resolution As Size
        Public Software, Windowed, Backdrop, Fps, Spacedust, MasterVolume, MusicVolume, VoiceVolume As Integer
    End Structure
#End Region
#Region "Variables"
    Public ServiceHosts As Hosts
    ''' <summary>File names and folders of the programs, indexed by role.</summary>
    Public FileNames(), Folders() As String
    Public GameOptions As Options
    Public Role As ProcessRole
#End Region
#Region "Methods"
    ''' <summary>
    ''' Writes the options into the chosen program's settings file and, for a client, fits its
    ''' layout file to the resolution. True when the program may start.
    ''' </summary>
    Public Function WriteGameFiles() As Boolean
        Dim folder As String = Folders(Role)
        Dim settings As New IniFile()
        Dim result As Boolean = settings.Load(folder & SettingsFile)
        If result Then
            Dim values() As Integer = {GameOptions.Resolution.Width, GameOptions.Resolution.Height, GameOptions.Software, GameOptions.Windowed, GameOptions.Backdrop, GameOptions.Fps, GameOptions.Spacedust, GameOptions.MasterVolume, GameOptions.MusicVolume, GameOptions.VoiceVolume}
            For index As Integer = 0 To UBound(values)
                settings.SetValue(OptionsSection, OptionKeys(index), values(index))
            Next
            Dim hostNames() As String = {ServiceHosts.Directory, ServiceHosts.Gamespy, ServiceHosts.Http, ServiceHosts.Irc}
            For index As Integer = 0 To UBound(hostNames)
                settings.SetValue(HostsSection, HostKeys(index), hostNames(index), True)
            Next
            result = settings.Save()
        End If
        If result AndAlso Role < ProcessRole.services Then
            result = New LayoutLoader().ChooseVariant(CType(Role, LayoutLoader.DisplayMode), folder & LayoutFile, GameOptions.Resolution)
        End If
        Return result
    End Function
#End Region
End Class
