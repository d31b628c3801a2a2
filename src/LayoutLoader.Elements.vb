Imports System.IO

Partial Public NotInheritable Class LayoutLoader

    ' === TYPES =============================================================
    ''' <summary>
    ''' Indexes minimumSizes and layoutSizes; a client role's value is its display mode.
    ''' </summary>
    Public Enum DisplayMode
        ''' <summary>
        ''' Each value equals a client member of ProcessRole (client1 = 1 through client3 = 4),
        ''' because WriteGameFiles casts the role straight to this type, so renumbering either enum
        ''' breaks that mapping.
        ''' </summary>
        Width800Max = 1
        Width800640Max = 2
        Width800Min = 3
        Width1024Max = 4
    End Enum

    <Flags()>
    Private Enum ElementFlags As Short
        None = 0
    End Enum

    ' ====================================================================
    Partial Private MustInherit Class Element

        ' ----------------------------------------------------------------
        ''' <summary>
        ''' Kind (2 bytes), Flags (4), Group (2) and Name ahead of the element's own fields,
        ''' Tooltip after them.
        ''' </summary>
        Protected Function BaseSize() As Integer
            ' The fixed 8 is Kind, Flags and Group (2 + 4 + 2). For example, a Name of size 6 and
            ' a Tooltip of size 3 give 17, and subclasses add their own fields on top of this.
            Return (8 + Me.Name.Size() + Me.Tooltip.Size())
        End Function

        ' ----------------------------------------------------------------
        Protected Sub ReadBase(ByVal e As BinaryReader)
            ' The field order must mirror WriteBase exactly, since fields are read back purely by
            ' position. Kind is stored as a 16-bit number and cast to ElementKind without any
            ' range check.
            Me.Kind = CType(e.ReadInt16(), ElementKind)
            Me.Flags = e.ReadInt32()
            Me.Group = e.ReadInt16()
            Me.Name = New Text2(e)
        End Sub

        ' ----------------------------------------------------------------
        Protected Sub ReadTail(ByVal e As BinaryReader)
            ' Subclass Read methods call this after their own fields, so the tooltip is the last
            ' part of each element record shown here.
            Me.Tooltip = New Text2(e)
        End Sub

        ' ----------------------------------------------------------------
        Protected Sub WriteBase(ByVal e As BinaryWriter)
            ' Kind is narrowed to Short so it takes the same 2 bytes ReadBase reads back. Flags
            ' and Group must keep writing 4 and 2 bytes to agree with BaseSize.
            e.Write(CShort(Me.Kind))
            e.Write(Me.Flags)
            e.Write(Me.Group)
            Me.Name.Write(e)
        End Sub

        ' ----------------------------------------------------------------
        Protected Sub WriteTail(ByVal e As BinaryWriter)
            Me.Tooltip.Write(e)
        End Sub

    End Class

    ' ====================================================================
    Partial Private NotInheritable Class BitmapElement

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' DataSize and RecordIndex (4 bytes each) plus Variant (2 bytes).
            Return (MyBase.BaseSize() + 10)
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            ' The record is the base header, then DataSize, RecordIndex and Variant, then the
            ' tooltip. Size's extra 10 bytes count exactly these three fields.
            MyBase.ReadBase(e)

            Me.DataSize = e.ReadInt32()
            Me.RecordIndex = e.ReadInt32()
            Me.Variant = e.ReadInt16()

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            ' Writes in the same order Read consumes, so a record that is read and written back
            ' keeps the length Size reports.
            MyBase.WriteBase(e)

            e.Write(Me.DataSize)
            e.Write(Me.RecordIndex)
            e.Write(Me.Variant)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Partial Private NotInheritable Class ButtonElement

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' Style, Spacing, Margin and Tag make 16 fixed bytes, plus the 18 extra bytes and the
            ' variable parts.
            Return (MyBase.BaseSize() + 16 + Me.Captions.Size() + Me.Icon.Size() + Me.Hint.Size() + Me.Extra.Length + Me.Caption.Size() + Me.Shapes.Size() + Me.Sprites.Size() + Me.Keys.Size())
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            ' Fixed and variable fields are interleaved, so a new field must go in at the same
            ' position in Read, Write and Size.
            MyBase.ReadBase(e)

            Me.Captions = New NamedValueList(e)
            Me.Style = e.ReadUInt32()
            Me.Icon = New Blob(e)
            Me.Spacing = e.ReadUInt32()
            Me.Margin = e.ReadUInt32()
            Me.Hint = New Text2(e)
            ' Always takes exactly 18 bytes, while Size counts Extra.Length, so the two agree only
            ' while Extra keeps that length.
            Me.Extra = e.ReadBytes(18)
            Me.Caption = New Text2(e)
            Me.Tag = e.ReadUInt32()
            Me.Shapes = New IndexList(e)
            Me.Sprites = New IndexList(e)
            Me.Keys = New IndexList(e)

            MyBase.ReadTail(e)
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            MyBase.WriteBase(e)

            Me.Captions.Write(e)
            e.Write(Me.Style)
            Me.Icon.Write(e)
            e.Write(Me.Spacing)
            e.Write(Me.Margin)
            Me.Hint.Write(e)
            e.Write(Me.Extra)
            Me.Caption.Write(e)
            e.Write(Me.Tag)
            Me.Shapes.Write(e)
            Me.Sprites.Write(e)
            Me.Keys.Write(e)

            MyBase.WriteTail(e)
        End Sub

    End Class

    ' ====================================================================
    Partial Private NotInheritable Class FileFooter

        ' ----------------------------------------------------------------
        Public Overrides Function Size() As Integer
            ' PayloadLength and ElementCount, 4 bytes each.
            Return 8
        End Function

        ' ----------------------------------------------------------------
        Public Overrides Sub Read(ByVal e As BinaryReader)
            ' The footer has no Kind, Name or Tooltip of its own; it is just two bare 32-bit
            ' integers.
            Me.PayloadLength = e.ReadInt32()
            Me.ElementCount = e.ReadInt32()
        End Sub

        ' ----------------------------------------------------------------
        Public Overrides Sub Write(ByVal e As BinaryWriter)
            e.Write(Me.PayloadLength)
            e.Write(Me.ElementCount)
        End Sub

    End Class

End Class
