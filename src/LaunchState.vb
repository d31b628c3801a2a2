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
        Public ql, qm, qn, qo As String
    End Structure
    ''' <summary>Resolution, then software, windowed, backdrop, fps and spacedust (1 or 0), then the master, music and voice volumes.</summary>
    Public Structure Options
        Public qp As Size
        Public qq, qr, qs, qt, qu, qv, qw, qx As Integer
    End Structure
#End Region
#Region "Variables"
    Public nn As Hosts
    ''' <summary>File names and folders of the programs, indexed by role.</summary>
    Public no(), np() As String
    Public nq As Options
    Public nr As ProcessRole
#End Region
#Region "Methods"
    ''' <summary>
    ''' Writes the options into the chosen program's settings file and, for a client, fits its
    ''' layout file to the resolution. True when the program may start.
    ''' </summary>
    Public Function ns() As Boolean
        Dim folder As String = np(nr)
        Dim settings As New IniFile()
        Dim result As Boolean = settings.Load(folder & SettingsFile)
        If result Then
            Dim values() As Integer = {nq.qp.Width, nq.qp.Height, nq.qq, nq.qr, nq.qs, nq.qt, nq.qu, nq.qv, nq.qw, nq.qx}
            For index As Integer = 0 To UBound(values)
                settings.SetValue(OptionsSection, OptionKeys(index), values(index))
            Next
            Dim hostNames() As String = {nn.ql, nn.qm, nn.qn, nn.qo}
            For index As Integer = 0 To UBound(hostNames)
                settings.SetValue(HostsSection, HostKeys(index), hostNames(index), True)
            Next
            result = settings.Save()
        End If
        If result AndAlso nr < ProcessRole.services Then
            result = New LayoutLoader().ChooseVariant(CType(nr, LayoutLoader.DisplayMode), folder & LayoutFile, nq.qp)
        End If
        Return result
    End Function
#End Region
End Class
