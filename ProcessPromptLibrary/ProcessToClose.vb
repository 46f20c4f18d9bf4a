''' <summary>
''' A process that the user must close before the task starts
''' </summary>
Public Class ProcessToClose

    Property ProcessName As String
    Property Title As String

    'Windows process names ignore letter case, so the same name in other case is the same process
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim Other As ProcessToClose = TryCast(obj, ProcessToClose)
        Return Other IsNot Nothing AndAlso String.Equals(Me.ProcessName, Other.ProcessName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return StringComparer.OrdinalIgnoreCase.GetHashCode(If(Me.ProcessName, String.Empty))
    End Function

    Public Overrides Function ToString() As String
        Return Me.Title & " (" & Me.ProcessName & ")"
    End Function

End Class
