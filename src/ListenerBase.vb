Imports System.Net
Imports System.Net.Sockets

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
    Protected MustOverride Sub Initialize()
    Protected MustOverride Sub StartListening()
    Protected MustOverride Sub HandleConnection(ByVal connection As Object)
#End Region
End Class
