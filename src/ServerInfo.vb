Public NotInheritable Class ServerInfo
#Region "Variables"
    Public Id As Long
    Public Payload() As Byte
    Public Name, Host, Path, Owner, Tag As String
    Public Score As Double
#End Region
End Class
