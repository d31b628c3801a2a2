''' <summary>
''' Serves TCP port 29901 through ResponderBase's accept path, which hands each admitted client to
''' HandleConnection; both overrides here are empty.
''' </summary>
Public NotInheritable Class ReplyPayloadBeta
    Inherits ResponderBase

#Region "Variables"
    Private replies()() As Byte
#End Region
#Region "Properties"
    Protected Overrides ReadOnly Property ListenPort As Integer
        Get
            Return 29901
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub Initialize()
    End Sub
    Protected Overrides Sub HandleConnection(ByVal connection As Object)

    End Sub
#End Region
End Class
