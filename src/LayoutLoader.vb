' Loads a binary layout file into a header, a table of raw records, a footer and a list of typed
' UI elements, then moves and resizes the elements of named scenes so that a layout built for one
' resolution fits the actual screen, and writes the file back. ChooseVariant drives the whole
' sequence. It checks the screen against a per-mode minimum, calls LoadFile, scans element names
' for resolution variants and picks one. It then runs AdjustLayout or AdjustWideLayout, followed
' by UpdateOffsets and SaveFile, and always ends with Release. The four instance fields are shared
' state: LoadFile fills them and Release clears them, so the adjust, offset and save steps only
' work between those two calls. Each nested record type reads and writes its fields in a fixed
' order and reports its encoded byte count through Size, which UpdateOffsets sums to rebuild file
' positions.
Imports System.IO

Partial Public NotInheritable Class LayoutLoader
    Inherits DisposableBase

    ' === CONSTANTS =========================================================
    Private minimumSizes() As Size = New Size() {
        New Size(),
        New Size(640, 480),
        New Size(640, 480),
        New Size(800, 600),
        New Size(1024, 768)
    }
    ''' <summary>
    ''' Base layout size per DisplayMode, indexed by the mode's numeric value in the same way as
    ''' minimumSizes above, with an empty Size at index 0. The adjust methods take this as the
    ''' source layout. ChooseVariant keeps only variants strictly wider than this width, so in the
    ''' mode mapped to 1024x768 a 1024-wide variant is never a candidate.
    ''' </summary>
    Private layoutSizes() As Size = New Size() {
        New Size(),
        New Size(800, 600),
        New Size(800, 600),
        New Size(800, 600),
        New Size(1024, 768)
    }

    ' === TYPES =============================================================
    Private Enum ElementKind As Short
        ''' <summary>
        ''' Each value is the first character of a serialized element. LoadFile peeks it to choose
        ''' the element class, and any value not listed here makes the load fail.
        ''' </summary>
        Bitmap = 1
        Scene = 3
        Button = 8
        TextEdit = 9
        StateBtn = 10
        Slider = 11
        ScrollBox = 15
        RadioGroup = 17
        TextRect = 21
        GenericRect = 25
    End Enum

    ' === VARIABLES =========================================================
    Private header As FileHeader
    ''' <summary>
    ''' Keyed by zero-based position in the record table, in read order. While loaded, each bitmap
    ''' element's RecordIndex holds one of these keys rather than a file offset.
    ''' </summary>
    Private records As Dictionary(Of Integer, RecordEntry)
    ''' <summary>
    ''' Read right after the record table. Its ElementCount tells LoadFile how many elements follow,
    ''' and UpdateOffsets rewrites both its counters before a save.
    ''' </summary>
    Private footer As FileFooter
    ''' <summary>
    ''' Elements in file order plus a lookup by unique name. Release tests this field for Nothing to
    ''' decide whether anything is loaded.
    ''' </summary>
    Private elements As ElementTable

    ' === CODE ==============================================================

    ' ====================================================================
    Public Function ChooseVariant(
                            ByVal mode As DisplayMode,
                            ByVal path As String,
                            ByVal resolution As Size
                        ) As Boolean
        ' Stays False on every early exit: when the screen is below the mode's minimum, when
        ' loading fails, or when no variant is wider than the base layout.
        Dim result As Boolean

        ' Both dimensions must reach the minimum. For example, against an 800x600 minimum, a
        ' 1024x576 screen fails on height and the file is never opened.
        If Not (
                      resolution.Width >= minimumSizes(mode).Width AndAlso
                      (resolution.Height >= minimumSizes(mode).Height)
                      ) Then GoTo Finish

        ' A failed load still goes through Finish, so Release clears whatever part of the state
        ' was filled.
        If Not Me.LoadFile(path) Then GoTo Finish

        ' Collects the sizes of the variants that are wider than the base layout, in element
        ' order. These are the candidates for adaptation when no variant matches the screen
        ' exactly.
        Dim modes As New List(Of Size)
        Dim lastIndex, index As Integer
        Dim name As String
        Dim separator As Integer
        Dim modeSize As Size
        Dim pick As Integer

        ' Every element is examined, whatever its kind. Only its name decides whether it describes
        ' a resolution variant.
        lastIndex = (Me.elements.Count - 1)

        For index = 0 To lastIndex
            name = Me.elements.Get(index).Name.Value

            ' Only names that begin with the prefix returned by EncodedStrings.LoadString count as
            ' variants. The rest of the name is parsed as a width, an x and a height.
            If name.StartsWith(EncodedStrings.LoadString(-503796496), StringComparison.Ordinal) Then
                ' Finds the first x after the start of the name. The width is read from index 1 up
                ' to this position, so exactly one leading character is skipped.
                separator = name.IndexOf("x"c)

                ' Requiring the x at index 4 or later guarantees at least three width digits. For
                ' a name made of one prefix character followed by 1280x1024, separator is 5, the
                ' width is Substring(1, 4) = 1280 and the height is Substring(6) = 1024.
                If separator >= 4 Then
                    ' NumberStyles.None accepts digits only. A sign, a space or any other
                    ' character in either part throws a FormatException, which propagates out of
                    ' ChooseVariant.
                    modeSize = New Size(
                        Integer.Parse(
                            name.Substring(1, (separator - 1)),
                            Globalization.NumberStyles.None,
                            Globalization.CultureInfo.InvariantCulture
                        ),
                        Integer.Parse(
                            name.Substring(separator + 1), Globalization.NumberStyles.None,
                            Globalization.CultureInfo.InvariantCulture
                        )
                    )

                    ' The file already holds a variant for this exact screen, so the method
                    ' returns True without adjusting or saving anything.
                    If modeSize.Width = resolution.Width AndAlso modeSize.Height = resolution.Height Then
                        result = True
                        GoTo Finish
                    End If

                    ' Only the width is compared here. A variant that is wider than the base but
                    ' shorter than it is still kept as a candidate.
                    If modeSize.Width > layoutSizes(mode).Width Then
                        modes.Add(modeSize)
                    End If
                End If

            End If

        Next

        If modes.Count > 0 Then
            ' Searches from the last candidate back to the first for one whose width equals the
            ' screen width. If the loop runs out, the counter ends at -1, which is the signal
            ' tested on the next step.
            For pick = (modes.Count - 1) To 0 Step -1
                If modes(pick).Width = resolution.Width Then Exit For
            Next pick

            ' No candidate matches the screen width, so AppContext.Selector.Pick chooses one,
            ' given the last valid index as its argument.
            If pick = -1 Then pick = AppContext.Selector.Pick((modes.Count - 1))

            ' Modes not named in either case leave result False, so nothing is adjusted, offset or
            ' saved.
            Select Case mode
                Case DisplayMode.Width800Min, DisplayMode.Width800Max, DisplayMode.Width800640Max
                    ' Passing Nothing for both the writer and the reader selects the in-place
                    ' editing branch of the adjust method.
                    result = Me.AdjustLayout(layoutSizes(mode).Width, layoutSizes(mode).Height, modes(pick).Width, modes(pick).Height,
                        resolution.Width, resolution.Height, Nothing, Nothing)

                Case DisplayMode.Width1024Max
                    result = Me.AdjustWideLayout(layoutSizes(mode).Width, layoutSizes(mode).Height, modes(pick).Width, modes(pick).Height,
                        resolution.Width, resolution.Height, Nothing, Nothing)
            End Select

            ' Offsets must be recomputed before saving because renaming elements changes their
            ' encoded sizes. AndAlso stops at the first False, so a failed adjustment never
            ' overwrites the file.
            result = (result AndAlso Me.UpdateOffsets() AndAlso Me.SaveFile(path))

        End If

