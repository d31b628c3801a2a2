Imports System.Net.Sockets
Imports System.Net
Imports System.Threading

''' <summary>
''' Provides a means of socket instantiation.
''' </summary>
Public Class SocketWrapper
    Inherits DisposableBase

#Region "Events"

    ''' <summary>
    ''' Event fired when an Accept socket operation is completed.
    ''' </summary>
    Public Event AcceptEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a Connect socket operation is completed.
    ''' </summary>
    Public Event ConnectEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a Disconnect socket operation is completed.
    ''' </summary>
    Public Event DisconnectEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a Receive socket operation is completed.
    ''' </summary>
    Public Event ReceiveEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a ReceiveFrom socket operation is completed.
    ''' </summary>
    Public Event ReceiveFromEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a Send socket operation is completed.
    ''' </summary>
    Public Event SendEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when a SendTo socket operation is completed.
    ''' </summary>
    Public Event SendToEventArgsCompleted As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when the socket has been closed.
    ''' </summary>
    Public Event Closed As EventHandler(Of SocketAsyncEventArgs)

    ''' <summary>
    ''' Event fired when an asynchronous socket operation completes with an error.
    ''' </summary>
    Public Event ErrorOccurred As EventHandler(Of SocketAsyncEventArgs)

#End Region

#Region "Variables"

    '/// Holds the socket state: 0 = not initialized, 1 = disposing, 2 = initialized
    ''' <summary>
    ''' Contains the socket's current state.
    ''' </summary>
    Protected _state As Int64

    '/// The actual instance of a Socket
    ''' <summary>
    ''' The actual component instance of a <see cref="System.Net.Sockets.Socket">socket</see>.
    ''' </summary>
    Private slave As Socket

#End Region

