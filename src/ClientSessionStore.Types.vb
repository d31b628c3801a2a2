Partial Public NotInheritable Class ClientSessionStore

	''' <summary>
	''' The requests Execute serves.
	''' </summary>
	Public Enum CommandKind
		LookupName
		LookupEmail
		Register
		Logout
		Login
		UpdateServer
		TouchServer
		RemoveServer
		ListServers
		PurgeServers
	End Enum

	''' <summary>
	''' One registered account.
	''' </summary>
	Private NotInheritable Class Ticket
		Public Id As Long
		Public UserName, Email, Password As String
	End Class

End Class
