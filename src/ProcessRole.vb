''' <summary>
''' The program chosen in the window. Values index LaunchState.FileNames / Folders; a server shares the
''' custom name of the client five below it.
''' </summary>
Public Enum ProcessRole
    client1 = 1
    client2Eaw = 2
    client2Op = 3
    client3 = 4
    services = 5
    server2Eaw = 7
    server2Op = 8
    server3 = 9
End Enum

<Flags()>
Public Enum ServiceFlags
    Directory = 1
    Gamespy = 2
    Http = 4
    Irc = 8
End Enum
