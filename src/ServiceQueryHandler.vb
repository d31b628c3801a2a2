Imports System.Text
Imports System.Net.Sockets

''' <summary>
''' Handles account requests, one per call. An empty request gets a greeting holding sessionKeys(0).
''' A complete request is routed by its prefix to registration, login or a third command. Malformed,
''' oversized or unrecognised requests have the sender's address passed to Guard.Refuse.
''' </summary>
Public NotInheritable Class ServiceQueryHandler
    Inherits ResponderBase

#Region "Enums"
    ''' <summary>
    ''' These values index replies, so their order must match the order of the array built in
    ''' Initialize.
    ''' </summary>
    Private Enum SignInReply
        ExistingUsername
        NonexistentUsername
        WrongPassword
        AccountInUse
        AccountRejected
        RegistrationFailed
    End Enum
#End Region
#Region "Variables"
    ''' <summary>
    ''' Both keys are created in Initialize. Key 0 (10 characters) goes into the greeting and into
    ''' each login passed to the store; key 1 (24 characters) is appended to each successful login
    ''' reply.
    ''' </summary>
    Private sessionKeys() As String
    Private replies()() As Byte
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 29900
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
        sessionKeys = {HelperUtilities.RandomString(10), HelperUtilities.RandomString(24)}
        ' Built once and reused for every connection, so each client sees the same session key
        ' until Initialize runs again.
        replies =
        {
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503792954) & sessionKeys(0) & EncodedStrings.LoadString(-503792913)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503792912)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503793062)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503792709)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503792886)),
            Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503792803))
        }
    End Sub
    Protected Overrides Sub HandleConnection(ByVal connection As Object)
        Dim client As ClientContext = CType(connection, ClientContext)

        With client
            ' The gate is held for the whole pass and released at the end only if the client is
            ' still open.
            .Gate.Wait()

            Dim keepOpen As Boolean = False, reportAddress As Boolean = False

            If .RequestLength = 0 Then
                keepOpen = .SendAsync(replies(0), Nothing) = SocketError.Success
            ' Requests of 512 bytes or more are refused without parsing.
            ElseIf .RequestLength < 512 Then
                Dim s As String = Encoding.UTF8.GetString(.Request, 0, .RequestLength)
                If s.EndsWith(EncodedStrings.LoadString(-503793021), StringComparison.Ordinal) Then
                    Dim fields() As String = s.Split({"\"c}, StringSplitOptions.None)
                    reportAddress = True

                    ' An odd field count is required, and unlike PathCommandHandler, an even count
                    ' is not repaired, so the request is refused.
                    If (fields.Length And 1) = 1 Then
                        If s.StartsWith(EncodedStrings.LoadString(-503793503), StringComparison.Ordinal) Then
                            ' Lookups start at index 3, past the key and value at indices 1 and 2.
                            ' Email is searched after the user and password after the email, so
                            ' the three must come in that order.
                            Dim userIndex As Integer = HelperUtilities.FindValue(fields, 3, EncodedStrings.LoadString(-503793487))
                            If userIndex >= 0 Then
                                Dim emailIndex As Integer = HelperUtilities.FindValue(fields, userIndex + 1, EncodedStrings.LoadString(-503793459))
                                If emailIndex >= 0 Then
                                    Dim passwordIndex As Integer = HelperUtilities.FindValue(fields, emailIndex + 1, EncodedStrings.LoadString(-503793466))
                                    If passwordIndex >= 0 Then
                                        ' Once all three values are found the request counts as
                                        ' well-formed, so a store failure below does not refuse
                                        ' the address.
                                        reportAddress = False
                                        Dim credentials As Object = New String() {fields(userIndex), fields(emailIndex), fields(passwordIndex)}
                                        Dim accountId As Long = AppContext.Services.Store.Execute(ClientSessionStore.CommandKind.Register, credentials)
                                        ' A positive result is the new account id, which is
                                        ' written twice into the reply.
                                        If accountId > 0 Then
                                            Dim reply As String = EncodedStrings.LoadString(-503793449) & accountId & EncodedStrings.LoadString(-503793413) & accountId & EncodedStrings.LoadString(-503792913)
                                            Dim data() As Byte = Encoding.UTF8.GetBytes(reply)
                                            .RequestLength = 0
                                            keepOpen = .SendAsync(data, Nothing) = SocketError.Success
                                        Else
                                            Dim kind As SignInReply
                                            ' Results -2 and -1 pick their replies; any other
                                            ' non-positive result leaves kind at 0.
                                            Select Case accountId
                                                Case -2
                                                    kind = SignInReply.WrongPassword
                                                Case -1
                                                    kind = SignInReply.NonexistentUsername
                                            End Select
                                            keepOpen = .SendAsync(replies(kind), New Object()) = SocketError.Success
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf s.StartsWith(EncodedStrings.LoadString(-503793651), StringComparison.Ordinal) Then
                            Dim nameIndex As Integer = HelperUtilities.FindValue(fields, 3, EncodedStrings.LoadString(-503793637))
                            If nameIndex >= 0 Then
                                Dim mailIndex As Integer = HelperUtilities.FindValue(fields, nameIndex + 1, EncodedStrings.LoadString(-503793621))
                                If mailIndex >= 0 Then
                                    Dim idIndex As Integer = HelperUtilities.FindValue(fields, mailIndex + 1, EncodedStrings.LoadString(-503793628))
                                    ' A missing id value falls back to index 0, the text before
                                    ' the first backslash.
                                    If idIndex = -1 Then
                                        idIndex = 0
                                    End If
                                    ' The secret is searched from after the email, independent of
                                    ' where the id was found, so id and secret may come in either
                                    ' order.
                                    Dim secretIndex As Integer = HelperUtilities.FindValue(fields, mailIndex + 1, EncodedStrings.LoadString(-503793613))
                                    If secretIndex >= 0 Then
                                        Dim atIndex As Integer = fields(mailIndex).IndexOf("@"c)
                                        If atIndex >= 0 Then
                                            reportAddress = False
                                            Dim domain As String = fields(mailIndex).Substring(atIndex + 1)
                                            Dim mailbox As String = fields(mailIndex).Substring(0, atIndex)
                                            ' The store receives these six values by position: id,
                                            ' domain, mailbox, session key 0, secret and name.
                                            Dim account As Object = New String() {fields(idIndex), domain, mailbox, sessionKeys(0), fields(secretIndex), fields(nameIndex)}
                                            Dim accountId As Long = AppContext.Services.Store.Execute(ClientSessionStore.CommandKind.Login, account)
                                            If accountId > 0 Then
                                                ' Pieces are appended in a fixed order; the email is
                                                ' rebuilt from mailbox and domain, and session key 1
                                                ' comes just before the final constant.
                                                Dim builder As New StringBuilder(512)
                                                builder.Append(EncodedStrings.LoadString(-503793600))
                                                builder.Append(accountId)
                                                builder.Append(EncodedStrings.LoadString(-503793577))
                                                builder.Append(DirectCast(account, String))
                                                builder.Append(EncodedStrings.LoadString(-503793563))
                                                builder.Append(accountId)
                                                builder.Append(EncodedStrings.LoadString(-503793413))
                                                builder.Append(accountId)
                                                builder.Append(EncodedStrings.LoadString(-503793550))
                                                builder.Append(mailbox)
                                                builder.Append("@"c)
                                                builder.Append(domain)
                                                builder.Append(EncodedStrings.LoadString(-503793273))
                                                builder.Append(sessionKeys(1))
                                                builder.Append(EncodedStrings.LoadString(-503792913))
                                                Dim reply As String = builder.ToString
                                                Dim data() As Byte = Encoding.UTF8.GetBytes(reply)
                                                .RequestLength = 0
                                                keepOpen = .SendAsync(data, Nothing) = SocketError.Success
                                            Else
                                                Dim kind As SignInReply
                                                ' Results -3, -2 and -1 pick their replies; any
                                                ' other non-positive result leaves kind at 0.
                                                Select Case accountId
                                                    Case -3
                                                        kind = SignInReply.RegistrationFailed
                                                    Case -2
                                                        kind = SignInReply.AccountRejected
                                                    Case -1
                                                        kind = SignInReply.AccountInUse
                                                End Select
                                                keepOpen = .SendAsync(replies(kind), New Object()) = SocketError.Success
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf s.StartsWith(EncodedStrings.LoadString(-503793264), StringComparison.Ordinal) Then
                            ' Only one key is checked here. When it is found the address is not
                            ' refused, but nothing is sent and keepOpen stays false, so the
                            ' connection is disposed below.
                            Dim commandIndex As Integer = HelperUtilities.FindValue(fields, 3, EncodedStrings.LoadString(-503793247))
                            If commandIndex >= 0 Then
                                reportAddress = False
                            End If
                        End If
                    End If
                Else
                    ' No parsing is done until the request ends with the marker; another receive
                    ' into a fresh 512-byte buffer is posted instead.
                    keepOpen = .ReceiveAsync(New Byte(511) {}, Nothing) = SocketError.Success
                End If
            Else
                reportAddress = True
            End If

            If reportAddress Then
                ' Reached by malformed, oversized or unrecognised requests, and by register or
                ' login requests missing a required value.
                AppContext.Services.Guard.Refuse(.GetRemoteEndPoint().Address.ToString)
            End If

            If Not keepOpen Then
                ' Covers failed sends and every path that sent nothing.
                .Dispose()
            End If

            If Not .IsNotOpen() Then
                .Gate.Release()
            End If
        End With
    End Sub
#End Region
End Class
