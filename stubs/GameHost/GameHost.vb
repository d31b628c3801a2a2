' Stand-in for the game's client and server programs, which this machine lacks: it is not the
' game. It writes its process id, folder and arguments to GameHost.log in its working folder and
' stays running until it is ended, as a game would.
Imports System.Diagnostics
Imports System.IO
Imports System.Threading

Module GameHost
    Sub Main(ByVal args() As String)
        File.AppendAllText("GameHost.log", Process.GetCurrentProcess().Id & Environment.NewLine & Directory.GetCurrentDirectory() & Environment.NewLine & String.Join(" ", args) & Environment.NewLine)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
