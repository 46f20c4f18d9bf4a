Imports System.IO
Imports ProcessPromptLibrary
Imports Xunit

Public Class TaskConfigTests

    <Fact>
    Public Sub SavedConfigLoadsBackWhole()
        ' GetTempFileName creates an empty file, which SaveToFile overwrites rather than appends
        ' to.
        Dim FilePath As String = Path.GetTempFileName()
        ' Every setting gets a non-default value, so one that is not written or not read back
        ' fails the comparison below.
        Dim Saved As New TaskConfig With {
            .ProcessCloseTimeLimit = 10, .ActionOnTimeLimit = TaskConfig.TimeLimitAction.ForceCloseProcess,
            .ReturnCodeOnTimeLimitFail = 3, .UserInactivityThreshold = 4, .TaskName = "Office Update",
            .ProgramPath = "C:\Setup\setup.exe", .ProgramArguments = "/quiet", .HideProgramWindow = True,
            .TerminateProgramAfter = 20, .OverrideExitCode = True, .ForcedExitCode = 5, .PostponeDuration = 15,
            .NotifyUserOnCompletion = True, .ShowProgress = True, .ProgressNote = "Installing", .PromptForReboot = True,
            .WindowTitle = "IT Department", .DebugLogFile = "C:\Logs\prompt.log"}
        Saved.ProcessesToBeClosed.Add(New ProcessToClose With {.ProcessName = "Outlook.exe", .Title = "Microsoft Outlook"})
        Saved.ProcessesToBeClosed.Add(New ProcessToClose With {.ProcessName = "Excel.exe", .Title = "Microsoft Excel"})

        Saved.SaveToFile(FilePath)
        Dim Loaded As TaskConfig = TaskConfig.LoadFromFile(FilePath)

        ' FilePath is not serialized; LoadFromFile sets it from its argument.
        Assert.Equal(FilePath, Loaded.FilePath)
        ' Comparing the ToString text checks titles, names and order; Equals would compare only
        ' the names.
        Assert.Equal({"Microsoft Outlook (Outlook.exe)", "Microsoft Excel (Excel.exe)"}, Loaded.ProcessesToBeClosed.Select(Function(p) p.ToString))
        ' Reflection reaches every other public property; the two skipped are checked above.
        For Each Setting In GetType(TaskConfig).GetProperties().Where(Function(p) p.Name <> "FilePath" AndAlso p.Name <> "ProcessesToBeClosed")
            Assert.Equal(Setting.GetValue(Saved), Setting.GetValue(Loaded))
        Next
        File.Delete(FilePath)
    End Sub

    <Fact>
    Public Sub LoadingAFileThatIsNotAConfigThrows()
        Dim FilePath As String = Path.GetTempFileName()
        ' Plain text is not XML, so the serializer fails and LoadFromFile rethrows it as
        ' InvalidDataException.
        File.WriteAllText(FilePath, "just some text")
        Assert.ThrowsAny(Of Exception)(Function() TaskConfig.LoadFromFile(FilePath))
        File.Delete(FilePath)
        ' With the file gone, opening the StreamReader itself throws before any parsing.
        Assert.ThrowsAny(Of Exception)(Function() TaskConfig.LoadFromFile(FilePath))
    End Sub

    <Fact>
    Public Sub ProcessListFindsTheSameProcessNameInAnyCase()
        Dim Config As New TaskConfig
        Config.ProcessesToBeClosed.Add(New ProcessToClose With {.ProcessName = "Outlook.exe", .Title = "Microsoft Outlook"})

        ' Contains compares with Equals, which checks only ProcessName without case, so another
        ' title still matches.
        Assert.Contains(New ProcessToClose With {.ProcessName = "OUTLOOK.EXE", .Title = "Outlook"}, Config.ProcessesToBeClosed)
        ' A matching title with another name is not found.
        Assert.DoesNotContain(New ProcessToClose With {.ProcessName = "Excel.exe", .Title = "Microsoft Outlook"}, Config.ProcessesToBeClosed)
        Assert.Equal("Microsoft Outlook (Outlook.exe)", Config.ProcessesToBeClosed(0).ToString)
    End Sub

End Class
