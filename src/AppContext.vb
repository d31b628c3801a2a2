''' <summary>
''' The program's shared parts: ly() makes them when the main window loads, lz() ends them when it
''' closes.
''' </summary>
Public Module AppContext

#Region "Variables"
    ''' <summary>Application name the settings are stored under.</summary>
    Public lr As String
    ''' <summary>Window title.</summary>
    Public ls As String
    ''' <summary>Whether the services write to the event log lu: only where its source is registered.</summary>
    Public lt As Boolean
    Public lu As EventLog
    Public lv As LaunchState
    Public lx As HelperUtilities
    Public Selector As RandomSource
#End Region
#Region "Methods"
    Public Sub ly()
        lr = My.Application.Info.ProductName
        ls = My.Application.Info.Title
        Try
            lt = EventLog.SourceExists(lr)
        Catch
            lt = False
        End Try
        lu = New EventLog() With {.Source = lr}
        Selector = New RandomSource()
        lv = New LaunchState()
        lx = New HelperUtilities()
    End Sub
    Public Sub lz()
        lx.Dispose()
        lu.Dispose()
    End Sub
#End Region
End Module
