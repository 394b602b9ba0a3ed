''' <summary>
''' Plain holder for one feed entry's date, title, description and link.
''' </summary>
Public Class FeedItem
    Public Property pubDate As Date
    Public Property title As String
    Public Property description As String
    Public Property link As String

End Class
