''' <summary>
''' The program's shared parts: Initialize() makes them when the main window loads, Shutdown()
''' ends them when it closes.
''' </summary>
Public Module AppContext

#Region "Variables"
    ''' <summary>Application name the settings are stored under.</summary>
    Public ApplicationName As String
    ''' <summary>Window title.</summary>
    Public WindowTitle As String
    ''' <summary>Whether the services write to ServiceLog: only where its source is registered.</summary>
    Public UseEventLog As Boolean
    Public ServiceLog As EventLog
    Public Launch As LaunchState
    Public Services As HelperUtilities
    Public Selector As RandomSource
#End Region
#Region "Methods"
    Public Sub Initialize()
        ApplicationName = My.Application.Info.ProductName
        WindowTitle = My.Application.Info.Title
        Try
            UseEventLog = EventLog.SourceExists(ApplicationName)
        Catch
            UseEventLog = False
        End Try
        ServiceLog = New EventLog() With {.Source = ApplicationName}
        Selector = New RandomSource()
        Launch = New LaunchState()
        Services = New HelperUtilities()
    End Sub
    Public Sub Shutdown()
        Services.Dispose()
        ServiceLog.Dispose()
    End Sub
#End Region
End Module
