''' <summary>
''' The application class, with nothing added in this file.
''' </summary>
Class Application

End Class
