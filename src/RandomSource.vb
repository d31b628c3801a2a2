Imports System.Collections.Concurrent
Imports System.Net.Sockets

''' <summary>
''' A PCG-style generator. State(0) and State(2) are two 64-bit linear states, and State(1) and
''' State(3) are their increments. NextUInt32 steps only the first state, while NextUInt64 steps
''' both and joins their outputs as the low and high halves.
''' </summary>
Public NotInheritable Class RandomSource
    Inherits RandomGeneratorBase

#Region "Constructors"
    Sub New()
        MyBase.New(3)
        ResetToDefaultSeed()
    End Sub
    Sub New(ByVal initstate As ULong)
        MyBase.New(3)
        Seed(initstate)
    End Sub
#End Region
#Region "Methods"
    Public Sub ResetToDefaultSeed()
        SeedFromClock()
        ' Forcing both increments odd keeps each linear step at its full period of 2^64 states,
        ' whatever the seed produced.
        State(1) = State(1) Or 1UL
        State(3) = State(3) Or 1UL
    End Sub
    Public Sub Seed(ByVal initstate As ULong)
        SeedState(initstate)
        State(1) = State(1) Or 1UL
        State(3) = State(3) Or 1UL
    End Sub
    Public Overrides Function NextUInt32() As UInteger
        Dim oldstate As ULong = State(0)
        State(0) = oldstate * 6364136223846793005UL + State(1)

        Dim xorshifted As UInteger = CUInt(((oldstate >> 18) Xor oldstate) >> 27)
        ' The top 5 bits choose a rotation of 0 to 31. Shifting left by -rot completes the rotate,
        ' because VB masks shift counts to the operand's width.
        Dim rot As Integer = CInt(oldstate >> 59)

        '! Return a 32-bit number
        Return (xorshifted << -rot) Or (xorshifted >> rot)
    End Function
    Public Overrides Function NextUInt64() As ULong
        Dim oldstate0 As ULong = State(0), oldstate1 As ULong = State(2)
        '! Modifies the state, both lo and hi
        State(0) = oldstate0 * 6364136223846793005UL + State(1)
        State(2) = oldstate1 * 6364136223846793005UL + State(3)

        '! Calculates an output with state and stream data
        Dim xorshifted0 As UInteger = CUInt(((oldstate0 >> 18) Xor oldstate0) >> 27)
        Dim xorshifted1 As UInteger = CUInt(((oldstate1 >> 18) Xor oldstate1) >> 27)

        Dim rot0 As Integer = CInt(oldstate0 >> 59)
        Dim rot1 As Integer = CInt(oldstate1 >> 59)

        '! Returns a 64-bit number
        Return ((xorshifted0 << -rot0) Or (xorshifted0 >> rot0)) Or
        ((CULng(xorshifted1 << -rot1) Or (xorshifted1 >> rot1)) << 32)
    End Function
#End Region
End Class
