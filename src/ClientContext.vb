Imports System.Threading

''' <summary>
''' One client of a ResponderBase service: Gate lets one handler call at a time work on it,
''' Request gathers the request's bytes and RequestLength counts them.
''' </summary>
Public NotInheritable Class ClientContext
    Inherits SocketWrapper

#Region "Variables"
    Public Gate As New SemaphoreSlim(1, 1)
    Public Request(511) As Byte
    Public RequestLength As Integer
#End Region
End Class
