Imports System.Text

''' <summary>
''' Writes the files a game keeps in its folder, in the forms the launcher reads: a layout file
''' with rectangles and scenes, and a settings file.
''' </summary>
Module GameFolder

    ''' <summary>
    ''' The name of a scene laid out for a screen size.
    ''' </summary>
    Function SceneName(ByVal width As Integer, ByVal height As Integer) As String
        Return S(-503796496) & width & S(-503796728) & height
    End Function

    ''' <summary>
    ''' A layout file: header, one 4000-byte record, footer, five rectangles (their names hold a
    ''' letter of two UTF-8 bytes) and one scene of five placements for each name given.
    ''' Placement 4 of a scene gives the band size 700 x 60.
    ''' </summary>
    Sub WriteLayout(ByVal fileName As String, ParamArray ByVal scenes() As String)
        Dim elements As New MemoryStream()
        Dim writer As New BinaryWriter(elements)
        For index As Integer = 1 To 5
            WriteHead(writer, 25, "r" & ChrW(233) & "ct" & index)
            writer.Write(CUShort(100))
            writer.Write(CUShort(40))
            writer.Write(0UI)
            writer.Write(0)
        Next
        For Each name As String In scenes
            WriteHead(writer, 3, name)
            writer.Write(0UI)
            writer.Write(5)
            For index As Integer = 1 To 5
                writer.Write(index)
                writer.Write(If(index = 5, 700, 10 * index))
                writer.Write(If(index = 5, 60, 10 * index))
                writer.Write(0)
            Next
            writer.Write(0UI)
            writer.Write(0UI)
            writer.Write(0)
            writer.Write(0UI)
            writer.Write(0)
        Next
        writer.Flush()

        Using file As New BinaryWriter(New FileStream(fileName, FileMode.Create))
            file.Write(Encoding.UTF8.GetBytes("TEST"))
            file.Write(1S)
            file.Write(0US)
            file.Write(1S)
            file.Write(14 + 20 + 4000)
            For field As Integer = 1 To 8
                file.Write(0S)
            Next
            file.Write(4000)
            file.Write(New Byte(3999) {})
            file.Write(CInt(8 + elements.Length))
            file.Write(5 + scenes.Length)
            file.Write(elements.ToArray())
        End Using
    End Sub

    Private Sub WriteHead(ByVal writer As BinaryWriter, ByVal kind As Short, ByVal name As String)
        writer.Write(kind)
        writer.Write(0)
        writer.Write(0S)
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(name)
        writer.Write(bytes.Length)
        writer.Write(bytes)
    End Sub

    ''' <summary>
    ''' A settings file in the specific format with one empty section.
    ''' </summary>
    Sub WriteSettings(ByVal fileName As String, ByVal section As String)
        File.WriteAllText(fileName, S(-503799547) & section & S(-503799523) & Environment.NewLine)
    End Sub

End Module
