Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public NotInheritable Class TcpListenerService
    Inherits ListenerBase

#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 6667
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
    End Sub
    ''' <summary>
    ''' Same accept setup as ResponderBase plus a Closed handler, which lets the listener be rebuilt
    ''' when State is Restarting.
    ''' </summary>
    Protected Overrides Sub StartListening()
        ' Initializes the server socket and starts listening
        Socket = New SocketWrapper
        With Socket
            If .OpenSocket(ProtocolType.Tcp) = SocketError.Success Then
                .AddAcceptCompleted(AddressOf OnAcceptCompleted)
                .AddClosed(AddressOf OnListenerClosed)
                .AddErrorOccurred(AddressOf OnListenerError)

                Dim endPoint As New IPEndPoint(LocalAddress, ListenPort)

                If endPoint IsNot Nothing AndAlso
                   .Bind(endPoint) = SocketError.Success AndAlso
                   .Listen(128) = SocketError.Success AndAlso
                   .AcceptAsync(Nothing, Nothing) = SocketError.Success Then

                    If AppContext.UseEventLog Then
                        ' Logs the port on success, and only when event logging is on.
                        AppContext.ServiceLog.WriteEntry(EncodedStrings.LoadString(-503792609) & ListenPort & EncodedStrings.LoadString(-503792608))
                    End If

                    Return
                End If
            End If

            If AppContext.UseEventLog Then
                AppContext.ServiceLog.WriteEntry(EncodedStrings.LoadString(-503792587) & ListenPort)
            End If

            ' Reached on any failed step; disposing leaves IsListening False.
            .Dispose()
        End With
    End Sub
    Protected Overrides Sub HandleConnection(ByVal connection As Object)
    End Sub
    Private Sub OnAcceptCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim acceptedSocket As System.Net.Sockets.Socket = e.AcceptSocket
        Dim remote As IPEndPoint = CType(acceptedSocket.RemoteEndPoint, IPEndPoint)
        Dim address As String = remote.Address.ToString

        ' An address already refused is refused again and dropped; an address the guard does not
        ' admit takes the same path below.
        If AppContext.Services.Guard.IsRefused(address) Then
            AppContext.Services.Guard.Refuse(address)
            acceptedSocket.Close()
        ElseIf AppContext.Services.Guard.Admit(address) Then
            ' True runs the key setup, so both cipher states and the 2048-byte receive buffer
            ' exist before any data arrives.
            Dim session As New EncryptedSession(True)
            With session
                Dim started As Boolean = False
                If .AttachSocket(acceptedSocket) = SocketError.Success Then
                    Dim item As Object = session
                    ' The session must be accepted by the chat dispatcher (a positive count)
                    ' before handlers are attached or a read is posted.
                    If AppContext.Services.Chat.UpdateSessions(Dispatcher.DispatchKind.AddSession, item) > 0 Then
                        .AddClosed(AddressOf OnClientClosed)
                        .AddDisconnectCompleted(AddressOf OnClientFinished)
                        .AddErrorOccurred(AddressOf OnClientFinished)
                        .AddReceiveCompleted(AddressOf OnDataReceived)
                        ' The first read uses a new 512-byte buffer; started stays False on any
                        ' failure, so the session is disposed below.
                        started = .ReceiveAsync(New Byte(511) {}, Nothing) = SocketError.Success
                    End If
                End If
                If Not started Then
                    .Dispose()
                End If
            End With
        Else
            AppContext.Services.Guard.Refuse(address)
            acceptedSocket.Close()
        End If

        ' Re-arms the single pending accept; if that fails, the listener is disposed.
        If Socket.AcceptAsync(Nothing, Nothing) <> SocketError.Success Then
            Socket.Dispose()
        End If
    End Sub
    Private Sub OnListenerClosed(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        ' Restarts only in the Restarting state; Stop sets Terminated first, so a deliberate stop
        ' is not undone.
        If State = ConnectionState.Restarting Then
            If AppContext.UseEventLog Then
                AppContext.ServiceLog.WriteEntry(EncodedStrings.LoadString(-503792539) & ListenPort)
            End If
            ' Waits 3 seconds on the calling thread before rebinding.
            Thread.Sleep(3000)
            StartListening()
        End If
    End Sub
    Private Sub OnListenerError(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        If AppContext.UseEventLog Then
            AppContext.ServiceLog.WriteEntry(EncodedStrings.LoadString(-503792252) & ListenPort)
        End If
        Socket.Dispose()
    End Sub
    Private Sub OnClientClosed(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim session As EncryptedSession = CType(sender, EncryptedSession)
        Dim id As Object = session.SessionId
        ' Add and remove both pass a local Object: the session itself when adding, its SessionId
        ' when removing.
        AppContext.Services.Chat.UpdateSessions(Dispatcher.DispatchKind.RemoveSession, id)
    End Sub
    Private Sub OnClientFinished(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim session As EncryptedSession = CType(sender, EncryptedSession)
        ' Both a finished disconnect and a socket error end up here, disposing the session.
        session.Dispose()
    End Sub
    Private Sub OnDataReceived(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)
        Dim session As EncryptedSession = CType(sender, EncryptedSession)
        Dim byteCount As Integer = e.BytesTransferred

        If byteCount > 0 Then
            Dim message As New OutgoingMessage(session.SessionId)
            ' Copies exactly BytesTransferred bytes, e.g. 37 bytes into a 37-element array, so the
            ' message owns its data apart from the receive buffer.
            Dim data(byteCount - 1) As Byte
            Buffer.BlockCopy(e.Buffer, e.Offset, data, 0, byteCount)
            message.Chunks.Enqueue(data)
            AppContext.Services.Chat.Dispatch(message)
        Else
            ' Zero bytes means the remote side closed the connection.
            session.Dispose()
        End If
    End Sub
#End Region
End Class