Finish:
        ' Runs on every path, including the exact-match return. The loader therefore keeps no
        ' state between calls, and each call reloads the file.
        Me.Release(True)
        Return result

    End Function

    ' ====================================================================
    Protected Overrides Sub Release(
                                    ByVal disposing As Boolean
                                )
        ' The elements field is the marker, so a second call does nothing. The whole loaded object
        ' graph is dropped together.
        If Me.elements IsNot Nothing Then
            Me.header = Nothing
            Me.records = Nothing
            Me.footer = Nothing
            Me.elements = Nothing
            ' Forces a collection right after the references are dropped, so the graph of a large
            ' file can be reclaimed at once.
            GC.Collect()
        End If
    End Sub

    ' ====================================================================
    Private Function LoadFile(
                                ByVal path As String
                            ) As Boolean
        ' 4 << 10 is 4096 bytes. Shorter files are rejected before any parsing.
        Const minimumLength As Integer = (4 << 10)

        Dim loaded As Boolean

        ' A missing file, a file that cannot be opened and a file that is too short all return
        ' False without throwing.
        If File.Exists(path) Then

            Dim stream As FileStream

            ' Any failure to open, such as a sharing or permission error, is treated as an
            ' unreadable file.
            Try
                stream = New FileStream(path, FileMode.Open, FileAccess.Read)
            Catch
                stream = Nothing
            End Try

            If stream IsNot Nothing Then
                ' The Using block closes the stream on every exit from parsing, including an
                ' exception from an element reader.
                Using stream

                    If stream.Length >= minimumLength Then
                        ' The reader uses the default UTF-8 encoding. This matters for PeekChar
                        ' below, which peeks a character rather than a raw byte.
                        Dim reader As New BinaryReader(stream)

                        Try

                            ' The header comes first. Its FooterOffset marks the exact position
                            ' where the record table ends.
                            Me.header = New FileHeader() : Me.header.Read(reader)

                            Me.records = New Dictionary(Of Integer, RecordEntry)()

                            Dim index As Integer
                            ' Maps each record's file offset to its index. Bitmap elements store
                            ' offsets on disk, and this map converts them into record keys.
                            Dim offsetMap As New Dictionary(Of Integer, Integer)()

                            index = 0

                            ' Records are read back to back until the stream lands exactly on
                            ' FooterOffset. For example, with a 14-byte header and records of 120
                            ' and 70 bytes, the positions after each read are 134 and 204, so
                            ' FooterOffset must be 204.
                            Do
                                Dim entry As New RecordEntry()
                                entry.Read(reader)

                                Dim position As Long

                                position = stream.Position

                                ' Reading past FooterOffset means the record sizes disagree with
                                ' the header, and the load fails.
                                If position > Me.header.FooterOffset Then GoTo Fail
                                Me.records.Add(index, entry)
                                offsetMap.Add(entry.Offset, index)

                                ' The record that ends exactly at the footer is stored before the
                                ' loop stops, so every record is kept.
                                If position = Me.header.FooterOffset Then Exit Do

                                index += 1
                            Loop While index <= Int32.MaxValue

                            ' The footer sits directly after the last record, so it is read from
                            ' the current position with no seek.
                            Me.footer = New FileFooter() : Me.footer.Read(reader)
                            Me.elements = New ElementTable()

                            Dim lastElement As Integer = Me.footer.ElementCount

                            ' Counts from 1 to ElementCount inclusive. A count of zero or less
                            ' reads no elements and still counts as a successful load.
                            index = 1

                            While index <= lastElement
                                ' PeekChar does not advance the stream, so the kind value remains
                                ' in place for item.Read to consume.
                                Dim kind As ElementKind = CType(reader.PeekChar(), ElementKind)
                                Dim item As Element = Nothing

                                Select Case kind
                                    Case ElementKind.Bitmap : item = New BitmapElement()
                                    Case ElementKind.Scene : item = New SceneElement()
                                    Case ElementKind.Button : item = New ButtonElement()
                                    Case ElementKind.TextEdit : item = New TextEditElement()
                                    Case ElementKind.StateBtn : item = New StateButtonElement()
                                    Case ElementKind.Slider : item = New SliderElement()
                                    Case ElementKind.ScrollBox : item = New ScrollBoxElement()
                                    Case ElementKind.RadioGroup : item = New RadioGroupElement()
                                    Case ElementKind.TextRect : item = New TextRectElement()
                                    Case ElementKind.GenericRect : item = New GenericRectElement()
                                    ' An unknown kind stops parsing with loaded left False.
                                    ' Elements read so far stay in the fields until Release clears
                                    ' them.
                                    Case Else : GoTo Fail
                                End Select

                                item.Read(reader)

                                ' An element whose fields claim more data than the file holds
                                ' fails the load here.
                                If stream.Position > stream.Length Then GoTo Fail

                                ' On disk a bitmap refers to its record by file offset. In memory
                                ' that offset is replaced with the record's index. An offset that
                                ' matches no record start throws KeyNotFoundException.
                                If kind = ElementKind.Bitmap Then
                                    With DirectCast(item, BitmapElement)
                                        .RecordIndex = offsetMap(.RecordIndex)
                                    End With
                                End If

                                Me.elements.Add(item)

                                index += 1
                            End While

                            ' Add does not index names, so Contains and Find only see elements
                            ' after this rebuild.
                            Me.elements.Rebuild()
                            loaded = True
