Imports System.Collections.Concurrent
Imports System.Net.Sockets

Public NotInheritable Class OutgoingMessage
#Region "Variables"
    Public Pairs() As KeyValuePair(Of Long, String)
    ''' <summary>
    ''' Chunks are read back in the order they were enqueued.
    ''' </summary>
    Public Chunks As Queue(Of Byte()) = New Queue(Of Byte())
#End Region
#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal values() As KeyValuePair(Of Long, String))
        Pairs = values
    End Sub
    Public Sub New(ByVal id As Long)
        ' Tags a message with the sender's id and no text; TcpListenerService uses this form for
        ' raw received bytes.
        Pairs = {New KeyValuePair(Of Long, String)(id, Nothing)}
    End Sub
#End Region
End Class
