Imports System.Net

''' <summary>
''' Fixes its port at 9010 but leaves StartListening empty, so Socket stays Nothing and Start on
''' this class returns False from IsListening.
''' </summary>
Public NotInheritable Class EndpointResponder
    Inherits ListenerBase

#Region "Variables"
    Private remoteEndPoint As IPEndPoint
    Private replyIndex As Integer
    Private replies()() As Byte
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 9010
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
    End Sub
    Protected Overrides Sub StartListening()
    End Sub
    Protected Overrides Sub HandleConnection(ByVal connection As Object)

    End Sub
#End Region
End Class
