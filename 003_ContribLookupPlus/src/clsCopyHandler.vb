Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class clsCopyHandler
	''' <summary>
	''' Ctrl+C copies the PID shown on the button that has the focus in Owner.
	''' </summary>
	Public Shared Sub HandleKeyup(ByVal Owner As Window, ByVal e As KeyEventArgs)
		If e.Key = Key.C AndAlso My.Computer.Keyboard.CtrlKeyDown Then
			Dim btn As Button = TryCast(FocusManager.GetFocusedElement(Owner), Button)
			If btn IsNot Nothing Then Clipboard.SetText(CStr(btn.Content))
		End If
	End Sub
End Class
