''' <summary>
''' Application class that declares no members or event handlers of its own.
''' </summary>
Public Class Application

End Class