#Region "Properties"

    ''' <summary>
    ''' Retrieves the protocol used by the underlying <see cref="System.Net.Sockets.Socket">socket</see>
    ''' </summary>
    Public Function GetProtocolType() As ProtocolType

        Try
            ' ProtocolType.Unknown stands for a missing or closed socket.
            Return slave.ProtocolType
        Catch ex As Exception
            Return ProtocolType.Unknown
        End Try

    End Function

    ''' <summary>
    ''' Retrieves the local <see cref="System.Net.EndPoint">end point</see> used by the underlying <see cref="System.Net.Sockets.Socket">socket</see>
    ''' </summary>
    Public Function GetLocalEndPoint() As IPEndPoint

        Try
            Return DirectCast(slave.LocalEndPoint, IPEndPoint)
        Catch ex As Exception
            Return New IPEndPoint(0, 0)
        End Try

    End Function

    ''' <summary>
    ''' Retrieves the remote <see cref="System.Net.EndPoint">end point</see> used by the underlying <see cref="System.Net.Sockets.Socket">socket</see>
    ''' </summary>
    Public Function GetRemoteEndPoint() As IPEndPoint

        Try
            ' Same fallback as the local endpoint, for example when no socket is open.
            Return DirectCast(slave.RemoteEndPoint, IPEndPoint)
        Catch ex As Exception
            Return New IPEndPoint(0, 0)
        End Try

    End Function

    ''' <summary>
    ''' Determines if the initialized <see cref="System.Net.Sockets.Socket">socket</see> accepts a nonblocking, zero-byte Send call.
    ''' </summary>
    ''' <remarks>If the call succeeds or raises a WSAEWOULDBLOCK error code, the socket is considered writable.</remarks>
    Public Function IsWritable() As Boolean

        Dim writable As Boolean
        Dim wasBlocking As Boolean

        ' Outside state 2 the probe is skipped and the result stays False. Only SocketException is
        ' caught in the probe, so other exceptions, such as ObjectDisposedException, reach the
        ' caller.
        If Interlocked.Read(_state) = 2 Then

            Try
                With slave
                    ' The probe must run nonblocking so that a full send buffer shows up as
                    ' WSAEWOULDBLOCK instead of a wait. The original mode is restored below.
                    wasBlocking = .Blocking
                    If wasBlocking Then
                        .Blocking = False
                    End If
                    ' New Byte(1) {} is a two-element array, but the count is 0, so nothing is
                    ' transmitted and only the socket's readiness is probed.
                    .Send(New Byte(1) {}, 0, SocketFlags.None)
                End With
                ' Reached only when the zero-byte send raised no error.
                writable = True
            Catch ex As SocketException
                '/// 10035 = WSAEWOULDBLOCK
                writable = (ex.NativeErrorCode = 10035)
            End Try

            ' The mode is restored on both the success and the error path. A failure to restore is
            ' ignored, which leaves the socket nonblocking.
            If wasBlocking Then
                Try
                    slave.Blocking = True
                Catch ex As Exception
                End Try
            End If

        End If

        Return writable

    End Function

    ''' <summary>
    ''' Determines if a <see cref="System.Net.Sockets.Socket">socket</see> object and, in turn, the component itself, is connected to a remote host.
    ''' </summary>
    ''' <remarks>The value of the Connected property reflects the state of the connection as of the most recent operation.</remarks>
    Public Function IsConnected() As Boolean

        Dim connected As Boolean

        Try
            ' Stays False when no socket exists or the property throws. A True value reflects only
            ' the last completed operation, not the current state of the link.
            connected = slave.Connected
        Catch ex As Exception
        End Try

        Return connected

    End Function

    ''' <summary>
    ''' Determines if the component is not initialized, i.e. not yet created, disposing or disposed.
    ''' </summary>
    Public Function IsNotOpen() As Boolean

        ' State 0 covers both a component never opened and one whose Dispose has finished, because
        ' Dispose resets the state to 0. State 1 is a disposal in progress.
        Return (Interlocked.Read(_state) <= 1)

    End Function

    ''' <summary>
    ''' Determines if the component is in its initial state.
    ''' </summary>
    Public Function IsInitial() As Boolean

        ' Also True after Dispose completes, so this cannot tell a fresh component from a disposed
        ' one.
        Return (Interlocked.Read(_state) = 0)

    End Function

#End Region

#Region "Methods"

#Region "Events"

    ''' <summary>
    ''' Hooks the AcceptEventArgsCompleted event.
    ''' </summary>
    Public Sub AddAcceptCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler AcceptEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the AcceptEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveAcceptCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler AcceptEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the ConnectEventArgsCompleted event.
    ''' </summary>
    Public Sub AddConnectCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler ConnectEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the ConnectEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveConnectCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler ConnectEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the DisconnectEventArgsCompleted event.
    ''' </summary>
    Public Sub AddDisconnectCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler DisconnectEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the DisconnectEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveDisconnectCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler DisconnectEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the ReceiveEventArgsCompleted event.
    ''' </summary>
    Public Sub AddReceiveCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler ReceiveEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the ReceiveEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveReceiveCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler ReceiveEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the ReceiveFromEventArgsCompleted event.
    ''' </summary>
    Public Sub AddReceiveFromCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler ReceiveFromEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the ReceiveFromEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveReceiveFromCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler ReceiveFromEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the SendEventArgsCompleted event.
    ''' </summary>
    Public Sub AddSendCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler SendEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the SendEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveSendCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler SendEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the SendToEventArgsCompleted event.
    ''' </summary>
    Public Sub AddSendToCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler SendToEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Unhooks the SendToEventArgsCompleted event.
    ''' </summary>
    Public Sub RemoveSendToCompleted(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler SendToEventArgsCompleted, value

    End Sub

    ''' <summary>
    ''' Hooks the Closed event.
    ''' </summary>
    Public Sub AddClosed(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler Closed, value

    End Sub

    ''' <summary>
    ''' Unhooks the Closed event.
    ''' </summary>
    Public Sub RemoveClosed(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler Closed, value

    End Sub

    ''' <summary>
    ''' Hooks the ErrorOccurred event.
    ''' </summary>
    Public Sub AddErrorOccurred(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        AddHandler ErrorOccurred, value

    End Sub

    ''' <summary>
    ''' Unhooks the ErrorOccurred event.
    ''' </summary>
    Public Sub RemoveErrorOccurred(ByVal value As EventHandler(Of SocketAsyncEventArgs))

        RemoveHandler ErrorOccurred, value

    End Sub

#End Region

    ''' <summary>
    ''' Creates a new <see cref="System.Net.IPEndPoint">end point</see> from an address and a port.
    ''' </summary>
    Public Shared Function CreateEndPoint(ByVal address As String, ByVal port As Integer) As IPEndPoint

        Try
            ' IPAddress.Parse rejects text that is not an IP address, and IPEndPoint rejects a
            ' port outside 0 to 65535. Either failure returns Nothing instead of throwing, so
            ' callers must check for Nothing. An IPv6 address parses here but cannot be used with
            ' the InterNetwork socket that OpenSocket creates.
            Return New IPEndPoint(IPAddress.Parse(address), port)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Instantiates a new <see cref="System.Net.Sockets.Socket">socket</see>.
    ''' </summary>
    Public Function OpenSocket(ByVal protocol As ProtocolType) As SocketError

        '/// Early exit if an attempt is made to initialize a slave more than once
        If (Interlocked.Read(_state) = 0) Then

            '/// Check whether IP traffic is supported by the underlying operating systems and whether or not it is enabled.
            If (Socket.OSSupportsIPv4) Then

                '/// Create a new ip socket
                Try
                    ' Only TCP and UDP are supported. Any other protocol leaves the Try through
                    ' Exit Try with the state still 0, and the call returns SocketError. A failing
                    ' Socket constructor ends the same way.
                    Select Case (protocol)
                        Case ProtocolType.Tcp
                            slave = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                        Case ProtocolType.Udp
                            slave = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                        Case Else
                            Exit Try
                    End Select

                    '/// Mark the component as having been initialized
                    Interlocked.Exchange(_state, 2L)

                    '/// Set error code
                    Return SocketError.Success
                Catch ex As Exception
                End Try

            End If

        End If

        '/// Set error code
        Return SocketError.SocketError

    End Function

    ''' <summary>
    ''' Wraps an existing <see cref="System.Net.Sockets.Socket">socket</see>.
    ''' </summary>
    Public Function AttachSocket(ByVal sock As Socket) As SocketError

        '/// Early exit if an attempt is made to initialize a slave more than once
        If (Interlocked.Read(_state) = 0) Then

            '/// Check whether we have a valid socket
            If (sock IsNot Nothing) Then

                '/// Use the given socket
                slave = sock

                '/// Mark the component as having been initialized
                Interlocked.Exchange(_state, 2L)

                '/// Set error code
                Return SocketError.Success
            End If

        End If

        '/// Set error code
        Return SocketError.SocketError

    End Function

    ''' <summary>
    ''' Assigns the option value for the specified SocketOptionName into the byte value.
    ''' </summary>
    Public Sub GetOptionBytes(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByRef optionValue As Byte())

        Try
            slave.GetSocketOption(optionLevel, optionName, optionValue)
        Catch ex As Exception
            ' optionValue is filled in place. On failure it is set to Nothing so the caller cannot
            ' mistake stale contents for the option value.
            optionValue = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Retrieves the option value for the specified SocketOptionName.
    ''' </summary>
    Public Function GetOptionValue(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName) As Object

        Try
            Return slave.GetSocketOption(optionLevel, optionName)
        Catch ex As Exception
            ' Nothing is returned for any failure, including a missing or closed socket.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Retrieves the option value for the specified SocketOptionName into a byte array of the given length.
    ''' </summary>
    Public Function GetOptionBuffer(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByVal optionLength As Integer) As Byte()

        Try
            Return slave.GetSocketOption(optionLevel, optionName, optionLength)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inspects or modifies the <see cref="System.Net.Sockets.Socket">socket</see> state.
    ''' </summary>
    Public Function SetOptionBytes(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByVal optionValue As Byte()) As SocketError

        Try
            slave.SetSocketOption(optionLevel, optionName, optionValue)
        Catch ex As NullReferenceException
            ' A NullReferenceException means no socket has been opened or it was already released,
            ' and ObjectDisposedException means it was closed. Both are reported as
            ' OperationAborted, so callers can tell a missing socket from an option the system
            ' rejected, which returns SocketError. The other setters, Bind, Listen and the
            ' asynchronous operations use the same mapping.
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Inspects or modifies the <see cref="System.Net.Sockets.Socket">socket</see> state.
    ''' </summary>
    ''' <remarks>Sets the specified <see cref="System.Net.Sockets.Socket">socket</see> option to the specified value.</remarks>
    Public Function SetOptionBool(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByVal optionValue As Boolean) As SocketError

        Try
            slave.SetSocketOption(optionLevel, optionName, optionValue)
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Inspects or modifies the <see cref="System.Net.Sockets.Socket">socket</see> state.
    ''' </summary>
    ''' <remarks>Sets the specified <see cref="System.Net.Sockets.Socket">socket</see> option to the specified value.</remarks>
    Public Function SetOptionObject(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByVal optionValue As Object) As SocketError

        Try
            slave.SetSocketOption(optionLevel, optionName, optionValue)
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Inspects or modifies the <see cref="System.Net.Sockets.Socket">socket</see> state.
    ''' </summary>
    ''' <remarks>Sets the specified <see cref="System.Net.Sockets.Socket">socket</see> option to the specified value.</remarks>
    Public Function SetOptionInt(ByVal optionLevel As SocketOptionLevel, ByVal optionName As SocketOptionName, ByVal optionValue As Integer) As SocketError

        Try
            slave.SetSocketOption(optionLevel, optionName, optionValue)
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Associates the <see cref="System.Net.Sockets.Socket">socket</see> with a local <see cref="System.Net.EndPoint">endpoint</see>.
    ''' </summary>
    Public Function Bind(ByVal localEP As IPEndPoint) As SocketError

        '/// Bind the socket to the local endpoint
        Try
            ' A Nothing endpoint makes Socket.Bind throw ArgumentNullException, which is reported
            ' as SocketError rather than OperationAborted.
            slave.Bind(localEP)
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Places the <see cref="System.Net.Sockets.Socket">socket</see> in a listening state.
    ''' </summary>
    Public Function Listen(ByVal backlog As Integer) As SocketError

        Try
            ' Listen applies to a bound TCP socket. On a UDP socket the call fails and returns
            ' SocketError.
            slave.Listen(backlog)
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

#Region "Asynchronous operations"

    ''' <summary>
    ''' Begins an asynchronous operation to accept an incoming connection attempt.
    ''' </summary>
    Public Function AcceptAsync(ByVal receiveBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the buffer to use for the accept operation.
                If (receiveBuffer IsNot Nothing) Then
                    ' With a buffer, the accept also receives the first block of data from the new
                    ' connection. Without one it only accepts.
                    .SetBuffer(receiveBuffer, 0, receiveBuffer.Length)
                End If

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Accepts a new incoming connection
            Dim willRaiseEvent As Boolean = slave.AcceptAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                ' A False return means the operation finished synchronously and Completed will not
                ' fire, so the event is raised here instead. On this path the event fires whatever
                ' eventArgs.SocketError holds, and ErrorOccurred is not raised, so handlers must
                ' check SocketError themselves. The other asynchronous methods behave the same
                ' way.
                RaiseEvent AcceptEventArgsCompleted(Me, eventArgs)
                ' The args are disposed as soon as handlers return. Handlers must copy what they
                ' need, such as AcceptSocket, BytesTransferred or UserToken, and must not keep
                ' eventArgs.
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        ' Success means the operation was started or finished synchronously, not that it
        ' succeeded. The outcome arrives through the completion events or ErrorOccurred.
        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously establishes a connection to a remote host.
    ''' </summary>
    Public Function ConnectAsync(ByVal remoteEP As IPEndPoint, ByVal sendBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the remote endpoint.
                .RemoteEndPoint = remoteEP

                '/// Sets the buffer to use for the connect operation.
                If (sendBuffer IsNot Nothing) Then
                    ' With a buffer, the data is sent once the connection is established.
                    .SetBuffer(sendBuffer, 0, sendBuffer.Length)
                End If

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Connects to a remote host
            Dim willRaiseEvent As Boolean = slave.ConnectAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent ConnectEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously closes the connection.
    ''' </summary>
    Public Function DisconnectAsync(ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Closes an active connection asynchronously
            Dim willRaiseEvent As Boolean = slave.DisconnectAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent DisconnectEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously receives data from a <see cref="System.Net.Sockets.Socket">socket</see>.
    ''' </summary>
    Public Function ReceiveAsync(ByVal receiveBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            ' receiveBuffer is required. A Nothing buffer fails on receiveBuffer.Length with
            ' NullReferenceException, and the call returns OperationAborted, the same code as a
            ' missing socket.
            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the buffer to use for the receive operation.
                .SetBuffer(receiveBuffer, 0, receiveBuffer.Length)

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Receives data from a connected socket asynchronously
            Dim willRaiseEvent As Boolean = slave.ReceiveAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent ReceiveEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously receives a datagram and stores the source endpoint.
    ''' </summary>
    Public Function ReceiveFromAsync(ByVal remoteEP As IPEndPoint, ByVal receiveBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            ' ReceiveFromAsync needs a non-Nothing RemoteEndPoint to know the address family. When
            ' the event fires, the sender's actual address is in e.RemoteEndPoint.
            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the remote endpoint.
                .RemoteEndPoint = remoteEP

                '/// Sets the buffer to use for the receive operation.
                .SetBuffer(receiveBuffer, 0, receiveBuffer.Length)

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Receives a datagram into the data buffer asynchronously
            Dim willRaiseEvent As Boolean = slave.ReceiveFromAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent ReceiveFromEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously sends data to a connected socket.
    ''' </summary>
    Public Function SendAsync(ByVal sendBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            ' sendBuffer is required. A Nothing buffer returns OperationAborted, as in
            ' ReceiveAsync.
            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the buffer to use for the send operation.
                .SetBuffer(sendBuffer, 0, sendBuffer.Length)

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Sends data asynchronously to a connected System.Net.Sockets.Socket
            Dim willRaiseEvent As Boolean = slave.SendAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent SendEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

    ''' <summary>
    ''' Asynchronously sends data to a specific remote host.
    ''' </summary>
    Public Function SendToAsync(ByVal remoteEP As IPEndPoint, ByVal sendBuffer As Byte(), ByVal userToken As Object) As SocketError

        Try

            '/// Create a new instance of a SocketAsyncEventArgs object
            Dim eventArgs As New SocketAsyncEventArgs()

            ' Both remoteEP and sendBuffer are required. A Nothing buffer returns
            ' OperationAborted.
            With eventArgs

                '/// Set up the completion event
                AddHandler .Completed, AddressOf OnAsyncEventArgsCompleted

                '/// Sets the remote endpoint.
                .RemoteEndPoint = remoteEP

                '/// Sets the buffer to use for the send operation.
                .SetBuffer(sendBuffer, 0, sendBuffer.Length)

                '/// Sets the user or application object associated with this asynchronous socket operation.
                If (userToken IsNot Nothing) Then
                    .UserToken = userToken
                End If

            End With

            '/// Sends data asynchronously to a specific System.Net.EndPoint
            Dim willRaiseEvent As Boolean = slave.SendToAsync(eventArgs)

            '/// Raise the completed event manually
            If (Not willRaiseEvent) Then
                RaiseEvent SendToEventArgsCompleted(Me, eventArgs)
                eventArgs.Dispose()
            End If
        Catch ex As NullReferenceException
            Return SocketError.OperationAborted
        Catch ex As ObjectDisposedException
            Return SocketError.OperationAborted
        Catch ex As Exception
            Return SocketError.SocketError
        End Try

        Return SocketError.Success

    End Function

#End Region

#Region "Helper"

    ''' <summary>
    ''' Stops further use of the component and deallocates resources.
    ''' </summary>
    Protected Overrides Sub Release(ByVal disposing As Boolean)

        '/// Early exit if an attempt is made to dispose the component more than once
        If (Interlocked.CompareExchange(_state, 1L, 2L) = 2L) Then

            ' The compare-exchange only moves the state from 2 to 1, so only one caller releases
            ' the socket. A component that is not open (0) or already disposing (1) is left alone.
            ' After release the state returns to 0, and OpenSocket or AttachSocket will accept a
            ' new socket.
            ReleaseResources()

            '/// Return the component to its initial state
            Interlocked.Exchange(_state, 0L)
        End If

    End Sub

    ''' <summary>
    ''' Kills the socket and releases all associated resources.
    ''' </summary>
    Protected Sub ReleaseResources()

        '/// Release all event handlers
        RemoveAllHandlers(AcceptEventArgsCompletedEvent)
        ' Each name ending in Event is the hidden backing delegate field Visual Basic declares for
        ' that event, passed ByRef so the field itself is cleared. Completion handlers are cleared
        ' before the socket closes, so completions arriving during shutdown find no subscribers.
        RemoveAllHandlers(ConnectEventArgsCompletedEvent)
        RemoveAllHandlers(DisconnectEventArgsCompletedEvent)
        RemoveAllHandlers(ReceiveEventArgsCompletedEvent)
        RemoveAllHandlers(ReceiveFromEventArgsCompletedEvent)
        RemoveAllHandlers(SendEventArgsCompletedEvent)
        RemoveAllHandlers(SendToEventArgsCompletedEvent)
        RemoveAllHandlers(ErrorOccurredEvent)

        ' Shutdown is attempted only for TCP, because UDP has no connection to shut down. A
        ' failure, such as on a socket that was never connected, is ignored so Close still runs.
        Try
            '/// Disables sends and receives on a socket.
            If (slave.ProtocolType = ProtocolType.Tcp) Then
                slave.Shutdown(SocketShutdown.Both)
            End If
        Catch ex As Exception
        End Try

        '/// Closes the socket connection and releases all resources
        slave.Close()
        ' Once the reference is dropped, later calls hit NullReferenceException, which the methods
        ' report as OperationAborted. Closed is then raised with Nothing as its args, and its
        ' handlers are removed only after it fires.
        slave = Nothing

        '/// Notify that the socket was closed
        RaiseEvent Closed(Me, Nothing)

        '/// Release all of the socket closed event handlers
        RemoveAllHandlers(ClosedEvent)

    End Sub

    ''' <summary>
    ''' Removes the target event handlers from the source.
    ''' </summary>
    Protected Sub RemoveAllHandlers(ByRef source As EventHandler(Of SocketAsyncEventArgs))

        Dim handler As EventHandler(Of SocketAsyncEventArgs) = source

        '/// Remove all target event handlers from the source 
        If (handler IsNot Nothing) Then
            ' The invocation list is a snapshot taken once, and each entry is removed with its own
            ' compare-and-swap loop, so handlers added or removed on other threads are not lost.
            ' After a successful swap, handler still holds the list from before that removal. The
            ' next entry's first attempt therefore fails and retries against the current field.
            ' When every entry is gone the field ends up Nothing.
            For Each target As EventHandler(Of SocketAsyncEventArgs) In handler.GetInvocationList()

                Dim oldEvent As EventHandler(Of SocketAsyncEventArgs)
                Dim newEvent As EventHandler(Of SocketAsyncEventArgs)

                '/// Continue to loop until the return value matches the comparand
                Do

                    '/// Commit the delegate
                    oldEvent = handler
                    newEvent = CType([Delegate].Remove(oldEvent, target), EventHandler(Of SocketAsyncEventArgs))
                    ' Interlocked.CompareExchange returns the value the field held before the
                    ' call. The swap happened only when that value is oldEvent. Otherwise another
                    ' thread changed the event, and the loop retries against the value just
                    ' returned.
                    handler = Interlocked.CompareExchange(source, newEvent, oldEvent)

                Loop While (handler IsNot oldEvent)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Raised when an asynchronous socket operation is completed.
    ''' </summary>
    Private Sub OnAsyncEventArgsCompleted(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)

        '/// Only raise the operation events if there was no socket error
        If (e.SocketError = SocketError.Success) Then

            '/// Raise the event of the completed operation
            Select Case (e.LastOperation)
                ' Only successful operations reach these events. A failed one goes to
                ' ErrorOccurred, where e.LastOperation tells which operation failed. A successful
                ' operation other than the seven listed raises nothing. In every case e is
                ' disposed once handlers return, so handlers must not keep it.
                Case SocketAsyncOperation.Accept
                    RaiseEvent AcceptEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.Connect
                    RaiseEvent ConnectEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.Disconnect
                    RaiseEvent DisconnectEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.Receive
                    ' On TCP, a successful receive with BytesTransferred of 0 means the peer
                    ' closed the connection. It still arrives here, not through ErrorOccurred.
                    RaiseEvent ReceiveEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.ReceiveFrom
                    RaiseEvent ReceiveFromEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.Send
                    RaiseEvent SendEventArgsCompleted(Me, e)
                Case SocketAsyncOperation.SendTo
                    RaiseEvent SendToEventArgsCompleted(Me, e)
            End Select
        Else
            '/// Notify that the operation failed
            RaiseEvent ErrorOccurred(Me, e)
        End If

        '/// Release the socket async event args.
        e.Dispose()

    End Sub

#End Region

#End Region

End Class
