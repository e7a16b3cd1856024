''' <summary>
''' The list view of the open file's image lists; each item's Tag holds its ImageListStreamer.
''' </summary>
Public Class ImageListView
    Inherits ListView
End Class
