Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' A task configuration: the processes to close, the task to launch and the user interface options
''' </summary>
Public Class TaskConfig

    Public Enum TimeLimitAction
        FailExitCode
        ForceCloseProcess
    End Enum

    'Where the config was loaded from or will be saved; not written into the file
    <XmlIgnore>
    Property FilePath As String = String.Empty

    Property ProcessesToBeClosed As New ObservableCollection(Of ProcessToClose)
    Property ProcessCloseTimeLimit As Integer
    Property ActionOnTimeLimit As TimeLimitAction
    Property ReturnCodeOnTimeLimitFail As Integer
    Property UserInactivityThreshold As Integer
    Property TaskName As String
    Property ProgramPath As String
    Property ProgramArguments As String
    Property HideProgramWindow As Boolean
    Property TerminateProgramAfter As Integer
    Property OverrideExitCode As Boolean
    Property ForcedExitCode As Integer
    Property PostponeDuration As Integer
    Property NotifyUserOnCompletion As Boolean
    Property ShowProgress As Boolean
    Property ProgressNote As String
    Property PromptForReboot As Boolean
    Property WindowTitle As String
    Property DebugLogFile As String

    Public Shared Function LoadFromFile(FilePath As String) As TaskConfig
        Using Reader As New StreamReader(FilePath)
            Dim Config As TaskConfig
            Try
                Config = CType(New XmlSerializer(GetType(TaskConfig)).Deserialize(Reader), TaskConfig)
            Catch ex As InvalidOperationException
                'The serializer's own message only gives a position, the inner one says what is wrong
                Throw New InvalidDataException(FilePath & " is not a task config file: " & If(ex.InnerException, ex).Message, ex)
            End Try
            Config.FilePath = FilePath
            Return Config
        End Using
    End Function

    Public Sub SaveToFile(FilePath As String)
        Using Writer As New StreamWriter(FilePath, False)
            Dim Serializer As New XmlSerializer(GetType(TaskConfig))
            Serializer.Serialize(Writer, Me)
        End Using
    End Sub

End Class
