' Stand-in for the Cjwdev.Updater library: checks a version file, downloads an update and keeps a
' proxy for this run, with only the members that the editor calls
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Xml.Linq
Imports Microsoft.Win32

Public Class UpdateManager

    'Proxy address for the update checks and downloads of this run; empty for none
    Private Shared _ProxyAddress As String = String.Empty

    Private ReadOnly _ProductName As String
    Private ReadOnly _CurrentVersion As Version
    Private ReadOnly _VersionFileUrl As String
    Private ReadOnly _DownloadUrl As String

    Public Sub New(ProductName As String, CurrentVersion As Version, VersionFileUrl As String, DownloadUrl As String)
        _ProductName = ProductName
        _CurrentVersion = CurrentVersion
        _VersionFileUrl = VersionFileUrl
        _DownloadUrl = DownloadUrl
    End Sub

    Public Function IsUpdateAvailable(ShowMessageIfNone As Boolean) As Boolean
        Dim LatestVersion As Version
        Using Client As WebClient = CreateClient()
            'The version file's root element holds the latest version, e.g. <LatestVersion>2.1.0.0</LatestVersion>
            LatestVersion = New Version(XDocument.Parse(Client.DownloadString(_VersionFileUrl)).Root.Value.Trim)
        End Using
        If LatestVersion > _CurrentVersion Then Return True
        If ShowMessageIfNone Then
            MessageBox.Show("The newest version of " & _ProductName & " (" & _CurrentVersion.ToString & ") is already installed", "No Update Available", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        Return False
    End Function

    Public Sub ShowDownloadDialog()
        Dim Dialog As New SaveFileDialog With {.FileName = Path.GetFileName(New Uri(_DownloadUrl).LocalPath)}
        If Dialog.ShowDialog Then
            Using Client As WebClient = CreateClient()
                Client.DownloadFile(_DownloadUrl, Dialog.FileName)
            End Using
            MessageBox.Show("The update for " & _ProductName & " was downloaded to " & Dialog.FileName, "Download Complete", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    Public Shared Sub ShowProxySettingsDialog()
        'Cancelling the input box gives an empty string, which means no proxy
        _ProxyAddress = InputBox("Proxy server address (e.g. http://proxy:8080), blank for none:", "Proxy Settings", _ProxyAddress).Trim
    End Sub

    Private Shared Function CreateClient() As WebClient
        Dim Client As New WebClient
        If _ProxyAddress <> String.Empty Then Client.Proxy = New WebProxy(_ProxyAddress)
        Return Client
    End Function

End Class
