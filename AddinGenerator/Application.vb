''' <summary>
''' Declares the application class with no members of its own.
''' </summary>
Public Class Application

End Class
