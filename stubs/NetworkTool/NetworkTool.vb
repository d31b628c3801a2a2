' Stand-in for the system's network reset tool, which this machine lacks: it is not that tool and
' resets nothing. It adds a line with its arguments to the .log file beside itself (named as
' it is run) and ends.
Imports System.IO
Imports System.Reflection

Module NetworkTool
    Sub Main(ByVal args() As String)
        File.AppendAllText(Assembly.GetEntryAssembly().Location & ".log", DateTime.Now.ToString("o") & " " & String.Join(" ", args) & Environment.NewLine)
    End Sub
End Module
