Public MustInherit Class ResponderBase
    Inherits ListenerBase

#Region "Methods"
    Protected Overrides Sub StartListening()
    End Sub
#End Region
End Class
