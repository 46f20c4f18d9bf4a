' Asks for a save path and a copy flag: OK requires a path, stores it with the checkbox state in
' FilePath and Copy, and closes with a true result, while Browse only fills the path box.
Imports System.Windows
Imports Microsoft.Win32

Public Class SaveConfigDialog

    Property FilePath As String
    Property Copy As Boolean

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click

        ' An empty box or one holding only spaces is rejected.
        If String.IsNullOrWhiteSpace(FilePathBox.Text) Then
            MessageBox.Show("Please enter a file path", "No Save File Path Specified", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        Me.FilePath = FilePathBox.Text
        Me.Copy = CopyChk.IsChecked

        Me.DialogResult = True

    End Sub

    Private Sub BrowseBtn_Click(sender As Object, e As RoutedEventArgs) Handles BrowseBtn.Click
        Dim dialog As New SaveFileDialog
        dialog.FileName = String.Empty
        dialog.Filter = "XML Files (*.xml)|*.xml"

        ' Only a True result from the save dialog copies its path into the box; cancelling leaves
        ' the box unchanged.
        If dialog.ShowDialog Then
            Me.FilePathBox.Text = dialog.FileName
        End If
    End Sub
End Class
