''' <summary>
''' One link, with the columns that GetCLinks returns.
''' </summary>
Public Class CLinkInfo
    Public Property ItemID As Integer
    Public Property CategoryId As Integer
    Public Property CategoryName As String
    Public Property Title As String
    Public Property Url As String
    Public Property ImageUrl As String
    Public Property ViewOrder As Integer
    Public Property Description As String
    Public Property TrackClicks As Boolean
End Class
