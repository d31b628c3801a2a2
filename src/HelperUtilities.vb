Imports System.Globalization
Imports System.Net
Imports System.Text

''' <summary>
''' The window's choices for the services, the services themselves and the helpers they share.
''' </summary>
Public NotInheritable Class HelperUtilities
    Inherits DisposableBase

#Region "Variables"
    ''' <summary>Local address the services listen on.</summary>
    Public LocalAddress As String
    ''' <summary>Socket and service timeouts in milliseconds.</summary>
    Public SocketTimeout, ServiceTimeout As Integer
    ''' <summary>Messages of the day.</summary>
    Public MessagesOfTheDay() As String
    ''' <summary>Extra arguments.</summary>
    Public ExtraArguments() As String
    Public Guard As New AddressGuard()
    Public Store As New ClientSessionStore()
    Public Chat As New Dispatcher()

    Private listeners() As ListenerBase = {New PathCommandHandler(), New ServiceQueryHandler(), New ServiceReplyHandler(), New TcpListenerService()}
    Private listenerFlags() As ServiceFlags = {ServiceFlags.Directory, ServiceFlags.Gamespy, ServiceFlags.Gamespy, ServiceFlags.Irc}
#End Region
#Region "Methods"
    ''' <summary>
    ''' Stops the running services and starts those ticked in flags on LocalAddress; True when all
    ''' of them listen.
    ''' </summary>
    Public Function Start(ByVal flags As ServiceFlags) As Boolean
        Dim address As IPAddress = IPAddress.Parse(LocalAddress)
        Dim started As Boolean = True
        For index As Integer = 0 To UBound(listeners)
            listeners(index).Stop()
            If (flags And listenerFlags(index)) <> 0 Then
                started = listeners(index).Start(address) AndAlso started
            End If
        Next
        Return started
    End Function
    ''' <summary>
    ''' Whether any service listens.
    ''' </summary>
    Public Function IsRunning() As Boolean
        For Each listener As ListenerBase In listeners
            If listener.IsListening() Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Searches the keys of a request split on "\" (every other field from start) and returns
    ''' the index of the value after the first key equal to key, or -1.
    ''' </summary>
    Public Shared Function FindValue(ByVal fields() As String, ByVal start As Integer, ByVal key As String) As Integer
        For index As Integer = start To UBound(fields) - 1 Step 2
            If fields(index).Equals(key, StringComparison.Ordinal) Then
                Return index + 1
            End If
        Next
        Return -1
    End Function
    Public Shared Function ConvertHex(ByVal hexText As String) As Byte()
        Dim bytes(hexText.Length \ 2 - 1) As Byte
        For index As Integer = 0 To UBound(bytes)
            bytes(index) = Byte.Parse(hexText.Substring(index * 2, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture)
        Next
        Return bytes
    End Function
    ''' <summary>
    ''' Lower-case hex text of the bytes.
    ''' </summary>
    Public Shared Function ConvertHex(ByVal bytes() As Byte) As String
        Dim builder As New StringBuilder(bytes.Length * 2)
        For Each value As Byte In bytes
            builder.Append(value.ToString("x2", CultureInfo.InvariantCulture))
        Next
        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Random letters, drawn from AppContext.Selector.
    ''' </summary>
    Public Shared Function RandomString(ByVal length As Integer) As String
        Dim builder As New StringBuilder(length)
        SyncLock AppContext.Selector
            For index As Integer = 1 To length
                Dim letter As Integer = AppContext.Selector.Pick(51)
                If letter < 26 Then
                    builder.Append(ChrW(AscW("A"c) + letter))
                Else
                    builder.Append(ChrW(AscW("a"c) + letter - 26))
                End If
            Next
        End SyncLock
        Return builder.ToString()
    End Function
    Protected Overrides Sub Release(ByVal disposing As Boolean)
        For Each listener As ListenerBase In listeners
            listener.Stop()
        Next
        Store.Dispose()
    End Sub
#End Region
End Class
