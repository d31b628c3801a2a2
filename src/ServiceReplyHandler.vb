Imports System.Text
Imports System.Net.Sockets

''' <summary>
''' Each connection's request is answered with one of two stored replies, picked by whether the
''' email it carries is found in the session store.
''' </summary>
Public NotInheritable Class ServiceReplyHandler
    Inherits ResponderBase

#Region "Enums"
    ''' <summary>
    ''' The values double as indexes into replies, so their order must match the order of the
    ''' strings built in Initialize.
    ''' </summary>
    Private Enum ReplyKind
        Welcome1
        Login
    End Enum
#End Region
#Region "Variables"
    Private replies()() As Byte
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 29901
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
        replies = {Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503793217)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503793216))}
    End Sub
    ''' <summary>
    ''' This is called once per turn of a connection. With no request stored, it starts a 512-byte
    ''' receive; with one stored, it answers it.
    ''' </summary>
    Protected Overrides Sub HandleConnection(ByVal connection As Object)
        Dim client As ClientContext = CType(connection, ClientContext)

        With client
            ' Gate keeps turns on one connection from overlapping; the release at the end is
            ' skipped once the connection has been disposed.
            .Gate.Wait()

            Dim keepOpen As Boolean = False

            If .RequestLength = 0 Then
                keepOpen = .ReceiveAsync(New Byte(511) {}, Nothing) = SocketError.Success
            Else
                Dim s As String = Encoding.UTF8.GetString(.Request, 0, .RequestLength)
                If s.StartsWith(EncodedStrings.LoadString(-503793195), StringComparison.Ordinal) AndAlso
                   s.EndsWith(EncodedStrings.LoadString(-503793021), StringComparison.Ordinal) Then
                    ' The email lies between the 14-character start and the 7-character end, so 21
                    ' characters are dropped: a 30-character request gives Substring(14, 9).
                    Dim email As Object = s.Substring(14, s.Length - 21)
                    Dim kind As ReplyKind
                    ' Any count above zero picks the Login reply; zero or less picks Welcome1.
                    If AppContext.Services.Store.Execute(ClientSessionStore.CommandKind.LookupEmail, email) > 0 Then
                        kind = ReplyKind.Login
                    Else
                        kind = ReplyKind.Welcome1
                    End If
                    ' Clearing the length makes the next turn start a fresh receive instead of
                    ' answering this request again.
                    .RequestLength = 0
                    keepOpen = .SendAsync(replies(kind), Nothing) = SocketError.Success
                Else
                    ' A request without both markers is refused by its remote address, and
                    ' keepOpen stays False, so the connection is disposed below.
                    AppContext.Services.Guard.Refuse(.GetRemoteEndPoint().Address.ToString)
                End If
            End If

            If Not keepOpen Then
                .Dispose()
            End If

            If Not .IsNotOpen() Then
                .Gate.Release()
            End If
        End With
    End Sub
#End Region
End Class
