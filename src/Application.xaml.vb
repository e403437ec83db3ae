''' <summary>
''' Declares the application class with no members of its own.
''' </summary>
Class Application

End Class
