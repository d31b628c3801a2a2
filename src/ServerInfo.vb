''' <summary>
''' Plain record of one server: id, payload bytes, text fields and a LastSeen number.
''' </summary>
Public NotInheritable Class ServerInfo
#Region "Variables"
    Public Id As Long
    Public Payload() As Byte
    Public Name, Host, Path, Owner, Tag As String
    Public LastSeen As Double
#End Region
End Class
