''' <summary>
''' Declares an empty class that adds no members or behavior of its own.
''' </summary>
Public Class PhotoViewer

End Class
