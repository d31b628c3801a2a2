Imports System.Collections.Concurrent
Imports System.Text
Imports System.Net.Sockets

''' <summary>
''' Answers one request per call of HandleConnection. An empty request gets a greeting carrying a
''' fresh token. A complete request with a valid token and game, host and path values is answered
''' with a list from the store. Malformed or oversized requests have the sender's address passed to
''' Guard.Refuse.
''' </summary>
Public NotInheritable Class PathCommandHandler
    Inherits ResponderBase

#Region "Variables"
    ''' <summary>
    ''' Read once in Initialize; every token this handler creates or checks is tied to this value.
    ''' </summary>
    Private sessionVersion As Integer
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 28900
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
        sessionVersion = AppContext.Services.Store.GetVersion()
    End Sub
    Protected Overrides Sub HandleConnection(ByVal connection As Object)
        Dim client As ClientContext = CType(connection, ClientContext)

        With client
            ' The client's gate is held for the whole pass and released at the end only if the
            ' connection is still open.
            .Gate.Wait()

            Dim keepOpen As Boolean = False, reportAddress As Boolean = False

            If .RequestLength = 0 Then
                ' The greeting is a fixed prefix followed by a new token from the store. keepOpen
                ' becomes true only when the send starts successfully.
                Dim s As String = EncodedStrings.LoadString(-503792259) & AppContext.Services.Store.CreateToken(sessionVersion), data() As Byte = Encoding.UTF8.GetBytes(s)
                keepOpen = .SendAsync(data, Nothing) = SocketError.Success
            ' Requests of 512 bytes or more skip parsing and go straight to being refused.
            ElseIf .RequestLength < 512 Then
                Dim s As String = Encoding.UTF8.GetString(.Request, 0, .RequestLength)
                If s.EndsWith(EncodedStrings.LoadString(-503793021), StringComparison.Ordinal) Then
                    Dim fields() As String = s.Split({"\"c}, StringSplitOptions.None)
                    reportAddress = True

                    ' Only an odd field count is parsed as it stands; for example, \a\1\b\ splits
                    ' into five fields: an empty one, a, 1, b and an empty one.
                    Dim canParse As Boolean = (fields.Length And 1) = 1
                    If Not canParse Then
                        ' For an even count, the loop removes the field just before the position
                        ' FindValue returns and shortens the array by one, so 6 fields become 5.
                        ' With no such position, the request stays unparsed and is refused.
                        Dim emptyIndex As Integer = HelperUtilities.FindValue(fields, 1, String.Empty)
                        If emptyIndex >= 0 Then
                            For index As Integer = emptyIndex To UBound(fields)
                                fields(index - 1) = fields(index)
                            Next index
                            ReDim Preserve fields(fields.Length - 2)
                            canParse = True
                        End If
                    End If

                    If canParse Then
                        Dim formatIndex As Integer = HelperUtilities.FindValue(fields, 1, EncodedStrings.LoadString(-503793007))
                        If formatIndex = -1 Then
                            ' A missing format value falls back to index 0, the text before the
                            ' first backslash.
                            formatIndex = 0
                        End If
                        Dim tokenIndex As Integer = HelperUtilities.FindValue(fields, 1, EncodedStrings.LoadString(-503792977))
                        If tokenIndex >= 0 AndAlso AppContext.Services.Store.IsValidToken(sessionVersion, fields(tokenIndex)) Then
                            ' Response is searched after the token, host after game and path after
                            ' host, so each of these pairs must come in that order; game itself is
                            ' searched from index 1.
                            Dim responseIndex As Integer = HelperUtilities.FindValue(fields, tokenIndex + 1, EncodedStrings.LoadString(-503792964))
                            If responseIndex >= 0 Then
                                Dim gameIndex As Integer = HelperUtilities.FindValue(fields, 1, EncodedStrings.LoadString(-503792951))
                                If gameIndex >= 0 Then
                                    Dim hostIndex As Integer = HelperUtilities.FindValue(fields, gameIndex + 1, EncodedStrings.LoadString(-503792344))
                                    If hostIndex >= 0 Then
                                        Dim pathIndex As Integer = HelperUtilities.FindValue(fields, hostIndex + 1, EncodedStrings.LoadString(-503792346))
                                        If pathIndex >= 0 Then
                                            Dim selection As Object = New String() {fields(gameIndex), fields(hostIndex), fields(pathIndex), fields(formatIndex)}
                                            ' Only a positive result leads to a reply. The bytes
                                            ' sent are read back out of selection after Execute
                                            ' returns.
                                            If AppContext.Services.Store.Execute(ClientSessionStore.CommandKind.ListServers, selection) > 0 Then
                                                reportAddress = False
                                                Dim reply() As Byte = CType(selection, Byte())
                                                ' With RequestLength zeroed, a later pass over this
                                                ' client takes the greeting branch.
                                                .RequestLength = 0
                                                keepOpen = .SendAsync(reply, Nothing) = SocketError.Success
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' No parsing is done until the request ends with the marker; instead, another
                    ' receive into a fresh 512-byte buffer is posted.
                    keepOpen = .ReceiveAsync(New Byte(511) {}, Nothing) = SocketError.Success
                End If
            Else
                reportAddress = True
            End If

            If reportAddress Then
                ' Reached by every request that set reportAddress and never got a store reply,
                ' including token-valid requests missing a value.
                AppContext.Services.Guard.Refuse(.GetRemoteEndPoint().Address.ToString)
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
