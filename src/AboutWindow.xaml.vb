''' <summary>
''' Fills the version label from the running application's assembly version when created.
''' </summary>
Public Class AboutWindow

    Public Sub New()
        InitializeComponent()
        VersionLbl.Text = "Version " & My.Application.Info.Version.ToString
    End Sub

End Class