' Reached both on success and through GoTo Fail, so the loaded flag is what tells the two paths
' apart.
Fail:
                        Finally
                            reader.Dispose()
                        End Try
                    End If

                End Using
            End If

        End If

        Return loaded

    End Function

    ' ====================================================================
    Private Function UpdateOffsets(
                                ) As Boolean
        ' Recomputes every position in the order SaveFile writes: the header at 0, the records
        ' back to back, the footer, then the elements. It must run after any change to names or
        ' data and before SaveFile.
        Me.header.Offset = 0

        Dim index As Integer
        Dim offset As Integer

        ' Records start right after the 14-byte header. Continuing the load example, two records
        ' of 120 and 70 bytes get offsets 14 and 134, and FooterOffset becomes 204.
        offset = Me.header.Size()

        ' The enumeration order here must match the enumeration order in SaveFile, because each
        ' record's stored Offset is what bitmaps are written with.
        For Each pair In Me.records
            pair.Value.Offset = offset
            offset += pair.Value.Size()
        Next

        ' The footer begins where the record table ends, so the header's FooterOffset and the
        ' footer's own Offset are the same value.
        Me.header.FooterOffset = offset

        Me.footer.Offset = offset
        offset += Me.footer.Size()

        ' Each element's Size includes its name's UTF-8 byte count, so a renamed scene moves every
        ' element after it.
        For index = 0 To (Me.elements.Count - 1)
            With Me.elements.Get(index)
                .Offset = offset
                offset += .Size()
            End With
        Next

        ' PayloadLength covers the footer plus all elements, measured from the footer's start to
        ' the end of the last element.
        With Me.footer
            .PayloadLength = (offset - .Offset)
            .ElementCount = Me.elements.Count()
        End With

        ' There is no failing case, so ChooseVariant's AndAlso chain always continues to SaveFile.
        Return True

    End Function

    ' ====================================================================
    Private Function SaveFile(
                                    ByVal path As String
                                ) As Boolean
        Dim stream As FileStream
        Dim saved As Boolean
        Dim index As Integer

        Try
            ' FileMode.Create truncates an existing file. If opening fails, nothing is written and
            ' the method returns False.
            stream = New FileStream(path, FileMode.Create, FileAccess.Write)
        Catch
            stream = Nothing
        End Try

        If stream IsNot Nothing Then
            Using stream
                ' Default UTF-8 encoding, matching the reader used by LoadFile.
                Dim writer As New BinaryWriter(stream)

                Try
                    ' The write order mirrors the read order in LoadFile: header, records, footer,
                    ' then elements.
                    Me.header.Write(writer)

                    For Each pair In Me.records
                        pair.Value.Write(writer)
                    Next

                    Me.footer.Write(writer)

                    For index = 0 To (Me.elements.Count - 1)
                        Dim item As Element = Me.elements.Get(index)

                        ' Before writing, the record index is swapped for the record's current
                        ' file offset, and it is restored afterwards so the in-memory meaning
                        ' survives. For example, index 1 whose record has Offset 134 and Length 50
                        ' is written as RecordIndex 134 with DataSize 70, then set back to 1.
                        If item.Kind = ElementKind.Bitmap Then

                            With DirectCast(item, BitmapElement)
                                Dim recordIndex As Integer = .RecordIndex
                                Dim record As RecordEntry

                                record = Me.records(recordIndex)

                                .DataSize = record.Size()
                                .RecordIndex = record.Offset
                                .Write(writer)
                                .RecordIndex = recordIndex
                            End With

                        Else
                            item.Write(writer)
                        End If
                    Next

                Finally
                    writer.Dispose()
                End Try

            End Using

            ' Set only after the Using block finishes normally. An exception from any Write
            ' propagates once the writer and the stream are disposed.
            saved = True
        End If

        Return saved

    End Function

    ' ====================================================================
    Private Function AdjustLayout(
                                    ByVal layoutWidth As Integer,
                                    ByVal layoutHeight As Integer,
                                    ByVal modeWidth As Integer,
                                    ByVal modeHeight As Integer,
                                    ByVal screenWidth As Integer,
                                    ByVal screenHeight As Integer,
                                    ByVal writer As BinaryWriter,
                                    ByVal reader As BinaryReader
                                    ) As Boolean
        ' A non-null writer records the variant scenes' names and placements. A non-null reader
        ' takes values from the stream. With both Nothing, which is how ChooseVariant calls it,
        ' the scenes are renamed and repositioned in place. The result is False only when the base
        ' layout scene is missing.
        Dim result As Boolean
        Dim names() As String

        Dim sceneWidth, sceneHeight, margin As Integer

        ' names(0) is the base layout scene and names(1) is a second scene for the same base size.
        ' Both are built as prefix, width, separator and height from EncodedStrings pieces.
        names = New String() {EncodedStrings.LoadString(-503796496) & layoutWidth & EncodedStrings.LoadString(-503796728) & layoutHeight,
                              EncodedStrings.LoadString(-503796736) & layoutWidth & EncodedStrings.LoadString(-503796728) & layoutHeight}

        ' Without the base scene there are no reference measures, so the method returns False
        ' before changing anything.
        If Me.elements.Contains(names(0)) Then
            Dim scene As SceneElement = DirectCast(Me.elements.Find(names(0)), SceneElement)

            ' The X and Y of the base scene's fifth placement are taken as sceneWidth and
            ' sceneHeight. They serve below as the centred block width and as the height of the
            ' top and bottom bands.
            With scene.Placements.Items(4)
                sceneWidth = .X : sceneHeight = .Y
            End With

            If Me.elements.Contains(names(1)) Then
                scene = DirectCast(Me.elements.Find(names(1)), SceneElement)

                ' Placement Ids are one-based element numbers, hence Id - 1. The width of the
                ' rectangle referenced by the first placement becomes the right-edge margin. If
                ' the second scene is absent, margin stays 0.
                With DirectCast(Me.elements.Get(scene.Placements.Items(0).Id - 1), GenericRectElement)
                    margin = .Width
                End With
            End If
        Else
            result = False
            GoTo Done
        End If

        ' Three families of scenes named by width alone. The first entry is empty, so its names
        ' are just the separator string followed by the width.
        names = New String() {String.Empty, EncodedStrings.LoadString(-503796707), EncodedStrings.LoadString(-503796716)}

        For index As Integer = 0 To UBound(names)
            ' Renaming a scene from its variant name to its screen name makes it the scene for the
            ' current screen width.
            Dim modeName As String = names(index) & EncodedStrings.LoadString(-503796689) & modeWidth
            Dim screenName As String = names(index) & EncodedStrings.LoadString(-503796689) & screenWidth

            If Me.elements.Contains(modeName) Then

                With DirectCast(Me.elements.Find(modeName), SceneElement)

                    ' Writer branch: emits the scene's name followed by its first placement.
                    If Not writer Is Nothing Then

                        writer.Write(.Name.Value)
                        .Placements.Items(0).Write(writer)

                    ElseIf Not reader Is Nothing Then

                        .Name.Value = reader.ReadString()
                        Dim placement As New Placement(reader)
                        .Placements.Items(0) = placement

                    Else

                        ' In-place branch: the first placement moves to the screen centre. For
                        ' example, a 1280x1024 screen gives (640, 512).
                        .Name.Value = screenName

                        With .Placements.Items(0)
                            .X = screenWidth >> 1
                            .Y = screenHeight >> 1
                        End With

                    End If

                End With
            End If

        Next

        ' Three scene families named by width and height. Their placements point at rectangles,
        ' which are repositioned part by part below.
        names = New String() {EncodedStrings.LoadString(-503796496), EncodedStrings.LoadString(-503796686), EncodedStrings.LoadString(-503796736)}

        For index As Integer = 0 To UBound(names)
            Dim layoutName As String = names(index) & layoutWidth & EncodedStrings.LoadString(-503796728) & layoutHeight
            Dim modeName As String = names(index) & modeWidth & EncodedStrings.LoadString(-503796728) & modeHeight
            Dim screenName As String = names(index) & screenWidth & EncodedStrings.LoadString(-503796728) & screenHeight

            ' Both scenes must exist. Placements are paired by position, so the base scene needs
            ' at least as many placements as the variant scene.
            If Me.elements.Contains(layoutName) AndAlso Me.elements.Contains(modeName) Then
                Dim layoutScene As SceneElement = DirectCast(Me.elements.Find(layoutName), SceneElement)
                Dim modeScene As SceneElement = DirectCast(Me.elements.Find(modeName), SceneElement)

                Dim offsetX, centerX, stepX As Integer

                ' The writer branch records the name and the placement count here. Each placement
                ' and its rectangle size follow inside the loop.
                If Not writer Is Nothing Then

                    writer.Write(modeScene.Name.Value)
                    writer.Write(modeScene.Placements.Items.Length)

                ElseIf Not reader Is Nothing Then

                    modeScene.Name.Value = reader.ReadString()

                Else
                    modeScene.Name.Value = screenName
                End If

                ' offsetX centres sceneWidth within the base width, centerX centres it within the
                ' screen, and stepX is one eighth of the extra width. For base 800, sceneWidth 600
                ' and screen 1280, they are 100, 340 and 60.
                offsetX = (layoutWidth - sceneWidth) >> 1
                centerX = (screenWidth - sceneWidth) >> 1
                stepX = (screenWidth - layoutWidth) >> 3

                For part As Integer = 0 To UBound(modeScene.Placements.Items)
                    Dim layoutPlacement As Placement = layoutScene.Placements.Items(part)
                    Dim modePlacement As Placement = modeScene.Placements.Items(part)
                    ' Each placement must reference a GenericRectElement. Any other kind makes
                    ' DirectCast throw.
                    Dim layoutRect As GenericRectElement = DirectCast(Me.elements.Get(layoutPlacement.Id - 1), GenericRectElement)
                    Dim modeRect As GenericRectElement = DirectCast(Me.elements.Get(modePlacement.Id - 1), GenericRectElement)

                    ' Writer branch: the placement, then the rectangle's width and height as
                    ' UInt16 values.
                    If Not writer Is Nothing Then

                        modePlacement.Write(writer)

                        writer.Write(modeRect.Width)
                        writer.Write(modeRect.Height)

                    ElseIf Not reader Is Nothing Then

                        modePlacement = New Placement(reader)

                        modeRect.Width = reader.ReadUInt16()
                        modeRect.Height = reader.ReadUInt16()

                    Else

                        ' Branches on the scene family, so each family gets its own arrangement
                        ' rule.
                        Select Case index
                            Case 0
                                Select Case part

                                    ' The first four parts keep their base positions unchanged.
                                    Case 0, 1, 2, 3
                                        Continue For

                                    ' Part 4's rectangle is renamed for the screen width, spans
                                    ' the full width and fills the height between two bands. For a
                                    ' 1024-high screen and sceneHeight 100, the height is 824.
                                    ' CUShort throws OverflowException if the value is negative.
                                    Case 4
                                        With modeRect
                                            .Name.Value = EncodedStrings.LoadString(-503796658) & screenWidth
                                            .Width = CUShort(screenWidth)
                                            .Height = CUShort(screenHeight - sceneHeight - sceneHeight)
                                        End With
                                    ' Parts 5 to 7 shift by centerX - offsetX, start half a step
                                    ' to the left, sit half a step apart and go to the bottom
                                    ' band. With the numbers above and base X 200, they land at X
                                    ' 410, 440 and 470.
                                    Case 5, 6, 7
                                        With modePlacement
                                            .X = (layoutPlacement.X - offsetX + centerX - (stepX >> 1) + ((part - 5) * (stepX \ 2)))
                                            .Y = (screenHeight - sceneHeight)
                                        End With
                                    ' Parts 8 to 11 take slots 0, 2, 3 and 1 at a third of stepX
                                    ' each. With stepX 60, they are offset by 0, 40, 60 and 20.
                                    ' Their Y is unchanged.
                                    Case 8, 9, 10, 11
                                        Dim order() As Integer = New Integer() {0, 2, 3, 1}
                                        modePlacement.X = (layoutPlacement.X - offsetX + centerX - (stepX >> 1) + (order(part - 8) * (stepX \ 3)))

                                    ' Part 12 sits directly above the bottom band and stretches to
                                    ' the full screen width.
                                    Case 12
                                        modePlacement.Y = (screenHeight - sceneHeight - layoutRect.Height)
                                        modeRect.Width = CUShort(screenWidth)
                                    ' Part 13 sits at the same height, with X derived from the
                                    ' centred block and the base rectangle's width.
                                    Case 13
                                        With modePlacement
                                            .X = centerX - (layoutRect.Width >> 1) + sceneWidth
                                            .Y = (screenHeight - sceneHeight - layoutRect.Height)
                                        End With
                                End Select
                            ' In the second family, parts 0 to 5 stack above the bottom band, one
                            ' row each, with part 0 highest. For screen height 1024, sceneHeight
                            ' 100 and rows of 20, part 0 gets Y 804 and part 5 gets 904.
                            Case 1
                                If part <= 5 Then

                                    modePlacement.Y = (screenHeight - sceneHeight) - ((6 - part) * layoutRect.Height)
                                    modeRect.Width = CUShort(screenWidth)
                                Else

                                    ' Later parts form a grid of four columns. Parts 6-9 sit six
                                    ' rows up ((33-6)>>2 = 6), parts 10-13 sit five rows up, and
                                    ' so on down to parts 26-29 at one row.
                                    With modePlacement
                                        .X = (layoutPlacement.X - offsetX + centerX - (stepX >> 1) + (((part - 6) Mod 4) * (stepX \ 3)))
                                        .Y = (screenHeight - sceneHeight - (((33 - part) >> 2) * layoutRect.Height))
                                    End With
                                End If

                            ' In the third family, every part moves to the right edge, margin
                            ' pixels from it.
                            Case 2
                                modePlacement.X = (screenWidth - margin)

                                If part = 0 Then
                                    modeRect.Height = CUShort(screenHeight - sceneHeight - sceneHeight)
                                ElseIf part = 1 Then
                                    ' Integer division. For example, a 1024-high screen gives Y
                                    ' 113.
                                    modePlacement.Y = (screenHeight \ 9)
                                End If
                        End Select
                    End If

                Next

            End If

        Next

        ' Nine scene families whose placements reference bitmaps. These are moved using the bounds
        ' stored in each bitmap's record.
        names = New String() {EncodedStrings.LoadString(-503796655), EncodedStrings.LoadString(-503796632),
                              EncodedStrings.LoadString(-503796637), EncodedStrings.LoadString(-503796614),
                              EncodedStrings.LoadString(-503796619), EncodedStrings.LoadString(-503796340),
                              EncodedStrings.LoadString(-503796345), EncodedStrings.LoadString(-503796322),
                              EncodedStrings.LoadString(-503796311)}

        For index As Integer = 0 To UBound(names)
            ' Names are built as family name, separator string, width, x-separator and height, for
            ' the variant and for the screen.
            Dim modeName As String = names(index) & EncodedStrings.LoadString(-503796320) & modeWidth & EncodedStrings.LoadString(-503796728) & modeHeight
            Dim screenName As String = names(index) & EncodedStrings.LoadString(-503796320) & screenWidth & EncodedStrings.LoadString(-503796728) & screenHeight

            If Me.elements.Contains(modeName) Then
                Dim modeScene As SceneElement = DirectCast(Me.elements.Find(modeName), SceneElement)

                If Not writer Is Nothing Then

                    writer.Write(modeScene.Name.Value)
                    writer.Write(modeScene.Placements.Items.Length)

                ElseIf Not reader Is Nothing Then

                    modeScene.Name.Value = reader.ReadString()

                Else
                    modeScene.Name.Value = screenName
                End If

                ' Every placement of the variant scene is handled. No matching base scene is
                ' needed, because the positions come from the record bounds.
                For part As Integer = 0 To UBound(modeScene.Placements.Items)
                    Dim modePlacement As Placement = modeScene.Placements.Items(part)

                    If Not writer Is Nothing Then

                        modePlacement.Write(writer)

                    ElseIf Not reader Is Nothing Then

                        modePlacement = New Placement(reader)

                    Else
                        ' RecordIndex holds a record key here, because LoadFile converted it from
                        ' a file offset.
                        Dim bitmap As BitmapElement = DirectCast(Me.elements.Get(modePlacement.Id - 1), BitmapElement)
                        Dim record As RecordEntry = Me.records(bitmap.RecordIndex)

                        ' Bitmaps whose name ends with the suffix from EncodedStrings take X from
                        ' the record's right edge. Y is measured from the bottom when the record's
                        ' Top leaves at least a base height of room, and is placed below the
                        ' screen height otherwise.
                        If bitmap.Name.Value.EndsWith(EncodedStrings.LoadString(-503796304)) Then
                            With modePlacement
                                .X = record.Right

                                If (screenHeight - record.Top) >= layoutHeight Then
                                    .Y = (screenHeight - record.Bottom)
                                Else
                                    .Y = (screenHeight + record.Top)
                                End If
                            End With

                        ElseIf record.Left >= layoutWidth Then
                            With modePlacement
                                If .Y > record.Top Then
                                    .Y = (screenHeight - record.Bottom)
                                End If
                            End With
                        End If
                    End If

                Next

            End If

        Next

        ' The renames above are not visible through Find until this rebuild. During the method,
        ' lookups keep resolving the old names.
        Me.elements.Rebuild()
        result = True

