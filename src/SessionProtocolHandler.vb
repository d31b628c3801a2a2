Imports System.Collections.Concurrent

Public NotInheritable Class SessionProtocolHandler
    Inherits ResponderBase

#Region "Constants"
    ''' <summary>
    ''' Steps of a numbered query/reply exchange in order; names with Part, End or Sucess split one
    ''' message into pieces or outcomes.
    ''' </summary>
    Private Enum ProtocolStep
        AwaitingFirstReply
        Q2_Start
        Q2_End
        ReceiveSecondReply
        SendThirdQuery
        R3_Part1
        R3_Part2
        R3_Part3
        Q4_Contains
        Q4_End1
        Q4_End2
        SendFifthQuery
        ReceiveFifthReply
        SendSixthQuery
        ReceiveSixthReply
        Q7_Contains
        Q7_End
        R7_Part1
        R7_Part2
        R7_Part3
        R7_Part4
        R7_Part5
        R7_Part6_Sucess1
        R7_Part6_Sucess2
        R7_Part6_Error
        SendEighthQuery
        Motd
    End Enum
#End Region
#Region "Variables"
    Private message As String
    Private replies()() As Byte
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            ' Fixed port 29902, used by ResponderBase when it binds.
            Return 29902
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
    End Sub
    ''' <summary>
    ''' ResponderBase calls this once after accepting a client and again after each received chunk
    ''' is appended to its Request.
    ''' </summary>
    Protected Overrides Sub HandleConnection(ByVal connection As Object)

    End Sub

#End Region

End Class
