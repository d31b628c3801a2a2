Imports System.Threading

''' <summary>
''' One client of a ResponderBase service: ng lets one handler call at a time work on it, ne
''' gathers the request's bytes and nf counts them.
''' </summary>
Public NotInheritable Class ClientContext
    Inherits SocketWrapper

#Region "Variables"
    Public ng As New SemaphoreSlim(1, 1)
    Public ne(511) As Byte
    Public nf As Integer
#End Region
End Class
