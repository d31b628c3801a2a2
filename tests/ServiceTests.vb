Imports System.Linq
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The local services as a game client on loopback uses them, started through the window, and
''' the store and guard rules they rest on.
''' </summary>
Public Class ServiceTests

    ''' <summary>
    ''' This string is appended to every request. It is also the whole plain reply for an empty
    ''' server list.
    ''' </summary>
    Private Shared ReadOnly RequestEnd As String = S(-503793021)

    <Fact>
    Public Sub ServerListAnswersItsChallengePlainAndEncoded()
        Dim form As frmMain = StartServices()
        ' Both servers are put straight into the store with port 2000, without going through the
        ' network.
        For Each address As String In {"192.0.2.1", "192.0.2.2"}
            Dim server As Object = New String() {address, "2000", "game", "host", "path", "owner", "tag"}
            AppContext.Services.Store.Execute(ClientSessionStore.CommandKind.UpdateServer, server)
        Next

        Using client As New Client(28900)
            Assert.StartsWith(S(-503792259), client.Receive())
            Dim terminator() As Byte = Encoding.UTF8.GetBytes(RequestEnd)
            ' Each server takes six bytes: four address octets, then the port high byte first. For
            ' example, 2000 = 7 × 256 + 208. The terminator follows the last server.
            Dim plain() As Byte = New Byte() {192, 0, 2, 1, 7, 208, 192, 0, 2, 2, 7, 208}.Concat(terminator).ToArray()

            ' The key stream does not depend on the list, so the reply for an empty list gives
            ' its first bytes.
            client.Send(Encoding.UTF8.GetBytes(ListRequest("\" & S(-503793007) & "\2")))
            Dim encoded() As Byte = client.ReceiveBytes()
            ' This is the encoded reply for an empty list. Its plain body is only the terminator,
            ' so empty(8 + i) Xor terminator(i) gives key byte i.
            Dim empty() As Byte = HelperUtilities.ConvertHex(S(-503799458))
            ' The encoded reply adds an 8-byte header to the plain body. That header must match
            ' the empty list's header.
            Assert.Equal(plain.Length + 8, encoded.Length)
            Assert.Equal(empty.Take(8), encoded.Take(8))
            For index As Integer = 0 To terminator.Length - 1
                ' Undoing key byte i on encoded(8 + i) must give plain(i). This checks the first
                ' terminator-length bytes of the body.
                Assert.Equal(plain(index), encoded(8 + index) Xor empty(8 + index) Xor terminator(index))
            Next

            ' With no format field the same list comes back unencoded, byte for byte equal to
            ' plain.
            client.Send(Encoding.UTF8.GetBytes(ListRequest(String.Empty)))
            Assert.Equal(plain, client.ReceiveBytes())
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub AccountsRegisterAndSignInWithTheProof()
        Dim form As frmMain = StartServices()
        ' Account ids are handed out in order of registration, 1 and then 2.
        Assert.Equal(S(-503793449) & "1" & S(-503793413) & "1" & S(-503792913), Register("place1", "box1", "secret1"))
        Assert.Equal(S(-503793449) & "2" & S(-503793413) & "2" & S(-503792913), Register("place2", "box2", "secret2"))
        ' Reusing the first user name gives a refusal reply instead of an id.
        Assert.Equal(S(-503792912), Register("place1", "box3", "secret3"))

        Using client As New Client(29900)
            Dim key As String = SessionKey(client.Receive())
            ' The client proof takes the challenges as "nick" then the session key. The server's
            ' proof in the reply takes them the other way round.
            Dim reply As String = client.Ask(SignIn("box1", "place1", Proof("secret1", "box1", "place1", "nick" & key)))
            Assert.StartsWith(S(-503793600) & "1" & S(-503793577) & Proof("secret1", "box1", "place1", key & "nick") & S(-503793563) & "1", reply)
        End Using
        Using client As New Client(29900)
            client.Receive()
            ' A proof built from the wrong password must get the fixed failure reply.
            Assert.Equal(S(-503792803), client.Ask(SignIn("box1", "place1", Proof("wrong", "box1", "place1", "nick"))))
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub EmailCheckTellsKnownFromUnknown()
        Dim form As frmMain = StartServices()
        Register("place1", "box1", "secret1")

        Using client As New Client(29901)
            ' An unknown mailbox and a registered one must get different replies.
            Assert.Equal(S(-503793217), client.Ask(S(-503793195) & "other" & RequestEnd))
            Assert.Equal(S(-503793216), client.Ask(S(-503793195) & "box1" & RequestEnd))
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub RegistryKeepsServersUntilTheWindowsExpiry()
        Dim form As frmMain = StartServices()
        Dim store As ClientSessionStore = AppContext.Services.Store
        Dim server As Object = New String() {"192.0.2.1", "2000", "game", "host", "path", "owner", "tag"}
        Dim id As Long = store.Execute(ClientSessionStore.CommandKind.UpdateServer, server)
        ' Updating the same address and port again returns the existing id rather than adding a
        ' server.
        Assert.Equal(id, store.Execute(ClientSessionStore.CommandKind.UpdateServer, server))
        server = New String() {"192.0.2.2", "2000", "game", "host", "path", "owner", "tag"}
        store.Execute(ClientSessionStore.CommandKind.UpdateServer, server)

        ' A server is looked up by its address, a separator and its port.
        Dim address As Object = "192.0.2.1" & S(-503792159) & "2000"
        Assert.Equal(id, store.Execute(ClientSessionStore.CommandKind.TouchServer, address))
        Assert.Equal(id, store.Execute(ClientSessionStore.CommandKind.RemoveServer, address))
        ' Once removed, the server is unknown to Touch, which returns -4.
        Assert.Equal(-4L, store.Execute(ClientSessionStore.CommandKind.TouchServer, address))

        Assert.Equal(600.0, store.ExpirySeconds)
        ' With the default 600-second expiry, the purge returns -5.
        Assert.Equal(-5L, store.Execute(ClientSessionStore.CommandKind.PurgeServers, Nothing))
        store.ExpirySeconds = 0
        ' With zero expiry the purge returns Long.MaxValue. The listing below then holds no
        ' server.
        Assert.Equal(Long.MaxValue, store.Execute(ClientSessionStore.CommandKind.PurgeServers, Nothing))
        Dim filter As Object = New String() {"game", "host", "path", String.Empty}
        ' Execute replaces the filter argument with the reply bytes. With no servers left, those
        ' bytes are only the terminator.
        store.Execute(ClientSessionStore.CommandKind.ListServers, filter)
        Assert.Equal(Encoding.UTF8.GetBytes(RequestEnd), CType(filter, Byte()))
        form.Close()
    End Sub

    <Fact>
    Public Sub StoreRefusesTakenUnknownAndMalformedEntries()
        Dim store As New ClientSessionStore()
        Dim account As Object = New String() {"place1", "box1", "secret1"}
        store.Execute(ClientSessionStore.CommandKind.Register, account)
        account = New String() {"place1", "box2", "secret"}
        ' A repeated first element, the user name, gives -1. A repeated second element, the
        ' mailbox, gives -2.
        Assert.Equal(-1L, store.Execute(ClientSessionStore.CommandKind.Register, account))
        account = New String() {"place2", "box1", "secret"}
        Assert.Equal(-2L, store.Execute(ClientSessionStore.CommandKind.Register, account))

        Dim login As Object = New String() {String.Empty, "nowhere", "box1", "key", "proof", "nick"}
        ' The login codes run in order of checks: unknown domain -1, unknown mailbox -2, a proof
        ' that does not match -3.
        Assert.Equal(-1L, store.Execute(ClientSessionStore.CommandKind.Login, login))
        login = New String() {String.Empty, "place1", "nobox", "key", "proof", "nick"}
        Assert.Equal(-2L, store.Execute(ClientSessionStore.CommandKind.Login, login))
        login = New String() {String.Empty, "place1", "box1", "key", "proof", "nick"}
        Assert.Equal(-3L, store.Execute(ClientSessionStore.CommandKind.Login, login))

        Dim server As Object = New String() {"192.0.2.1", "port", "game", "host", "path", "owner", "tag"}
        ' A port that is not a number gives -4.
        Assert.Equal(-4L, store.Execute(ClientSessionStore.CommandKind.UpdateServer, server))
        Dim filter As Object = New String() {"game", "host", "path", "3"}
        ' The fourth filter element "3" is refused with -6, where an empty one is accepted.
        Assert.Equal(-6L, store.Execute(ClientSessionStore.CommandKind.ListServers, filter))
    End Sub

    <Fact>
    Public Sub GuardRefusesBadSendersAndAddressesOverTheLimit()
        Dim form As frmMain = StartServices()
        AppContext.Services.Guard.PlayerLimit = 1

        Using first As New Client(29900)
            Assert.StartsWith(S(-503792954), first.Receive())
            ' With a limit of one player, a second address gets no greeting while the first is
            ' connected. The same holds on port 6667.
            Using other As New Client(29900, "127.0.0.2")
                Assert.Equal(String.Empty, other.Receive())
            End Using
            Using chat As New Client(6667, "127.0.0.2")
                Assert.Equal(String.Empty, chat.Receive())
            End Using
            ' After this request, the first address is shut out too. Its reply is empty, and a new
            ' connection below gets no greeting.
            Assert.Equal(String.Empty, first.Ask("request" & RequestEnd))
        End Using
        Using again As New Client(29900)
            Assert.Equal(String.Empty, again.Receive())
        End Using
        form.Close()
    End Sub

    <Fact>
    Public Sub GuardForgetsAddressesAfterItsInterval()
        Dim guard As New AddressGuard() With {.PlayerLimit = 1, .HoldMilliseconds = 200}
        Assert.True(guard.Admit("a"))
        ' The same address admitted twice still counts once against the limit of one.
        Assert.True(guard.Admit("a"))
        Assert.False(guard.Admit("b"))
        guard.Refuse("c")
        Assert.True(guard.IsRefused("c"))
        ' Sleeping 300 ms outlasts the 200 ms hold. Both the admitted and the refused addresses
        ' are forgotten, so "b" gets in and "c" is no longer refused.
        Threading.Thread.Sleep(300)
        Assert.True(guard.Admit("b"))
        Assert.False(guard.IsRefused("c"))
    End Sub

    Private Shared Function ListRequest(ByVal format As String) As String
        ' The challenge is fixed at ABCDEFGH. The format part is placed just before the terminator
        ' and decides whether the reply is encoded.
        Return "\" & S(-503792977) & "\ABCDEFGH\" & S(-503792964) & "\x\" & S(-503792951) & "\game\" & S(-503792344) & "\host\" & S(-503792346) & "\path" & format & RequestEnd
    End Function

    ''' <summary>
    ''' Creates an account on a new connection and returns the reply.
    ''' </summary>
    Private Shared Function Register(ByVal user As String, ByVal mail As String, ByVal password As String) As String
        Using client As New Client(29900)
            ' The greeting is read and discarded before the registration request is sent.
            client.Receive()
            Return client.Ask(S(-503793503) & "\\\" & S(-503793487) & "\" & user & "\" & S(-503793459) & "\" & mail & "\" & S(-503793466) & "\" & password & RequestEnd)
        End Using
    End Function

    Private Shared Function SignIn(ByVal mailbox As String, ByVal domain As String, ByVal proofText As String) As String
        Return S(-503793651) & "\\\" & S(-503793637) & "\nick\" & S(-503793621) & "\" & mailbox & "@" & domain & "\" & S(-503793613) & "\" & proofText & RequestEnd
    End Function

    Private Shared Function SessionKey(ByVal greeting As String) As String
        ' The greeting's known prefix and suffix are cut off. For example, with a 40-character
        ' greeting, a 10-character prefix and a 2-character suffix, this takes 28 characters from
        ' index 10.
        Return greeting.Substring(S(-503792954).Length, greeting.Length - S(-503792954).Length - S(-503792913).Length)
    End Function

    ''' <summary>
    ''' The sign-in proof over the password hash, the address and the two challenges in the
    ''' order given.
    ''' </summary>
    Private Shared Function Proof(ByVal password As String, ByVal mailbox As String, ByVal domain As String, ByVal challenges As String) As String
        Dim passwordHash As String = HashHex(password)
        ' The password hash appears at both ends of the hashed text. The challenges sit between
        ' the domain and the closing hash.
        Return HashHex(passwordHash & S(-503796090) & mailbox & S(-503796017) & domain & challenges & passwordHash)
    End Function

    Private Shared Function HashHex(ByVal text As String) As String
        Using hasher As MD5 = MD5.Create()
            ' The UTF-8 bytes are hashed with MD5, and the digest is returned as hex text.
            Return HelperUtilities.ConvertHex(hasher.ComputeHash(Encoding.UTF8.GetBytes(text)))
        End Using
    End Function

End Class
