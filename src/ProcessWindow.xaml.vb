' Collects a process name and a display title; OK builds a ProcessToClose into Process and closes
' with a true result, so callers should read Process only after the dialog returns true.
Imports System.Windows
Imports ProcessPromptLibrary

Public Class ProcessWindow

    Property Process As ProcessToClose

    Private Sub OKBtn_Click(sender As Object, e As RoutedEventArgs) Handles OKBtn.Click

        ' If either box is blank or holds only whitespace, a warning shows and the dialog stays
        ' open.
        If String.IsNullOrWhiteSpace(ProcessNameBox.Text) OrElse String.IsNullOrWhiteSpace(ProcessTitleBox.Text) Then
            MessageBox.Show("Please enter the name of the process (e.g Outlook.exe) and the friendly display name that the end user should see (e.g Microsoft Outlook)", "Invalid Input", MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        Me.Process = New ProcessToClose() With {.Title = ProcessTitleBox.Text, .ProcessName = ProcessNameBox.Text}

        Me.DialogResult = True

    End Sub

    Private Sub CancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles CancelBtn.Click
        Me.DialogResult = False
    End Sub

End Class
