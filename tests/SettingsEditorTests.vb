Imports System.IO
Imports ProcessPromptConfigEditor
Imports Xunit

Public Class SettingsEditorTests

    <Fact>
    Public Sub RecentFilesReadBackInTheOrderSaved()
        'On Linux the application data folder follows XDG_CONFIG_HOME
        Dim ConfigHome As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(ConfigHome)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
        Try
            ' No RecentFiles.txt exists in the fresh folder, so the getter gives an empty list.
            Assert.Empty(SettingsEditor.RecentFiles)

            ' Unsorted paths prove the file keeps saving order rather than sorting.
            Dim Paths As New List(Of String) From {"/configs/b.xml", "/configs/a.xml", "/configs/c.xml"}
            SettingsEditor.RecentFiles = Paths
            Assert.Equal(Paths, SettingsEditor.RecentFiles)
        Finally
            ' Unsetting the variable restores the default folder for later code in the process.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
            Directory.Delete(ConfigHome, True)
        End Try
    End Sub

End Class
