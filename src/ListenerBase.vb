Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Shared lifecycle for a listener on one port: subclasses supply the port and the socket setup,
''' and State plus Socket decide whether it counts as listening.
''' </summary>
Public MustInherit Class ListenerBase
#Region "Enums"
    Protected Enum ConnectionState
        Listening = 0
        Terminated = 1
        Restarting = 2
    End Enum
#End Region
#Region "Variables"
    Protected State As ConnectionState
    Protected LocalAddress As IPAddress
    Protected Socket As SocketWrapper
#End Region
#Region "Properties"
    Protected MustOverride ReadOnly Property ListenPort As Integer
#End Region
#Region "Methods"
    ''' <summary>
    ''' Starts listening on the address; True when the service listens.
    ''' </summary>
    Public Function Start(ByVal address As IPAddress) As Boolean
        ' Address and state are set before the overrides run, because StartListening binds to
        ' LocalAddress.
        LocalAddress = address
        State = ConnectionState.Listening
        Initialize()
        StartListening()
        Return IsListening()
    End Function
    Public Sub [Stop]()
        ' Setting Terminated before disposing keeps a closed-socket handler that checks for
        ' Restarting from starting the socket again.
        State = ConnectionState.Terminated
        If Socket IsNot Nothing Then
            Socket.Dispose()
        End If
    End Sub
    Public Function IsListening() As Boolean
        Return State = ConnectionState.Listening AndAlso Socket IsNot Nothing AndAlso Not Socket.IsNotOpen()
    End Function
    Protected MustOverride Sub Initialize()
    Protected MustOverride Sub StartListening()
    Protected MustOverride Sub HandleConnection(ByVal connection As Object)
#End Region
End Class
