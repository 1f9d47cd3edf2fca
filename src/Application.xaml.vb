''' <summary>
''' Declares the application class but adds no members or behavior of its own.
''' </summary>
Class Application

End Class
