Imports System.IO

''' <summary>
''' Keeps the editor's settings between runs, in the user's application data folder
''' </summary>
Module SettingsEditor

    Private ReadOnly Property RecentFilesPath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Process Prompt Config Editor", "RecentFiles.txt")
        End Get
    End Property

    'One path a line, the newest last; empty when nothing was saved yet
    Property RecentFiles As List(Of String)
        Get
            If Not File.Exists(RecentFilesPath) Then Return New List(Of String)
            Return New List(Of String)(File.ReadAllLines(RecentFilesPath))
        End Get
        Set(value As List(Of String))
            Directory.CreateDirectory(Path.GetDirectoryName(RecentFilesPath))
            File.WriteAllLines(RecentFilesPath, value)
        End Set
    End Property

End Module
