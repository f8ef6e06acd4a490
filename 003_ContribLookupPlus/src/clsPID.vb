''' <summary>
''' Holds a PID string and a nullable Verified flag that can be True, False or Nothing.
''' </summary>
Public Class clsPID
	Public PID As String
	Public Verified As Boolean?
End Class
