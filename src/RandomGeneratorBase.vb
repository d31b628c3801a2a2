''' <summary>
''' State and seeding shared by the random generators; State holds the generator's state words.
''' </summary>
Public MustInherit Class RandomGeneratorBase

#Region "Variables"
    Protected State() As ULong
#End Region
#Region "Constructors"
    Protected Sub New(ByVal lastIndex As Integer)
        ReDim State(lastIndex)
    End Sub
#End Region
#Region "Methods"
    Public MustOverride Function NextUInt32() As UInteger
    Public MustOverride Function NextUInt64() As ULong
    ''' <summary>
    ''' Returns an index from 0 to maximum, both included.
    ''' </summary>
    Public Function Pick(ByVal maximum As Integer) As Integer
        Return CInt(NextUInt32() Mod (CUInt(maximum) + 1UI))
    End Function
    ''' <summary>
    ''' Seeds from the clock.
    ''' </summary>
    Protected Sub SeedFromClock()
        SeedState(CULng(DateTime.UtcNow.Ticks))
    End Sub
    ''' <summary>
    ''' Fills every state word from one seed (splitmix64), so equal seeds give equal sequences.
    ''' </summary>
    Protected Sub SeedState(ByVal seed As ULong)
        For index As Integer = 0 To UBound(State)
            seed += &H9E3779B97F4A7C15UL
            Dim value As ULong = seed
            value = (value Xor (value >> 30)) * &HBF58476D1CE4E5B9UL
            value = (value Xor (value >> 27)) * &H94D049BB133111EBUL
            State(index) = value Xor (value >> 31)
        Next
    End Sub
#End Region
End Class
