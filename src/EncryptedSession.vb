Imports System.Collections.Concurrent
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Socket wrapper holding one keystream state per direction, each advanced byte by byte through
''' Transform.
''' </summary>
Public NotInheritable Class EncryptedSession
    Inherits SocketWrapper

#Region "Variables"
    Public SessionId As Long
    Public ClientName, ClientAddress, ClientTag As String
    Public RecordsById As Dictionary(Of Long, String) = New Dictionary(Of Long, String)
    Public Attempts, BytesRead As Integer
    Public ReadCipher, WriteCipher As CipherState
    Public ReceiveBuffer() As Byte
#End Region
#Region "Constructors"
    Sub New(ByVal initialize As Boolean)
        If initialize Then
            ' Seed must give at least 16 bytes and salt at least one, since InitializeCipher reads
            ' seed(0..15) and takes k Mod salt.Length.
            Dim seed() As Byte = Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503796106)), salt() As Byte = HelperUtilities.ConvertHex(EncodedStrings.LoadString(-503799435))
            InitializeCipher(ReadCipher, seed, salt)
            ' Both directions start from the same key and the same state.
            InitializeCipher(WriteCipher, seed, salt)
            ReceiveBuffer = New Byte(2047) {}
        End If
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Both branches advance the state one keystream byte per data byte, so the output is the same
    ''' either way; only the first call sets IsInitialized.
    ''' </summary>
    Public Sub Transform(ByRef cipher As CipherState, ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer)
        If cipher.IsInitialized Then
            Do While count > 0
                ApplyKeystream(cipher, data, offset, 1)
                offset += 1
                count -= 1
            Loop
        Else
            cipher.IsInitialized = True
            ApplyKeystream(cipher, data, offset, count)
        End If
    End Sub
    ''' <summary>
    ''' CipherState is a structure, so ByRef is what makes the reset indices land in the caller's
    ''' field rather than in a copy.
    ''' </summary>
    Private Sub InitializeCipher(ByRef cipher As CipherState, ByVal seed() As Byte, ByVal salt() As Byte)
        Dim mixedKey(15) As Byte, i, swapIndex, temp, keyIndex, k As Integer
        For k = 0 To 15
            ' The salt repeats: with a 4-byte salt, key bytes 4 to 7 reuse salt bytes 0 to 3.
            mixedKey(k) = seed(k) Xor salt(k Mod salt.Length)
        Next

        cipher.IndexI = 0
        cipher.IndexJ = 0
        ReDim cipher.SBox(255)

        For i = 0 To 255
            cipher.SBox(i) = CByte(255 - i)
        Next

        i = 0
        keyIndex = 0
        Do
            ' swapIndex starts at 0; for i=0, SBox(0)=255 and key byte 3, it becomes (0+255+3) And
            ' 255 = 2.
            swapIndex = (swapIndex + cipher.SBox(i) + CInt(mixedKey(keyIndex))) And 255

            temp = CInt(cipher.SBox(swapIndex))
            cipher.SBox(swapIndex) = cipher.SBox(i)
            cipher.SBox(i) = CByte(temp)

            i += 1
            keyIndex = (keyIndex + 1) And 15
        Loop While i < 256
    End Sub
    Private Sub ApplyKeystream(ByRef cipher As CipherState, ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer)
        Dim value As Integer
        Do While count > 0
            cipher.IndexI = (cipher.IndexI + 1) And 255
            value = cipher.SBox(cipher.IndexI)
            cipher.IndexJ = (cipher.IndexJ + value) And 255

            cipher.SBox(cipher.IndexI) = cipher.SBox(cipher.IndexJ)
            cipher.SBox(cipher.IndexJ) = CByte(value)

            ' After the swap, value is the new SBox(IndexJ), so this sums the two swapped entries
            ' mod 256, e.g. 200+100 gives 44.
            value = (value + cipher.SBox(cipher.IndexI)) And 255

            data(offset) = data(offset) Xor cipher.SBox(value)
            offset += 1
            count -= 1
        Loop
    End Sub
#End Region
#Region "Structures"
    Public Structure CipherState
        Public IndexI, IndexJ As Integer
        Public SBox() As Byte
        Public IsInitialized As Boolean
    End Structure
#End Region
End Class
