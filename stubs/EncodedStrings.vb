' Stand-in for the program's hidden string store, whose texts are not part of this project. It is
' not the original: every id gives a neutral placeholder, "s" and the id's digits. Only where a
' caller's own code fixes the form of the value does an id give an invented value that meets that
' form; each such id names its constraint and the line that sets it.
Public NotInheritable Class EncodedStrings

    Public Shared Function LoadString(ByVal id As Integer) As String
        Select Case id
            ' One character, the "x"c that LayoutLoader.vb:82 looks for; frmMain.vb:46-47 splits
            ' every resolution entry on it.
            Case -503796728
                Return "x"
            ' One character, not "x" and not the "s" every placeholder starts with:
            ' LayoutLoader.vb:81 tests it and reads the width from Substring(1).
            Case -503796496
                Return "#"
            ' Entries that each hold the separator above, joined by the delimiter -503799310 that
            ' frmMain.vb:35-37 joins and splits with (none empty, none holding the delimiter).
            Case -503797170
                Dim delimiter As String = LoadString(-503799310)
                Return "640x480" & delimiter & "800x600" & delimiter & "1024x768" & delimiter & "1280x1024"
            ' Default resolution: two numbers around the separator, at most 9 characters
            ' (frmMain.vb:135, 470-479).
            Case -503797278
                Return "800x600"
            ' An IPv4 address as IPAddress.ToString writes it, always on this machine
            ' (frmMain.vb:315, 324).
            Case -503796824
                Return "127.0.0.1"
            ' The system's directory separator (frmMain.vb:526-527).
            Case -503799139
                Return IO.Path.DirectorySeparatorChar.ToString()
            ' Control Names: BttnPath_Click takes Substring(4) of a path button's Name and
            ' BttnClearPath_Click Substring(9) of a clear button's Name, and prefix it with
            ' -503802851 to find the label (frmMain.vb:982, 1033). The key after the head is the
            ' same in the three Names of one path; -503802857 stands in the keys of the labels
            ' whose dialog presets -503802846 (frmMain.vb:994).
            Case -503803523, -503803401, -503800265, -503803882, -503803409, -503800274, -503803664
                Return Placeholder(id).Substring(0, 4) & PathKey(id)
            Case -503800189, -503803617, -503800228, -503803828, -503803456, -503800318, -503803681
                Return Placeholder(id).Substring(0, 9) & PathKey(id)
            Case -503800148, -503803590, -503800200, -503803799, -503803461, -503800068, -503803704
                Return LoadString(-503802851) & PathKey(id)
            Case -503802857
                Return "+"
            ' Completes a file-dialog Filter, description then pattern (frmMain.vb:1005).
            Case -503802780
                Return Placeholder(id) & "|*"
            ' IniFile: the trimmed characters hold no marker (IniFile.vb:40); one-character
            ' section start, section end equal to "]"c (IniFile.vb:123-133) and quote
            ' (IniFile.vb:190, Substring(1, Length - 2)); "=" padded only with trimmed characters
            ' (IniFile.vb:389); the comment spacer only of trimmed characters (IniFile.vb:352).
            Case -503798625
                Return " " & vbTab
            Case -503799547
                Return "<"
            Case -503799523
                Return "]"
            Case -503798416
                Return "'"
            Case -503798423
                Return "="
            Case -503792027
                Return " "
            ' Request end: 7 characters (ServiceReplyHandler.vb:42 Substring(14, Length - 21);
            ' ClientSessionStore.vb:203 writes 7 bytes of it), a key with an empty value so that
            ' a request splits into an odd number of fields.
            Case -503793021
                Return "\" & Placeholder(id).Substring(0, 5) & "\"
            ' 14 characters (ServiceReplyHandler.vb:42 Substring(14, ...)).
            Case -503793195
                Return "\" & Placeholder(id) & "\s\"
            ' Hex of at least 8 bytes whose first byte Xor &HEC is 7, the key length that
            ' ClientSessionStore.vb:292-298 reads from it.
            Case -503799479
                Return "EB50379947900000"
            ' Hex: the list key (ClientSessionStore.vb:20, 218) and the chat salt
            ' (EncryptedSession.vb:19), 1 to 255 bytes; 5 keeps the key inside the 8-byte header.
            Case -503799435
                Return "5037994350"
            ' Hex of what ClientSessionStore's encoder itself makes of a list with no server
            ' (ClientSessionStore.vb:178 sends it as is).
            Case -503799458
                Return "EB5037994790000083FD67DFE6CE8B"
            ' At least 16 UTF-8 bytes, the chat key (EncryptedSession.vb:19, 42).
            Case -503796106
                Return Placeholder(id) & Placeholder(id)
            ' The ":"c that PurgeServers rebuilds the server key with (ClientSessionStore.vb:111, 248).
            Case -503792159
                Return ":"
        End Select
        Return Placeholder(id)
    End Function

    Private Shared Function Placeholder(ByVal id As Integer) As String
        Return "s" & (-CLng(id)).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The key shared by the path button, clear button and label of one path, in the order the
    ''' ids are listed above.
    ''' </summary>
    Private Shared Function PathKey(ByVal id As Integer) As String
        Dim groups()() As Integer = {
            New Integer() {-503803523, -503803401, -503800265, -503803882, -503803409, -503800274, -503803664},
            New Integer() {-503800189, -503803617, -503800228, -503803828, -503803456, -503800318, -503803681},
            New Integer() {-503800148, -503803590, -503800200, -503803799, -503803461, -503800068, -503803704}}
        For Each group As Integer() In groups
            Dim index As Integer = Array.IndexOf(group, id)
            If index >= 0 Then
                If index >= 4 Then
                    Return CStr(index) & LoadString(-503802857)
                End If
                Return CStr(index)
            End If
        Next
        Return String.Empty
    End Function

End Class
