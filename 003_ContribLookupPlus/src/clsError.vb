Imports System.Windows

''' <summary>
''' Shows an exception in winError as a dialog, on the UI thread whichever thread reports it.
''' </summary>
Public Module clsError
	Public Sub ShowError(ex As Exception)
		Application.Current.Dispatcher.Invoke(Sub()
												  Dim win As New winError(ex)
												  win.ShowDialog()
											  End Sub)
	End Sub
End Module
