Imports System.Text

''' <summary>
''' The chat service as two game clients use it, each enciphering with its own session keys.
''' </summary>
Public Class ChatTests

    <Fact>
    Public Sub LineFromOneClientReachesTheOtherUntilItLeaves()
        ' StartServices resets the stored settings and starts every service on loopback; 6667 is
        ' the port the chat clients connect to.
        Dim form As frmMain = StartServices()
        Using first As New Client(6667), second As New Client(6667)
            Dim firstKeys As New EncryptedSession(True), secondKeys As New EncryptedSession(True)
            ' The pauses give the service time to accept and register each connection before lines
            ' are sent.
            Threading.Thread.Sleep(300)

            Send(first, firstKeys, "hello" & vbLf)
            ' The sender enciphers with its own WriteCipher and the receiver deciphers with its
            ' own ReadCipher, so plain text on both ends shows that the service re-enciphers for
            ' each client.
            Assert.Equal("hello" & vbLf, Receive(second, secondKeys))

            first.Dispose()
            Threading.Thread.Sleep(300)
            ' Once the first client has closed, removing session 1 is expected to return 0.
            Assert.Equal(0L, AppContext.Services.Chat.UpdateSessions(Dispatcher.DispatchKind.RemoveSession, CObj(1L)))
            ' Sending while no other client is connected must leave the service able to serve the
            ' client that joins next.
            Send(second, secondKeys, "nobody" & vbLf)
            Threading.Thread.Sleep(300)

            Using third As New Client(6667)
                Dim thirdKeys As New EncryptedSession(True)
                Threading.Thread.Sleep(300)
                Send(second, secondKeys, "again" & vbLf)
                Assert.Equal("again" & vbLf, Receive(third, thirdKeys))
            End Using
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub EmptyTransformLeavesTheKeyStreamWhereItWas()
        Dim keys As New EncryptedSession(True), fresh As New EncryptedSession(True)
        ' Two zero-length calls followed by three bytes must match a fresh session's output,
        ' proving that empty input does not advance the key stream.
        keys.Transform(keys.WriteCipher, New Byte() {}, 0, 0)
        keys.Transform(keys.WriteCipher, New Byte() {}, 0, 0)
        Dim data() As Byte = {1, 2, 3}, expected() As Byte = {1, 2, 3}
        keys.Transform(keys.WriteCipher, data, 0, 3)
        fresh.Transform(fresh.WriteCipher, expected, 0, 3)
        Assert.Equal(expected, data)
    End Sub

    Private Shared Sub Send(ByVal client As Client, ByVal keys As EncryptedSession, ByVal line As String)
        Dim data() As Byte = Encoding.UTF8.GetBytes(line)
        keys.Transform(keys.WriteCipher, data, 0, data.Length)
        client.Send(data)
    End Sub

    Private Shared Function Receive(ByVal client As Client, ByVal keys As EncryptedSession) As String
        Dim data() As Byte = client.ReceiveBytes()
        keys.Transform(keys.ReadCipher, data, 0, data.Length)
        Return Encoding.UTF8.GetString(data)
    End Function

End Class
