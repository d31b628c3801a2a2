Imports System.IO

''' <summary>
''' Keeps the services to their player limit and away from addresses that sent bad requests, and
''' runs the system's network reset tool for the window.
''' </summary>
Public NotInheritable Class AddressGuard

#Region "Variables"
    ''' <summary>Player limit: how many addresses may use the services at once.</summary>
    Public PlayerLimit As Integer
    ''' <summary>Milliseconds an address stays counted after its last admission, or refused after its last bad request.</summary>
    Public HoldMilliseconds As Integer
    Private admitted As New Dictionary(Of String, Long)
    Private refused As New Dictionary(Of String, Long)
    Private clock As Stopwatch = Stopwatch.StartNew()
    Private toolPath As String
    Private tool As Process
#End Region
#Region "Methods"
    ''' <summary>
    ''' Admits the address when it is counted already or the limit leaves room.
    ''' </summary>
    Public Function Admit(ByVal address As String) As Boolean
        SyncLock admitted
            Dim now As Long = clock.ElapsedMilliseconds
            For Each entry As KeyValuePair(Of String, Long) In admitted.ToArray()
                If now - entry.Value >= HoldMilliseconds Then
                    admitted.Remove(entry.Key)
                End If
            Next
            If admitted.ContainsKey(address) OrElse admitted.Count < PlayerLimit Then
                admitted(address) = now
                Return True
            End If
        End SyncLock
        Return False
    End Function
    ''' <summary>
    ''' Whether the address is refused for a bad request.
    ''' </summary>
    Public Function IsRefused(ByVal address As String) As Boolean
        SyncLock refused
            Dim since As Long
            Return refused.TryGetValue(address, since) AndAlso clock.ElapsedMilliseconds - since < HoldMilliseconds
        End SyncLock
    End Function
    ''' <summary>
    ''' Records a bad request from the address.
    ''' </summary>
    Public Sub Refuse(ByVal address As String)
        SyncLock refused
            refused(address) = clock.ElapsedMilliseconds
        End SyncLock
    End Sub
    ''' <summary>
    ''' Looks for the network tool in the folders of the search path; True when found.
    ''' </summary>
    Public Function FindTool(ByVal toolName As String) As Boolean
        For Each folder As String In Environment.GetEnvironmentVariable("PATH").Split(Path.PathSeparator)
            toolPath = Path.Combine(folder, toolName)
            If File.Exists(toolPath) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Starts the tool found by FindTool.
    ''' </summary>
    Public Sub StartTool()
        tool = Process.Start(New ProcessStartInfo(toolPath) With {.UseShellExecute = False, .CreateNoWindow = True})
    End Sub
    ''' <summary>
    ''' Whether the tool has finished.
    ''' </summary>
    Public Function ToolExited() As Boolean
        Return tool.HasExited
    End Function
    ''' <summary>
    ''' Gives up on the tool and ends it.
    ''' </summary>
    Public Sub EndTool()
        tool.Kill()
    End Sub
#End Region
End Class
