' Drives a WPF ribbon window that edits one task configuration at a time. Loading fills the
' controls from a TaskConfig, and saving validates the controls, writes their values back into
' that same TaskConfig, then writes it to disk. _CurrentFile is the shared state. ResetUI blanks
' the controls and unbinds ProcessListBox, so every caller rebinds the list to the current
' config's ProcessesToBeClosed afterwards. _RecentlyAccessedFiles is pushed to SettingsEditor and
' rebuilt into ribbon menu buttons by RefreshRecentItems whenever a load or save uses a path not
' already listed. The remaining handlers open dialogs, the browser, the mail client or the update
' checker.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports Infragistics.Windows.Ribbon.Events
Imports Infragistics.Windows.Ribbon
Imports Infragistics.Windows.Editors
Imports Cjwdev.Updater
Imports ProcessPromptLibrary

Public Class MainWindow

    ''' <summary>
    ''' Paths of opened or saved configs, with new paths appended at the end. It is replaced by the
    ''' stored list when the window loads and trimmed to 10 entries by RefreshRecentItems.
    ''' </summary>
    Private _RecentlyAccessedFiles As New List(Of String)
    ''' <summary>
    ''' The config being edited. It starts as a blank TaskConfig whose empty FilePath makes SaveFile
    ''' ask for a save location.
    ''' </summary>
    Private _CurrentFile As New TaskConfig

    ''' <summary>
    ''' Trims the list, stores it in the settings, then rebuilds the ribbon's recent items from it.
    ''' Any failure is shown in one message box rather than thrown to the caller.
    ''' </summary>
    Private Sub RefreshRecentItems()
        Try
            'If there are too many recent items (more than the number below) then delete the oldest
            If _RecentlyAccessedFiles.Count > 10 Then
                ' Counts entries from the end of the list, so the 10 at the highest indexes
                ' survive. For example, with 12 entries, indexes 1 and 0 are removed.
                Dim ItemsCheckedCount As Integer = 0
                For Counter = _RecentlyAccessedFiles.Count - 1 To 0 Step -1
                    ItemsCheckedCount += 1
                    If ItemsCheckedCount > 10 Then
                        _RecentlyAccessedFiles.RemoveAt(Counter)
                    End If
                Next
            End If

            'Create recent item list
            SettingsEditor.RecentFiles = _RecentlyAccessedFiles 'save connection list to file (do first as it will sort the files list automatically!

            ''Clear the current recent items list
            For Counter = Me.MainRibbon.ApplicationMenu.RecentItems.Count - 1 To 0 Step -1
                ' Unhooks the click handler before each button is dropped, mirroring the
                ' AddHandler in AddRecentFileItem.
                RemoveHandler CType(Me.MainRibbon.ApplicationMenu.RecentItems(Counter), ButtonTool).Click, AddressOf RecentItem_Clicked
                Me.MainRibbon.ApplicationMenu.RecentItems.RemoveAt(Counter)
            Next

            ''Add the most recent item at the top, so go backwards through the file list (which is ordered by most recent first)
            For Counter = _RecentlyAccessedFiles.Count - 1 To 0 Step -1
                ' Walking backwards means the entry at the highest index is added to the menu
                ' first.
                AddRecentFileItem(_RecentlyAccessedFiles.Item(Counter))
            Next
        Catch ex As Exception
            MessageBox.Show("Error loading recently used files: " & ex.Message, "Error Loading MRU List", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one menu button that shows only the file name. The full path goes into Tag for the
    ''' click handler and into the tooltip.
    ''' </summary>
    Private Sub AddRecentFileItem(ByVal RecentItem As String)
        Dim NewItem As New ButtonTool With {
                .Caption = Path.GetFileName(RecentItem),
                .Tag = RecentItem,
                .ToolTip = RecentItem
                }
        AddHandler NewItem.Click, AddressOf RecentItem_Clicked
        Me.MainRibbon.ApplicationMenu.RecentItems.Add(NewItem)
    End Sub

    ''' <summary>
    ''' Loads the config whose full path was stored in the clicked button's Tag. A failed cast is
    ''' caught and shown rather than thrown.
    ''' </summary>
    Private Sub RecentItem_Clicked(sender As Object, e As RoutedEventArgs)
        Try
            If sender IsNot Nothing Then
                Dim RecentItem As ButtonTool = CType(sender, ButtonTool)
                If RecentItem.Tag IsNot Nothing Then LoadConfigFile(CType(RecentItem.Tag, String))
            End If
        Catch ex As Exception
            MessageBox.Show("Error getting file path from recent item: " & ex.Message, "Recent Item Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the form, reads the file, then copies each config value into its matching control.
    ''' ResetUI runs first so options absent from the file stay at their blank defaults instead of
    ''' keeping values from the previous file.
    ''' </summary>
    Private Sub LoadConfigFile(ByVal FilePath As String)
        Try
            ResetUI()

            Try
                ' If reading fails, the form stays reset and a fresh blank config is bound, so the
                ' add and remove process buttons still edit a live collection.
                _CurrentFile = TaskConfig.LoadFromFile(FilePath)
            Catch ex As Exception
                MessageBox.Show("Error loading task config from file: " & ex.Message, "Error Loading File", MessageBoxButton.OK, MessageBoxImage.Error)
                _CurrentFile = New TaskConfig
                ProcessListBox.ItemsSource = _CurrentFile.ProcessesToBeClosed
                Exit Sub
            End Try

            ' The title uses the path stored on the loaded config, while the recent list below
            ' uses the path that was passed in.
            Me.Title = Path.GetFileName(_CurrentFile.FilePath) & "  -  Process Prompt Config Editor"

            'Populate UI
            ProcessListBox.ItemsSource = _CurrentFile.ProcessesToBeClosed
            TimeLimitBox.Text = _CurrentFile.ProcessCloseTimeLimit.ToString
            ' Both radios are set explicitly in each branch. The Checked handlers below also clear
            ' the opposite radio once the window has loaded.
            If _CurrentFile.ActionOnTimeLimit = TaskConfig.TimeLimitAction.FailExitCode Then
                FailOnTimeLimitRadio.IsChecked = True
                ForceCloseOnTimeLimitRadio.IsChecked = False
                FailReturnCodeBox.Text = _CurrentFile.ReturnCodeOnTimeLimitFail.ToString
            Else
                FailOnTimeLimitRadio.IsChecked = False
                ForceCloseOnTimeLimitRadio.IsChecked = True
                ' The inactivity threshold is only restored in force-close mode, and zero means
                ' the requirement is off. In that case the checkbox stays unchecked, as ResetUI
                ' left it.
                If _CurrentFile.UserInactivityThreshold > 0 Then
                    UserActivityBox.Text = _CurrentFile.UserInactivityThreshold.ToString
                    RequireActivityChk.IsChecked = True
                End If
            End If

            ProgramDisplayNameBox.Text = _CurrentFile.TaskName
            InstallerFilePathBox.Text = _CurrentFile.ProgramPath
            ArgumentsBox.Text = _CurrentFile.ProgramArguments
            HideInstallerChk.IsChecked = _CurrentFile.HideProgramWindow
            ' Zero means no termination timeout, so the checkbox is only ticked for a positive
            ' value such as 10.
            If _CurrentFile.TerminateProgramAfter > 0 Then
                TerminateInstallerAfterChk.IsChecked = True
                TerminateInstallerAfterBox.Text = _CurrentFile.TerminateProgramAfter.ToString
            End If
            If _CurrentFile.OverrideExitCode Then
                ForceReturnCodeChk.IsChecked = True
                ReturnCodeBox.Text = _CurrentFile.ForcedExitCode.ToString
            End If

            ' Maps the stored minutes to the positions of the strings set in Window_Loaded: 5, 15,
            ' 30 and 60 become indexes 0 to 3. Any other value, including 0, leaves postponing
            ' unchecked.
            If _CurrentFile.PostponeDuration = 5 Then
                AllowPostponeChk.IsChecked = True
                PostponeBox.SelectedIndex = 0
            ElseIf _CurrentFile.PostponeDuration = 15 Then
                AllowPostponeChk.IsChecked = True
                PostponeBox.SelectedIndex = 1
            ElseIf _CurrentFile.PostponeDuration = 30 Then
                AllowPostponeChk.IsChecked = True
                PostponeBox.SelectedIndex = 2
            ElseIf _CurrentFile.PostponeDuration = 60 Then
                AllowPostponeChk.IsChecked = True
                PostponeBox.SelectedIndex = 3
            End If

            NotifyOnCompletionChk.IsChecked = _CurrentFile.NotifyUserOnCompletion
            ShowProgressChk.IsChecked = _CurrentFile.ShowProgress
            ProgressNoteBox.Text = _CurrentFile.ProgressNote
            RebootPromptChk.IsChecked = _CurrentFile.PromptForReboot
            WindowTitleBox.Text = _CurrentFile.WindowTitle

            ' An empty or whitespace log path means logging is off, so the checkbox and path box
            ' keep their reset state.
            If Not String.IsNullOrWhiteSpace(_CurrentFile.DebugLogFile) Then
                EnableLoggingChk.IsChecked = True
                LogFilePathBox.Text = _CurrentFile.DebugLogFile
            End If

            ' List.Contains compares strings exactly, so the same path with different letter case
            ' is added as a separate entry.
            If Not _RecentlyAccessedFiles.Contains(FilePath) Then
                _RecentlyAccessedFiles.Add(FilePath)
                RefreshRecentItems()
            End If

            MessageBox.Show("File loaded successfully", "Load Complete", MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            ' A failure while filling the controls would leave a partly filled form. The form is
            ' therefore reset and bound to a blank config, the same as when reading fails.
            MessageBox.Show("Unexpected error loading config file: " & ex.Message, "Error Loading Config File", MessageBoxButton.OK, MessageBoxImage.Error)
            ResetUI()
            _CurrentFile = New TaskConfig
            ProcessListBox.ItemsSource = _CurrentFile.ProcessesToBeClosed
        End Try
    End Sub

    ''' <summary>
    ''' Binds the list to the initial blank config and fills the postpone choices, whose order the
    ''' load and save mappings rely on. It then loads and builds the stored recent files.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ProcessListBox.ItemsSource = _CurrentFile.ProcessesToBeClosed
        PostponeBox.ItemsSource = New List(Of String) From {"5 minutes", "15 minutes", "30 minutes", "1 hour"}

        'Load recent items list and build
        Try
            _RecentlyAccessedFiles = SettingsEditor.RecentFiles
            RefreshRecentItems()
        Catch ex As Exception
            MessageBox.Show("Error loading recent items list: " & ex.Message, "Error Loading Recent Files", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub FeedbackBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Opens the default mail client through a mailto URI. The subject includes the running
            ' assembly version.
            Process.Start("mailto:support@vendor.example?subject=Process Prompt Feedback (Version " & My.Application.Info.Version.ToString & ")")
        Catch ex As Exception
            MessageBox.Show("Error launching default mail client, please manually send your feedback to support@vendor.example", "Error Creating Email", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub WebsiteBtn_Click(sender As Object, e As RoutedEventArgs)
        LaunchWebsite()
    End Sub

    Private Sub AboutBtn_Click(sender As Object, e As RoutedEventArgs)
        Dim AboutWin As New AboutWindow
        AboutWin.ShowDialog()
    End Sub

    Private Sub ConfigProxyBtn_Click(sender As Object, e As RoutedEventArgs)
        UpdateManager.ShowProxySettingsDialog()
    End Sub

    Private Sub CheckForUpdatesBtn_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The download dialog is only shown when IsUpdateAvailable returns True. Any error
            ' from constructing the updater or from the check is reported in a message box.
            Dim Updater As New UpdateManager("Process Prompt", My.Application.Info.Version, "https://www.vendor.example/Software/ProcPrompt/LatestVersion.xml", "https://www.vendor.example/Software/ProcPrompt/ProcPrompt.zip")
            If Updater.IsUpdateAvailable(True) Then
                Updater.ShowDownloadDialog()
            End If
        Catch ex As Exception
            MessageBox.Show("Error checking for updates: " & ex.Message, "Error Checking For Updates", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub ExitBtn_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub LoadFileAppMenuBtn_Click(sender As Object, e As RoutedEventArgs)
        OpenFile()
    End Sub

    Private Sub SaveFileAppMenuBtn_Click(sender As Object, e As RoutedEventArgs)
        SaveFile()
    End Sub

    ''' <summary>
    ''' Keeps the two radios mutually exclusive. The IsLoaded check skips this while the window is
    ''' still being built, before Loaded has fired.
    ''' </summary>
    Private Sub ForceCloseOnTimeLimitRadio_Checked(sender As Object, e As RoutedEventArgs) Handles ForceCloseOnTimeLimitRadio.Checked
        If Me.IsLoaded Then FailOnTimeLimitRadio.IsChecked = False
    End Sub

    Private Sub FailOnTimeLimitRadio_Checked(sender As Object, e As RoutedEventArgs) Handles FailOnTimeLimitRadio.Checked
        If Me.IsLoaded Then ForceCloseOnTimeLimitRadio.IsChecked = False
    End Sub

    Private Sub RemoveProcessBtn_Click(sender As Object, e As RoutedEventArgs) Handles RemoveProcessBtn.Click
        If ProcessListBox.SelectedItem IsNot Nothing Then
            ' Removes the selected entry from the config itself. The list box shows that same
            ' collection through ItemsSource.
            _CurrentFile.ProcessesToBeClosed.Remove(CType(ProcessListBox.SelectedItem, ProcessToClose))
        End If
    End Sub

    Private Sub RemoveAllProcessesBtn_Click(sender As Object, e As RoutedEventArgs) Handles RemoveAllProcessesBtn.Click
        _CurrentFile.ProcessesToBeClosed.Clear()
    End Sub

    Private Sub AddProcessBtn_Click(sender As Object, e As RoutedEventArgs) Handles AddProcessBtn.Click
        Dim AddProcessWin As New ProcessWindow
        ' ShowDialog returns a nullable Boolean, so a cancelled or closed dialog (False or
        ' Nothing) adds nothing. An entry that Contains already reports as present is skipped.
        If AddProcessWin.ShowDialog Then
            If Not _CurrentFile.ProcessesToBeClosed.Contains(AddProcessWin.Process) Then _CurrentFile.ProcessesToBeClosed.Add(AddProcessWin.Process)
        End If
    End Sub

    Private Sub OpenBtn_Click(sender As Object, e As RoutedEventArgs) Handles OpenBtn.Click
        OpenFile()
    End Sub

    ''' <summary>
    ''' Lets the user pick an .xml file and loads it. Cancelling the dialog does nothing.
    ''' </summary>
    Private Sub OpenFile()
        Dim OpenConfigDialog As New OpenFileDialog
        OpenConfigDialog.Filter = "XML Files (*.xml)|*.xml"
        OpenConfigDialog.FileName = String.Empty
        If OpenConfigDialog.ShowDialog Then LoadConfigFile(OpenConfigDialog.FileName)
    End Sub

    Private Sub SaveBtn_Click(sender As Object, e As RoutedEventArgs) Handles SaveBtn.Click
        SaveFile()
    End Sub

    ''' <summary>
    ''' Runs in stages: validate the controls, copy their values into _CurrentFile, pick a path if
    ''' the config has none, write the file, optionally copy the runtime files beside it, then add
    ''' the path to the recent list. Each stage has its own Try block. A failed check shows a
    ''' message and returns before _CurrentFile is touched.
    ''' </summary>
    Private Sub SaveFile()
        Try
            If _CurrentFile Is Nothing Then
                MessageBox.Show("Internal error: No settings file instance associated with window", "Internal Error", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            ' A config must name at least one process, so an empty list stops the save.
            If _CurrentFile.ProcessesToBeClosed Is Nothing OrElse _CurrentFile.ProcessesToBeClosed.Count = 0 Then
                MessageBox.Show("Please add at least one process to be checked/closed. If you do not want to make sure any processes are closed before your task runs, just run the task directly without using this program", "No Processes Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' IsNumeric runs before CInt, so text like "abc" gets the explanatory message. A
            ' number too large for Integer still makes CInt throw, which the Catch below reports.
            ' CInt also rounds, so "0.4" becomes 0 and fails, while "1.5" becomes 2 and passes.
            If String.IsNullOrWhiteSpace(TimeLimitBox.Text) OrElse Not IsNumeric(TimeLimitBox.Text) OrElse CInt(TimeLimitBox.Text) < 1 Then
                MessageBox.Show("Please enter a valid time limit (in minutes) that the user must close the specified processes within. The minimum time allowed is 1 minute", "Invalid Time Limit Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' Any integer is accepted as the exit code, including zero or a negative value. Only
            ' presence and numeric form are checked here.
            If FailOnTimeLimitRadio.IsChecked AndAlso (String.IsNullOrEmpty(FailReturnCodeBox.Text) OrElse Not IsNumeric(FailReturnCodeBox.Text)) Then
                MessageBox.Show("Please enter an error code number to be returned if the user has not closed the processes within the time limit, or select to force the processes to close instead", "No Exit Code Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' The activity threshold is only required when force-close is chosen and the activity
            ' checkbox is ticked. Otherwise the box is ignored.
            If ForceCloseOnTimeLimitRadio.IsChecked AndAlso RequireActivityChk.IsChecked AndAlso (String.IsNullOrWhiteSpace(UserActivityBox.Text) OrElse Not IsNumeric(UserActivityBox.Text) OrElse CInt(UserActivityBox.Text) < 1) Then
                MessageBox.Show("Please enter a valid number of minutes for the user activity threshold, or deselect the option to only force processes to close if the user has been active within a specified time", "No Activity Time Limit Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(ProgramDisplayNameBox.Text) Then
                MessageBox.Show("Please enter a display name for the task to be executed when processes are closed", "No Display Name Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(InstallerFilePathBox.Text) Then
                MessageBox.Show("Please enter the path to the file that should be launched once processes have been closed", "No Program Path Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If TerminateInstallerAfterChk.IsChecked AndAlso (String.IsNullOrWhiteSpace(TerminateInstallerAfterBox.Text) OrElse Not IsNumeric(TerminateInstallerAfterBox.Text) OrElse CInt(TerminateInstallerAfterBox.Text) < 1) Then
                MessageBox.Show("Please enter a valid number of minutes to wait before terminating the launched task process, or deselect the option to terminate the process. The minimum time allowed is 1 minute", "Invalid Time Limit Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If ForceReturnCodeChk.IsChecked AndAlso (String.IsNullOrWhiteSpace(ReturnCodeBox.Text) OrElse Not IsNumeric(ReturnCodeBox.Text)) Then
                MessageBox.Show("Please enter a return code number to be returned regardless of the task process's actual return code, or deselect the option to override the return code", "No Return Code Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If EnableLoggingChk.IsChecked AndAlso String.IsNullOrWhiteSpace(LogFilePathBox.Text) Then
                MessageBox.Show("Please specify the path of the file you would like diagnostic log messages to be written to, or deselect the option to enable diagnostic logging", "No Log File Path Specified", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("Error validating input: " & ex.Message, "Error Validating Input", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End Try

        Try
            ' Values are converted a second time here. The checks above ensure each CInt input is
            ' numeric for every option that is enabled.
            _CurrentFile.ProcessCloseTimeLimit = CInt(TimeLimitBox.Text)
            If FailOnTimeLimitRadio.IsChecked Then
                _CurrentFile.ActionOnTimeLimit = TaskConfig.TimeLimitAction.FailExitCode
                _CurrentFile.ReturnCodeOnTimeLimitFail = CInt(FailReturnCodeBox.Text)
                ' Fields belonging to the unselected mode are zeroed, so the saved file carries no
                ' stale values from an earlier load.
                _CurrentFile.UserInactivityThreshold = 0
            Else
                _CurrentFile.ActionOnTimeLimit = TaskConfig.TimeLimitAction.ForceCloseProcess
                _CurrentFile.ReturnCodeOnTimeLimitFail = 0
                If RequireActivityChk.IsChecked Then
                    _CurrentFile.UserInactivityThreshold = CInt(UserActivityBox.Text)
                Else
                    _CurrentFile.UserInactivityThreshold = 0
                End If
            End If
            _CurrentFile.TaskName = ProgramDisplayNameBox.Text
            _CurrentFile.ProgramPath = InstallerFilePathBox.Text
            _CurrentFile.ProgramArguments = ArgumentsBox.Text
            _CurrentFile.HideProgramWindow = HideInstallerChk.IsChecked
            If TerminateInstallerAfterChk.IsChecked Then
                _CurrentFile.TerminateProgramAfter = CInt(TerminateInstallerAfterBox.Text)
            Else
                _CurrentFile.TerminateProgramAfter = 0
            End If
            If ForceReturnCodeChk.IsChecked Then
                _CurrentFile.OverrideExitCode = True
                _CurrentFile.ForcedExitCode = CInt(ReturnCodeBox.Text)
            Else
                _CurrentFile.OverrideExitCode = False
                _CurrentFile.ForcedExitCode = 0
            End If
            ' Reverses the mapping in LoadConfigFile: indexes 0 to 3 become 5, 15, 30 or 60
            ' minutes, and an unticked box saves 0. If nothing is selected, the previous duration
            ' is kept.
            If AllowPostponeChk.IsChecked Then
                If PostponeBox.SelectedIndex = 0 Then
                    _CurrentFile.PostponeDuration = 5
                ElseIf PostponeBox.SelectedIndex = 1 Then
                    _CurrentFile.PostponeDuration = 15
                ElseIf PostponeBox.SelectedIndex = 2 Then
                    _CurrentFile.PostponeDuration = 30
                ElseIf PostponeBox.SelectedIndex = 3 Then
                    _CurrentFile.PostponeDuration = 60
                End If
            Else
                _CurrentFile.PostponeDuration = 0
            End If
            _CurrentFile.ShowProgress = ShowProgressChk.IsChecked
            ' The progress note is only taken from the form when progress is shown. Otherwise the
            ' config keeps its existing note.
            If _CurrentFile.ShowProgress Then _CurrentFile.ProgressNote = ProgressNoteBox.Text
            _CurrentFile.NotifyUserOnCompletion = NotifyOnCompletionChk.IsChecked
            _CurrentFile.PromptForReboot = RebootPromptChk.IsChecked
            _CurrentFile.WindowTitle = WindowTitleBox.Text
            If EnableLoggingChk.IsChecked Then
                _CurrentFile.DebugLogFile = LogFilePathBox.Text
            Else
                _CurrentFile.DebugLogFile = String.Empty
            End If
        Catch ex As Exception
            MessageBox.Show("Error gathering settings from user input: " & ex.Message, "Error Handling Input", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End Try

        ' Becomes True only when a config without a path is saved and the dialog's Copy option is
        ' chosen. Saving an existing file never triggers the copy.
        Dim CopyFilesToConfigLocation As Boolean = False
        If String.IsNullOrEmpty(_CurrentFile.FilePath) Then
            'This is a new file so first we need to ask the user where they want to save it and if they wish to duplicate the program files and their settings are automatically included
            Dim SaveConfigWin As New SaveConfigDialog
            ' Cancelling returns here, but the values gathered above already sit in _CurrentFile
            ' and are reused by the next save.
            If SaveConfigWin.ShowDialog Then
                _CurrentFile.FilePath = SaveConfigWin.FilePath
                CopyFilesToConfigLocation = SaveConfigWin.Copy
                Me.Title = Path.GetFileName(_CurrentFile.FilePath) & "  -  Process Prompt Config Editor"
            Else
                'User has cancelled out of dialog or not provided all info, stop trying to save config file data
                Exit Sub
            End If
        End If

        Try
            ' The config is written before any copying, so a copy failure below does not stop it
            ' from being saved.
            _CurrentFile.SaveToFile(_CurrentFile.FilePath)

            Try
                ' Both runtime files must exist beside this editor. If either is missing, a
                ' warning is shown and nothing is copied. Exit Try then falls through to the
                ' success message below.
                If CopyFilesToConfigLocation Then
                    'Check that Process Prompt and the Process Prompt library exist and if so copy them with the new config file
                    If Not File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ProcessPrompt.exe")) Then
                        MessageBox.Show("Could not copy ProcessPrompt.exe as it does not exist in the directory that this program is being run from", "File Not Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Try

                    ElseIf Not File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ProcessPromptLibrary.dll")) Then
                        MessageBox.Show("Could not copy ProcessPromptLibrary.dll as it does not exist in the directory that this program is being run from", "File Not Found", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Try

                    Else
                        'Extract the directory name of the config location
                        Dim ConfigDirectory As String = Path.GetDirectoryName(_CurrentFile.FilePath)
                        'Copy both files
                        File.Copy(Path.Combine(My.Application.Info.DirectoryPath, "ProcessPrompt.exe"), Path.Combine(ConfigDirectory, "ProcessPrompt.exe"), True)
                        ' The True argument overwrites any copies already in the config folder.
                        File.Copy(Path.Combine(My.Application.Info.DirectoryPath, "ProcessPromptLibrary.dll"), Path.Combine(ConfigDirectory, "ProcessPromptLibrary.dll"), True)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("Error copying EXE and DLL files to config file location: " & ex.Message, "Error Copying Files", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            MessageBox.Show("Config file saved successfully", "Save Complete", MessageBoxButton.OK, MessageBoxImage.Information)

            'Add file to recent item list
            Try
                ' Only a path not yet in the list is added, so resaving a listed file leaves the
                ' recent menu unchanged.
                If Not _RecentlyAccessedFiles.Contains(_CurrentFile.FilePath) Then
                    _RecentlyAccessedFiles.Add(_CurrentFile.FilePath)
                    RefreshRecentItems()
                End If
            Catch ex As Exception
                MessageBox.Show("Error adding file path to recent items list: " & ex.Message, "Recent Items Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Catch ex As Exception
            MessageBox.Show("Error saving settings to file: " & ex.Message, "Error Saving Settings", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Puts every control back to its default, selects the fail-on-limit radio, resets the title
    ''' and unbinds the process list. Callers must rebind ProcessListBox to a config afterwards.
    ''' </summary>
    Private Sub ResetUI()
        ProcessListBox.ItemsSource = Nothing
        TimeLimitBox.Text = String.Empty
        FailOnTimeLimitRadio.IsChecked = True
        FailReturnCodeBox.Text = String.Empty
        RequireActivityChk.IsChecked = False
        UserActivityBox.Text = String.Empty
        ProgramDisplayNameBox.Text = String.Empty
        InstallerFilePathBox.Text = String.Empty
        ArgumentsBox.Text = String.Empty
        HideInstallerChk.IsChecked = False
        TerminateInstallerAfterChk.IsChecked = False
        TerminateInstallerAfterBox.Text = String.Empty
        ForceReturnCodeChk.IsChecked = False
        ReturnCodeBox.Text = String.Empty
        AllowPostponeChk.IsChecked = False
        ShowProgressChk.IsChecked = False
        NotifyOnCompletionChk.IsChecked = False
        RebootPromptChk.IsChecked = False
        WindowTitleBox.Text = String.Empty
        ProgressNoteBox.Text = String.Empty
        LogFilePathBox.Text = String.Empty
        EnableLoggingChk.IsChecked = False
        Me.Title = "Process Prompt Config Editor"
    End Sub

    ''' <summary>
    ''' Showing progress forces the completion notification on and locks it. The label turns black
    ''' to show that the progress note applies.
    ''' </summary>
    Private Sub ShowProgressChk_Checked(sender As Object, e As RoutedEventArgs) Handles ShowProgressChk.Checked
        NotifyOnCompletionChk.IsChecked = True
        NotifyOnCompletionChk.IsEnabled = False
        ProgressDescriptionLbl.Foreground = System.Windows.Media.Brushes.Black
    End Sub

    ''' <summary>
    ''' Unchecking only unlocks the notification checkbox and greys the label. The notification
    ''' stays ticked until the user changes it.
    ''' </summary>
    Private Sub ShowProgressChk_Unchecked(sender As Object, e As RoutedEventArgs) Handles ShowProgressChk.Unchecked
        NotifyOnCompletionChk.IsEnabled = True
        ProgressDescriptionLbl.Foreground = System.Windows.Media.Brushes.Gray
    End Sub

    Private Sub WebsiteLink_Click(sender As Object, e As RoutedEventArgs)
        LaunchWebsite()
    End Sub

    ''' <summary>
    ''' Starts a new, unsaved config. Its empty FilePath makes the next save ask for a location.
    ''' </summary>
    Private Sub NewFileAppMenuBtn_Click(sender As Object, e As RoutedEventArgs)
        ResetUI()
        _CurrentFile = New TaskConfig()
        ProcessListBox.ItemsSource = _CurrentFile.ProcessesToBeClosed
    End Sub

    Private Sub LaunchWebsite()
        Try
            ' Opens the address with the shell's default handler, which is normally the browser.
            Process.Start("http://www.vendor.example/Software.html")
        Catch ex As Exception
            MessageBox.Show("Error launching default browser: " & ex.Message, "Error Launching Browser", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

End Class
