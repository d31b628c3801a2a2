''' <summary>
''' Keeps the chat sessions and passes every line one of them sends on to all the others, each
''' enciphered for its receiver.
''' </summary>
Public NotInheritable Class Dispatcher

#Region "Enums"
    Public Enum DispatchKind
        AddSession
        RemoveSession
    End Enum
#End Region
#Region "Variables"
    Private sessions As New Dictionary(Of Long, EncryptedSession)
    Private lastId As Long
#End Region
#Region "Methods"
    ''' <summary>
    ''' AddSession keeps the session item under a new SessionId and returns it; RemoveSession drops
    ''' the session whose id is item and returns the id, or 0 when none was kept.
    ''' </summary>
    Public Function UpdateSessions(ByVal kind As DispatchKind, ByRef item As Object) As Long
        SyncLock sessions
            If kind = DispatchKind.AddSession Then
                Dim session As EncryptedSession = CType(item, EncryptedSession)
                lastId += 1
                session.SessionId = lastId
                sessions.Add(lastId, session)
                Return lastId
            End If
            Dim id As Long = CLng(item)
            If sessions.Remove(id) Then
                Return id
            End If
        End SyncLock
        Return 0
    End Function
    ''' <summary>
    ''' Deciphers the chunks received by the session named in the message, delivers each complete
    ''' line to every other session and waits for the session's next chunk. Returns the number of
    ''' lines delivered.
    ''' </summary>
    Public Function Dispatch(ByVal message As OutgoingMessage) As Long
        Dim session As EncryptedSession = Nothing
        Dim lines As Long
        SyncLock sessions
            If Not sessions.TryGetValue(message.Pairs(0).Key, session) Then
                Return 0
            End If
            Do While message.Chunks.Count > 0
                Dim chunk() As Byte = message.Chunks.Dequeue()
                session.Transform(session.ReadCipher, chunk, 0, chunk.Length)
                For Each value As Byte In chunk
                    ' A line longer than the buffer is dropped.
                    If session.BytesRead = session.ReceiveBuffer.Length Then
                        session.BytesRead = 0
                    End If
                    session.ReceiveBuffer(session.BytesRead) = value
                    session.BytesRead += 1
                    If value = 10 Then
                        Deliver(session)
                        session.BytesRead = 0
                        lines += 1
                    End If
                Next
            Loop
        End SyncLock
        session.ReceiveAsync(New Byte(511) {}, Nothing)
        Return lines
    End Function
    Private Sub Deliver(ByVal sender As EncryptedSession)
        For Each receiver As EncryptedSession In sessions.Values
            If receiver IsNot sender Then
                Dim line(sender.BytesRead - 1) As Byte
                Buffer.BlockCopy(sender.ReceiveBuffer, 0, line, 0, line.Length)
                receiver.Transform(receiver.WriteCipher, line, 0, line.Length)
                receiver.SendAsync(line, Nothing)
            End If
        Next
    End Sub
#End Region
End Class