Done:   Return result

    End Function

    ' ====================================================================
    Private Function AdjustWideLayout(
                                    ByVal layoutWidth As Integer,
                                    ByVal layoutHeight As Integer,
                                    ByVal modeWidth As Integer,
                                    ByVal modeHeight As Integer,
                                    ByVal screenWidth As Integer,
                                    ByVal screenHeight As Integer,
                                    ByVal writer As BinaryWriter,
                                    ByVal reader As BinaryReader
                                    ) As Boolean
        Dim names() As String

        ' Two families of scenes named by width alone. The writer and reader branches handle only
        ' the first three placements of each.
        names = New String() {EncodedStrings.LoadString(-503796689), EncodedStrings.LoadString(-503796263)}

        For index As Integer = 0 To UBound(names)
            Dim layoutName, modeName, screenName As String

            layoutName = names(index) & layoutWidth
            modeName = names(index) & modeWidth
            screenName = names(index) & screenWidth

            If Me.elements.Contains(layoutName) AndAlso Me.elements.Contains(modeName) Then
                Dim layoutScene As SceneElement = DirectCast(Me.elements.Find(layoutName), SceneElement)
                Dim modeScene As SceneElement = DirectCast(Me.elements.Find(modeName), SceneElement)

                ' Writer branch: the name, the placement count, then placements 0 to 2.
                If Not writer Is Nothing Then

                    writer.Write(modeScene.Name.Value)
                    writer.Write(modeScene.Placements.Items.Length)

                    For part As Integer = 0 To 2
                        modeScene.Placements.Items(part).Write(writer)
                    Next part

                ElseIf Not reader Is Nothing Then

                    modeScene.Name.Value = reader.ReadString()

                    For part As Integer = 0 To 2
                        Dim placement As New Placement(reader)
                        modeScene.Placements.Items(part) = placement
                    Next part

                Else

                    ' Renaming the variant scene to the screen width makes it the scene for this
                    ' screen.
                    modeScene.Name.Value = screenName

                    ' Part 0 moves to the screen centre. Parts 1 and 2 below keep their offset
                    ' from the base centre.
                    With modeScene.Placements.Items(0)
                        .X = (screenWidth >> 1)
                        .Y = (screenHeight >> 1)
                    End With

                    For part As Integer = 1 To 2
                        Dim layoutPlacement As Placement = layoutScene.Placements.Items(part)
                        Dim modePlacement As Placement = modeScene.Placements.Items(part)

                        With modePlacement
                            ' For example, base 1024x768, screen 1280x1024 and base placement
                            ' (612, 484) give (612 - 512 + 640, 484 - 384 + 512) = (740, 612).
                            .X = ((layoutPlacement.X - (layoutWidth >> 1)) + (screenWidth >> 1))
                            .Y = ((layoutPlacement.Y - (layoutHeight >> 1)) + (screenHeight >> 1))
                        End With

                    Next part

                End If

            End If

        Next index

        ' A single scene family named by width and height, whose placements reference rectangles.
        names = New String() {EncodedStrings.LoadString(-503796496)}

        For index As Integer = 0 To UBound(names)
            Dim layoutName, modeName, screenName As String

            layoutName = names(index) & layoutWidth & EncodedStrings.LoadString(-503796728) & layoutHeight
            modeName = names(index) & modeWidth & EncodedStrings.LoadString(-503796728) & modeHeight
            screenName = names(index) & screenWidth & EncodedStrings.LoadString(-503796728) & screenHeight

            ' Both the base and variant scenes must exist. Placements are paired by index, so the
            ' base scene needs at least as many as the variant.
            If Me.elements.Contains(layoutName) AndAlso Me.elements.Contains(modeName) Then
                Dim layoutScene As SceneElement = DirectCast(Me.elements.Find(layoutName), SceneElement)
                Dim modeScene As SceneElement = DirectCast(Me.elements.Find(modeName), SceneElement)

                If Not writer Is Nothing Then

                    writer.Write(modeScene.Name.Value)
                    writer.Write(modeScene.Placements.Items.Length)

                ElseIf Not reader Is Nothing Then

                    modeScene.Name.Value = reader.ReadString()

                Else
                    modeScene.Name.Value = screenName
                End If

                For part As Integer = 0 To UBound(modeScene.Placements.Items)
                    Dim layoutPlacement As Placement = layoutScene.Placements.Items(part)
                    Dim modePlacement As Placement = modeScene.Placements.Items(part)
                    Dim layoutRect As GenericRectElement = DirectCast(Me.elements.Get(layoutPlacement.Id - 1), GenericRectElement)
                    Dim modeRect As GenericRectElement = DirectCast(Me.elements.Get(modePlacement.Id - 1), GenericRectElement)

                    If Not writer Is Nothing Then

                        modePlacement.Write(writer)

                        writer.Write(modeRect.Width)
                        writer.Write(modeRect.Height)

                    ElseIf Not reader Is Nothing Then

                        modePlacement = New Placement(reader)

                        modeRect.Width = reader.ReadUInt16()
                        modeRect.Height = reader.ReadUInt16()

                    Else

                        ' Parts 2, 7 and any beyond 9 are left untouched. Each listed part has its
                        ' own rule.
                        Select Case part
                            ' The first rectangle is renamed for the screen width and resized to
                            ' reach the right and bottom edges. For example, base X 200 on a
                            ' 1280-wide screen gives width 1080. Base height 768, rectangle height
                            ' 700 and screen height 1024 give height 956.
                            Case 0
                                With modeRect
                                    .Name.Value = EncodedStrings.LoadString(-503796658) & screenWidth
                                    .Width = CUShort(screenWidth - layoutPlacement.X)
                                    .Height = CUShort(screenHeight - (layoutHeight - layoutRect.Height))
                                End With
                            ' Bottom-aligned, with X unchanged.
                            Case 1, 4
                                modePlacement.Y = ((screenHeight - layoutRect.Height))
                            ' Keeps its vertical offset from the base centre, with X unchanged.
                            Case 3
                                modePlacement.Y = ((layoutPlacement.Y - (layoutHeight >> 1)) + (screenHeight >> 1))
                            ' Moves to the bottom-right corner.
                            Case 5
                                With modePlacement
                                    .X = (screenWidth - layoutRect.Width)
                                    .Y = ((screenHeight - layoutRect.Height))
                                End With
                            ' Keeps its horizontal offset from the base centre and aligns to the
                            ' bottom.
                            Case 6
                                With modePlacement
                                    .X = ((layoutPlacement.X - (layoutWidth >> 1)) + (screenWidth >> 1))
                                    .Y = ((screenHeight - layoutRect.Height))
                                End With
                            ' Keeps the same distance from the bottom as in the base. For example,
                            ' Y 700 in a 768-high base sits 68 from the bottom, so on a 1024-high
                            ' screen it gets Y 956.
                            Case 8
                                modePlacement.Y = ((screenHeight - ((layoutHeight - layoutPlacement.Y))))
                            ' Combines part 8's bottom distance with part 6's centre-relative X.
                            Case 9
                                With modePlacement
                                    .X = ((layoutPlacement.X - (layoutWidth >> 1)) + (screenWidth >> 1))
                                    .Y = ((screenHeight - ((layoutHeight - layoutPlacement.Y))))
                                End With
                        End Select

                    End If

                Next

            End If

        Next

        ' A single scene family whose placements reference bitmaps. The writer and reader branches
        ' handle only its first two placements.
        names = New String() {EncodedStrings.LoadString(-503796241)}

        For index As Integer = 0 To UBound(names)
            Dim modeName As String = names(index) & modeWidth & EncodedStrings.LoadString(-503796728) & modeHeight
            Dim screenName As String = names(index) & screenWidth & EncodedStrings.LoadString(-503796728) & screenHeight

            If Me.elements.Contains(modeName) Then
                Dim modeScene As SceneElement = DirectCast(Me.elements.Find(modeName), SceneElement)

                ' Writer branch: the name, the placement count, then placements 0 and 1.
                If Not writer Is Nothing Then

                    writer.Write(modeScene.Name.Value)
                    writer.Write(modeScene.Placements.Items.Length)

                    For part As Integer = 0 To 1
                        modeScene.Placements.Items(part).Write(writer)
                    Next part

                ElseIf Not reader Is Nothing Then

                    modeScene.Name.Value = reader.ReadString()

                    For part As Integer = 0 To 1
                        Dim placement As New Placement(reader)
                        modeScene.Placements.Items(part) = placement
                    Next part

                Else
                    modeScene.Name.Value = screenName

                    ' Every placement is examined in place, not only the first two.
                    For part As Integer = 0 To UBound(modeScene.Placements.Items)
                        Dim modePlacement As Placement = modeScene.Placements.Items(part)
                        Dim bitmap As BitmapElement = DirectCast(Me.elements.Get(modePlacement.Id - 1), BitmapElement)
                        Dim record As RecordEntry = Me.records(bitmap.RecordIndex)

                        ' Bitmaps whose record starts at or beyond the base width are pinned to
                        ' the bottom using the record's Bottom.
                        If record.Left >= layoutWidth Then
                            modePlacement.Y = (screenHeight - record.Bottom)
                        End If
                    Next part

                End If

            End If

        Next

        ' Publishes the new scene names to the lookup. This method has no failing path, so it
        ' always returns True.
        Me.elements.Rebuild()

        Return True

    End Function

    ' ====================================================================
    Private MustInherit Class BinaryValue
        ''' <summary>
        ''' Size must equal the number of bytes Write emits, because UpdateOffsets adds up Size
        ''' values to place each element. Read and Write must handle the fields in the same order.
        ''' </summary>
        Public MustOverride Function Size() As Integer
        Public MustOverride Sub Read(ByVal e As BinaryReader)
        Public MustOverride Sub Write(ByVal e As BinaryWriter)
    End Class

    ' ====================================================================
    Private MustInherit Class BinaryRecord
        Public MustOverride Function Size() As Integer
        Public MustOverride Sub Read(ByVal e As BinaryReader)
        Public MustOverride Sub Write(ByVal e As BinaryWriter)

        ''' <summary>
        ''' For the header and records, Read captures this from the stream position before reading.
        ''' UpdateOffsets recomputes it for every record and element before a save.
        ''' </summary>
        Public Offset As Integer
        ''' <summary>
        ''' Raw payload of a record, read and written as exactly Length bytes by RecordEntry.
        ''' </summary>
        Public Data As Byte()
    End Class

    ' ====================================================================
    Partial Private MustInherit Class Element
        Inherits BinaryRecord

        ''' <summary>
        ''' SaveFile compares Kind with ElementKind.Bitmap to decide whether to translate the record
        ''' reference. Name is the key in ElementTable, and the adjust methods rename it.
        ''' </summary>
        Public Kind As ElementKind
        Public Flags As Integer
        Public Group As Int16
        Public Name, Tooltip As Text2
    End Class

    ' ====================================================================
    Partial Private NotInheritable Class BitmapElement
        Inherits Element

        ''' <summary>
        ''' RecordIndex has two meanings: a record's file offset on disk, and a key into records
        ''' while loaded. SaveFile sets DataSize to the record's full Size when writing.
        ''' </summary>
        Public DataSize, RecordIndex As Integer
        Public [Variant] As Int16

    End Class

    ' ====================================================================
    Partial Private NotInheritable Class ButtonElement
        Inherits Element

        Public Captions As NamedValueList, Style As UInt32
        Public Icon As Blob
        Public Spacing, Margin As UInt32
        Public Hint As Text2
        Public Extra() As Byte
        Public Caption As Text2
        Public Tag As UInt32
        Public Shapes, Sprites, Keys As IndexList

    End Class

    ' ====================================================================
    Partial Private NotInheritable Class FileFooter
        Inherits BinaryRecord

        ''' <summary>
        ''' UpdateOffsets sets PayloadLength to the footer plus all elements, and sets ElementCount
        ''' to the number of elements. LoadFile reads exactly ElementCount elements.
        ''' </summary>
        Public PayloadLength, ElementCount As Integer

    End Class

    ' ====================================================================
    Private NotInheritable Class SliderElement
        Inherits Element

        Public Minimum, Maximum As UInt32
        Public Track As Blob
        Public Position, [Step], Thickness As UInt32
        Public Label As Text2

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 20 bytes are five UInt32 fields of 4 bytes each. The blob and the label add
            ' their own length-prefixed sizes.
            Return MyBase.BaseSize() + 20 + Me.Track.Size() + Me.Label.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            ' The track blob sits between Maximum and Position in the stream. Write keeps the same
            ' order.
            MyBase.ReadBase(e)

            Me.Minimum = e.ReadUInt32()
            Me.Maximum = e.ReadUInt32()
            Me.Track = New Blob(e)
            Me.Position = e.ReadUInt32()
            Me.Step = e.ReadUInt32()
            Me.Thickness = e.ReadUInt32()
            Me.Label = New Text2(e)

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Minimum)
            e.Write(Me.Maximum)
            Me.Track.Write(e)
            e.Write(Me.Position)
            e.Write(Me.Step)
            e.Write(Me.Thickness)
            Me.Label.Write(e)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class Placement
        Inherits BinaryValue

        ''' <summary>
        ''' Id is a one-based element number, so callers index the table with Id - 1. All four
        ''' fields are Int32, 16 bytes in total.
        ''' </summary>
        Public Id, X, Y, Anchor As Integer

        Public Sub New(
                    ByVal id As Integer,
                    ByVal x As Integer,
                    ByVal y As Integer,
                    ByVal anchor As Integer
                        )
            Me.Id = id
            Me.X = x
            Me.Y = y
            Me.Anchor = anchor
        End Sub

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Four Int32 fields, which matches the 16 bytes per item that PlacementList.Size
            ' counts.
            Return 16
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Me.Id = e.ReadInt32()
            Me.X = e.ReadInt32()
            Me.Y = e.ReadInt32()
            Me.Anchor = e.ReadInt32()
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            e.Write(Me.Id)
            e.Write(Me.X)
            e.Write(Me.Y)
            e.Write(Me.Anchor)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class PlacementList
        Inherits BinaryValue

        Public Items() As Placement

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' A 4-byte count plus 16 bytes per placement. For example, 14 placements take 228
            ' bytes.
            Return 4 + (Me.Items.Length * 16)
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Dim count As Integer

            count = e.ReadInt32()

            ' A zero or negative count yields an empty array, so Items is never Nothing after Read
            ' and Size and Write can use Length directly.
            If count > 0 Then
                ReDim Me.Items((count - 1))

                For index As Integer = 0 To (count - 1)
                    Me.Items(index) = New Placement(e)
                Next index
            Else
                ReDim Me.Items(-1)
            End If
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Dim count As Integer

            count = Me.Items.Length
            e.Write(count)

            If count > 0 Then

                For index As Integer = 0 To (count - 1)
                    Me.Items(index).Write(e)
                Next index
            End If
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class RecordEntry
        Inherits BinaryRecord

        Public Left, Top, Right, Bottom As Int16
        Public Order As UInt16
        Public Depth, Category As Int16
        Public Attributes As ElementFlags
        Public Length As Integer

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Eight 2-byte fields (16 bytes) plus the 4-byte Length, followed by Length bytes of
            ' Data. For example, Length 100 gives a 120-byte record.
            Return 20 + Me.Length
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            ' Taken before the first field is read. LoadFile keys offsetMap on this value to
            ' resolve bitmap references.
            Me.Offset = CInt(e.BaseStream.Position)
            Me.Left = e.ReadInt16()
            Me.Top = e.ReadInt16()
            Me.Right = e.ReadInt16()
            Me.Bottom = e.ReadInt16()
            Me.Order = e.ReadUInt16()
            Me.Depth = e.ReadInt16()
            Me.Category = e.ReadInt16()
            Me.Attributes = CType(e.ReadInt16(), ElementFlags)
            Me.Length = e.ReadInt32()
            Me.Data = e.ReadBytes(Me.Length)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            e.Write(Me.Left)
            e.Write(Me.Top)
            e.Write(Me.Right)
            e.Write(Me.Bottom)
            e.Write(Me.Order)
            e.Write(Me.Depth)
            e.Write(Me.Category)
            e.Write(CShort(Me.Attributes))
            e.Write(Me.Length)
            e.Write(Me.Data)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class Blob
        Inherits BinaryValue

        Public Bytes() As Byte

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' A 4-byte count plus the raw bytes. An empty blob still takes 4 bytes.
            Return 4 + Me.Bytes.Length
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Dim count As Integer

            count = e.ReadInt32()

            ' A zero or negative count reads no bytes and leaves an empty array rather than
            ' Nothing.
            If count > 0 Then
                Me.Bytes = e.ReadBytes(count)
            Else
                ReDim Me.Bytes(-1)
            End If
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Dim count As Integer

            count = Me.Bytes.Length
            e.Write(count)

            If count > 0 Then
                e.Write(Me.Bytes)
            End If
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class TextEditElement
        Inherits Element

        Public Foreground, Background As UInt32
        Public FontData As Blob
        Public Alignment, Indent As UInt32
        Public Content As Text2
        Public MaxLength As UInt32

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 20 bytes are Foreground, Background, Alignment, Indent and MaxLength, 4 bytes
            ' each. The font blob and the content text add their own sizes.
            Return MyBase.BaseSize() + 20 + Me.FontData.Size() + Me.Content.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Foreground = e.ReadUInt32()
            Me.Background = e.ReadUInt32()
            Me.FontData = New Blob(e)
            Me.Alignment = e.ReadUInt32()
            Me.Indent = e.ReadUInt32()
            Me.Content = New Text2(e)
            Me.MaxLength = e.ReadUInt32()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Foreground)
            e.Write(Me.Background)
            Me.FontData.Write(e)
            e.Write(Me.Alignment)
            e.Write(Me.Indent)
            Me.Content.Write(e)
            e.Write(Me.MaxLength)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class IndexList
        Inherits BinaryValue

        Public Values() As Index

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' A 4-byte count plus 4 bytes per Index.
            Return 4 + (Me.Values.Length * 4)
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Dim count As Integer

            count = e.ReadInt32()

            If count > 0 Then
                ReDim Me.Values((count - 1))

                For index As Integer = 0 To (count - 1)
                    Me.Values(index) = New Index(e)
                Next index
            Else
                ReDim Me.Values(-1)
            End If
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Dim count As Integer

            count = Me.Values.Length
            e.Write(count)

            If count > 0 Then

                For index As Integer = 0 To (count - 1)
                    Me.Values(index).Write(e)
                Next index
            End If
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class Index
        Inherits BinaryValue

        Public Value As Integer

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' A single Int32.
            Return 4
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Me.Value = e.ReadInt32()
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            e.Write(Me.Value)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class StateButtonElement
        Inherits Element

        Public Normal, Hover As UInt32
        Public Image As Blob
        Public Pressed, Disabled As UInt32
        Public Caption As Text2
        Public Palette() As Byte
        Public Subtitle As Text2
        Public Checked As UInt32
        Public Sequence As UInt16
        Public States, Transitions, Frames As IndexList

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 22 bytes are five UInt32 fields (Normal, Hover, Pressed, Disabled, Checked) plus
            ' the 2-byte Sequence. Palette adds its actual length.
            Return MyBase.BaseSize() + 22 + Me.Image.Size() + Me.Caption.Size() + Me.Palette.Length + Me.Subtitle.Size() + Me.States.Size() + Me.Transitions.Size() + Me.Frames.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Normal = e.ReadUInt32()
            Me.Hover = e.ReadUInt32()
            Me.Image = New Blob(e)
            Me.Pressed = e.ReadUInt32()
            Me.Disabled = e.ReadUInt32()
            Me.Caption = New Text2(e)
            ' Always reads exactly 18 palette bytes. Write emits whatever the array holds, so its
            ' size must stay 18 for the file to reload.
            Me.Palette = e.ReadBytes(18)
            Me.Subtitle = New Text2(e)
            Me.Checked = e.ReadUInt32()
            Me.Sequence = e.ReadUInt16()
            Me.States = New IndexList(e)
            Me.Transitions = New IndexList(e)
            Me.Frames = New IndexList(e)

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Normal)
            e.Write(Me.Hover)
            Me.Image.Write(e)
            e.Write(Me.Pressed)
            e.Write(Me.Disabled)
            Me.Caption.Write(e)
            e.Write(Me.Palette)
            Me.Subtitle.Write(e)
            e.Write(Me.Checked)
            e.Write(Me.Sequence)
            Me.States.Write(e)
            Me.Transitions.Write(e)
            Me.Frames.Write(e)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class Text2
        Inherits BinaryValue

        Public Value As String

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Counts UTF-8 bytes, not characters. For example, a name with one two-byte character
            ' and three ASCII characters takes 4 + 5 = 9 bytes.
            Return 4 + System.Text.Encoding.UTF8.GetByteCount(Me.Value)
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Dim count As Integer

            count = e.ReadInt32()

            ' A zero or negative length reads nothing and yields an empty string, which
            ' ElementTable.Rebuild leaves out of the name index.
            If count > 0 Then
                Me.Value = System.Text.Encoding.UTF8.GetString(e.ReadBytes(count))
            Else
                Me.Value = String.Empty
            End If
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Dim count As Integer

            ' The prefix is the UTF-8 byte count, matching what Size reports and what Read
            ' expects.
            count = System.Text.Encoding.UTF8.GetByteCount(Me.Value)
            e.Write(count)

            If count > 0 Then
                e.Write(System.Text.Encoding.UTF8.GetBytes(Me.Value))
            End If
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class TextRectElement
        Inherits Element

        Public Columns, Rows As UInt16
        Public Content As Text2
        Public Alignment As UInt16
        Public Wrap, LineHeight As UInt16
        Public TabWidth As UInt16
        Public Leading As UInt16
        Public Color, Shadow As UInt32

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 22 bytes are seven UInt16 fields (14 bytes) plus Color and Shadow (8 bytes).
            ' Content adds its own size.
            Return MyBase.BaseSize() + 22 + Me.Content.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Columns = e.ReadUInt16()
            Me.Rows = e.ReadUInt16()
            Me.Content = New Text2(e)
            Me.Alignment = e.ReadUInt16()
            Me.Wrap = e.ReadUInt16()
            Me.LineHeight = e.ReadUInt16()
            Me.TabWidth = e.ReadUInt16()
            Me.Leading = e.ReadUInt16()
            Me.Color = e.ReadUInt32()
            Me.Shadow = e.ReadUInt32()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Columns)
            e.Write(Me.Rows)
            Me.Content.Write(e)
            e.Write(Me.Alignment)
            e.Write(Me.Wrap)
            e.Write(Me.LineHeight)
            e.Write(Me.TabWidth)
            e.Write(Me.Leading)
            e.Write(Me.Color)
            e.Write(Me.Shadow)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class NamedValue
        Inherits BinaryValue

        Public Key As Text2
        Public Index As UInt32

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The key's length-prefixed text plus the 4-byte Index.
            Return Me.Key.Size() + 4
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Me.Key = New Text2(e)
            Me.Index = e.ReadUInt32()
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Me.Key.Write(e)
            e.Write(Me.Index)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class NamedValueList
        Inherits BinaryValue

        Public Entries() As NamedValue

        ' ----------------------------------------------------------------
        Public Sub New(
                    ByVal e As BinaryReader
                        )
            Me.Read(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Starts from the 4-byte count in both branches, so an empty list is 4 bytes.
            ' Otherwise the size of each entry is added.
            Dim total As Integer

            Dim count As Integer
            Dim sum As Integer

            count = Me.Entries.Length

            If count > 0 Then
                sum = 4

                For index As Integer = 0 To (count - 1)
                    sum += Me.Entries(index).Size()
                Next index

                total = sum
            Else
                total = 4
            End If

            Return total
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Dim count As Integer

            count = e.ReadInt32()

            If count > 0 Then
                ReDim Me.Entries((count - 1))

                For index As Integer = 0 To (count - 1)
                    Me.Entries(index) = New NamedValue(e)
                Next index
            Else
                ReDim Me.Entries(-1)
            End If
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            Dim count As Integer

            count = Me.Entries.Length
            e.Write(count)

            If count > 0 Then

                For index As Integer = 0 To (count - 1)
                    Me.Entries(index).Write(e)
                Next index
            End If
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class FileHeader
        Inherits BinaryRecord

        Public Signature As String
        Public Version As Int16
        Public Flags As UInt16
        Public Count As Int16
        Public FooterOffset As Integer

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' A 4-byte signature, three 2-byte fields and the 4-byte FooterOffset.
            Return 14
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            Me.Offset = CInt(e.BaseStream.Position)
            ' The first four bytes are decoded as UTF-8 text, and Write encodes them again the
            ' same way.
            Me.Signature = System.Text.Encoding.UTF8.GetString(e.ReadBytes(4))
            Me.Version = e.ReadInt16()
            Me.Flags = e.ReadUInt16()
            Me.Count = e.ReadInt16()
            ' The position where the record table ends and the footer begins. LoadFile stops
            ' reading records exactly there.
            Me.FooterOffset = e.ReadInt32()
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            e.Write(System.Text.Encoding.UTF8.GetBytes(Me.Signature))
            e.Write(Me.Version)
            e.Write(Me.Flags)
            e.Write(Me.Count)
            e.Write(Me.FooterOffset)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class GenericRectElement
        Inherits Element

        Public Width, Height As UInt16
        Public Color As UInt32

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Width and Height (2 bytes each) plus the 4-byte Color.
            Return MyBase.BaseSize() + 8
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Width = e.ReadUInt16()
            Me.Height = e.ReadUInt16()
            Me.Color = e.ReadUInt32()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Width)
            e.Write(Me.Height)
            e.Write(Me.Color)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class RadioGroupElement
        Inherits Element

        Public Selected As UInt32
        Public Options As PlacementList
        Public Columns, Rows As UInt32
        Public Payload As Blob
        Public Margin, Padding As UInt32

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 20 bytes are Selected, Columns, Rows, Margin and Padding, 4 bytes each. The
            ' options list and the payload blob add their own sizes.
            Return MyBase.BaseSize() + 20 + Me.Options.Size() + Me.Payload.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Selected = e.ReadUInt32()
            Me.Options = New PlacementList(e)
            Me.Columns = e.ReadUInt32()
            Me.Rows = e.ReadUInt32()
            Me.Payload = New Blob(e)
            Me.Margin = e.ReadUInt32()
            Me.Padding = e.ReadUInt32()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Selected)
            Me.Options.Write(e)
            e.Write(Me.Columns)
            e.Write(Me.Rows)
            Me.Payload.Write(e)
            e.Write(Me.Margin)
            e.Write(Me.Padding)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class ElementTable

        ''' <summary>
        ''' Holds only names that occur exactly once among the elements. It is filled only by
        ''' Rebuild.
        ''' </summary>
        Public ByName As Dictionary(Of String, Element)

        ''' <summary>
        ''' All elements in file order. A position in this list is a Placement Id minus one.
        ''' </summary>
        Public Items As List(Of Element)

        ' ----------------------------------------------------------------
        Public Sub New()
            Me.ByName = New Dictionary(Of String, Element)()
            Me.Items = New List(Of Element)()
        End Sub

        ' ----------------------------------------------------------------
        Public Function Count(
                            ) As Integer
            Return Me.Items.Count
        End Function

        ' ----------------------------------------------------------------
        Public Sub Add(
                        ByVal item As Element
                    )
            ' Does not touch ByName. Callers must call Rebuild after adding elements.
            Me.Items.Add(item)
        End Sub

        ' ----------------------------------------------------------------
        Public Function Contains(
                            ByVal name As String
                            ) As Boolean
            ' False for empty and duplicated names, since Rebuild never indexes them.
            Return Me.ByName.ContainsKey(name)
        End Function

        ' ----------------------------------------------------------------
        Public Function Find(
                        ByVal name As String
                        ) As Element
            ' Throws KeyNotFoundException for an unindexed name, which is why callers check
            ' Contains first.
            Return Me.ByName(name)
        End Function

        ' ----------------------------------------------------------------
        Public Function [Get](
                            ByVal index As Integer
                            ) As Element
            ' Zero-based, unlike Placement.Id.
            Return Me.Items(index)
        End Function

        ' ----------------------------------------------------------------
        Public Sub Rebuild(
            )
            ' Rebuilds the name index from scratch, so a renamed element is found by its new name
            ' afterwards.
            If Me.ByName.Count > 0 Then
                Me.ByName.Clear()
            End If

            Dim seen As New Dictionary(Of String, Object)()

            For index As Integer = 0 To (Me.Items.Count - 1)
                Dim item As Element = Me.Items(index)

                ' Elements with an empty name are never indexed.
                If item.Name.Value.Length > 0 Then
                    ' A name seen before is removed from the index, and seen stops it from being
                    ' added back. For example, names A, B, A leave only B indexed.
                    If seen.ContainsKey(item.Name.Value) Then
                        If Me.ByName.ContainsKey(item.Name.Value) Then
                            Me.ByName.Remove(item.Name.Value)
                        End If

                    Else
                        seen.Add(item.Name.Value, Nothing)
                        Me.ByName.Add(item.Name.Value, item)
                    End If
                End If

            Next

        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class SceneElement
        Inherits Element

        Public Layers As UInt32
        Public Placements As PlacementList
        Public Zoom, Scale As UInt32
        Public Script As Blob
        Public Duration As UInt32

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 16 bytes are Layers, Zoom, Scale and Duration, 4 bytes each. The placement list
            ' and the script blob add their own sizes.
            Return MyBase.BaseSize() + 16 + Me.Placements.Size() + Me.Script.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.Layers = e.ReadUInt32()
            Me.Placements = New PlacementList(e)
            Me.Zoom = e.ReadUInt32()
            Me.Scale = e.ReadUInt32()
            Me.Script = New Blob(e)
            Me.Duration = e.ReadUInt32()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.Layers)
            Me.Placements.Write(e)
            e.Write(Me.Zoom)
            e.Write(Me.Scale)
            Me.Script.Write(e)
            e.Write(Me.Duration)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Private NotInheritable Class ScrollBoxElement
        Inherits Element

        Public ViewWidth, ViewHeight As UInt32
        Public Backdrop As Blob
        Public ContentWidth, ContentHeight, ScrollX, ScrollY As UInt32
        Public Title As Text2

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' The 24 bytes are six UInt32 fields (the view size, the content size and the two
            ' scroll positions). The backdrop blob and the title text add their own sizes.
            Return MyBase.BaseSize() + 24 + Me.Backdrop.Size() + Me.Title.Size()
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            MyBase.ReadBase(e)

            Me.ViewWidth = e.ReadUInt32()
            Me.ViewHeight = e.ReadUInt32()
            Me.Backdrop = New Blob(e)
            Me.ContentWidth = e.ReadUInt32()
            Me.ContentHeight = e.ReadUInt32()
            Me.ScrollX = e.ReadUInt32()
            Me.ScrollY = e.ReadUInt32()
            Me.Title = New Text2(e)

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            e.Write(Me.ViewWidth)
            e.Write(Me.ViewHeight)
            Me.Backdrop.Write(e)
            e.Write(Me.ContentWidth)
            e.Write(Me.ContentHeight)
            e.Write(Me.ScrollX)
            e.Write(Me.ScrollY)
            Me.Title.Write(e)

            MyBase.WriteTail(e)
        End Sub

    End Class

End Class
