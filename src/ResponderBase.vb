Imports System.Net
Imports System.Net.Sockets

Public MustInherit Class ResponderBase
    Inherits ListenerBase

#Region "Methods"
    ''' <summary>
    ''' Binds to LocalAddress on ListenPort with a backlog of 128 and posts the first accept; if any
    ''' step fails, the wrapper is disposed, so IsListening reports False.
    ''' </summary>
    Protected Overrides Sub StartListening()
        ' Initializes the server socket and starts listening
        Socket = New SocketWrapper
        With Socket
            If .OpenSocket(ProtocolType.Tcp) = SocketError.Success Then
                .AddAcceptCompleted(AddressOf OnAcceptCompleted)
                .AddErrorOccurred(AddressOf OnListenerError)

                If .Bind(New IPEndPoint(LocalAddress, ListenPort)) = SocketError.Success AndAlso
                   .Listen(128) = SocketError.Success AndAlso
                   .AcceptAsync(Nothing, Nothing) = SocketError.Success Then
                    Return
                End If
            End If

            .Dispose()
        End With
    End Sub
    Private Sub OnAcceptCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim acceptedSocket As System.Net.Sockets.Socket = e.AcceptSocket
        Dim address As String = CType(acceptedSocket.RemoteEndPoint, IPEndPoint).Address.ToString

        ' A refused address, or one the guard will not admit, is recorded as refused and its
        ' socket closed before any client object exists.
        If Not AppContext.Services.Guard.IsRefused(address) AndAlso AppContext.Services.Guard.Admit(address) Then
            Dim client As New ClientContext
            If client.AttachSocket(acceptedSocket) = SocketError.Success Then
                client.AddReceiveCompleted(AddressOf OnReceiveCompleted)
                client.AddSendCompleted(AddressOf OnSendCompleted)
                client.AddErrorOccurred(AddressOf OnClientError)
                ' Handlers are in place before HandleConnection runs, so any receive or send it
                ' starts reports back here.
                HandleConnection(client)
            End If
        Else
            AppContext.Services.Guard.Refuse(address)
            acceptedSocket.Close()
        End If

        ' Accepts are re-armed one at a time after each connection is handled; if that fails, the
        ' listener is disposed.
        If Socket.AcceptAsync(Nothing, Nothing) <> SocketError.Success Then
            Socket.Dispose()
        End If
    End Sub
    Private Sub OnListenerError(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Socket.Dispose()
    End Sub
    ''' <summary>
    ''' Gathers the received bytes in Request (512 at most) and hands the connection on; no bytes
    ''' means the client closed it.
    ''' </summary>
    Private Sub OnReceiveCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim client As ClientContext = CType(sender, ClientContext)
        If e.BytesTransferred > 0 Then
            ' Copies only what fits: if Request has room for 12 more bytes and 40 arrive, 12 are
            ' copied and the rest are dropped.
            Dim byteCount As Integer = Math.Min(e.BytesTransferred, client.Request.Length - client.RequestLength)
            Buffer.BlockCopy(e.Buffer, e.Offset, client.Request, client.RequestLength, byteCount)
            client.RequestLength += byteCount
            HandleConnection(client)
        Else
            client.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' A send without a token waits for the next request; one with a token was the last.
    ''' </summary>
    Private Sub OnSendCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim client As ClientContext = CType(sender, ClientContext)
        ' OrElse means no receive is posted when the token is set; otherwise a fresh 512-byte
        ' buffer is posted, and a failure to post ends the client.
        If e.UserToken IsNot Nothing OrElse client.ReceiveAsync(New Byte(511) {}, Nothing) <> SocketError.Success Then
            client.Dispose()
        End If
    End Sub
    Private Sub OnClientError(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        CType(sender, ClientContext).Dispose()
    End Sub
#End Region
End Class
