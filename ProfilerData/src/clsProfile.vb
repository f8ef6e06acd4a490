''' <summary>
''' One profile of a collection export, each field the text of the DVD element's child of the same
''' name.
''' </summary>
Public Class clsProfile
    Public Property ID As String
    Public Property ID_Base As String
    Public Property ID_Type As String
    Public Property ID_LocalityDesc As String
    Public Property Title As String
End Class
