''' <summary>
''' An empty form with no members or handlers of its own.
''' </summary>
Public Class Form1

End Class
