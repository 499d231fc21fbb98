Imports System.Net
Imports System.IO
Imports System.IO.Compression
Imports System.ComponentModel

''' <summary>
''' Updates an installed application from a zip on a configured server and then puts desktop
''' shortcuts in place. Form1_Load kills any running instance, picks a default install folder and
''' preselects a 64- or 32-bit option. Button2_Click pings the configured host and starts an
''' asynchronous download of the zip into the install folder, while Timer2 reports the growing file
''' size. webClient_DownloadFileCompleted extracts the zip into an UpdateTemp subfolder, swaps in
''' the main executables through ReplaceFilesSafely, copies the remaining files with
''' CopyFolderContents, removes the staging folder, creates shortcuts and ends the process. The text
''' of ApplicationNameLBL chooses between the ERP/POS package and the single-executable package, and
''' the presence of AppName.dll beside the updater chooses whether the install folder is the
''' updater's own folder or the folder typed in PathTxt.
''' </summary>
Public Class Form1
    ' Function to create a desktop shortcut
    Public Sub CreateDesktopShortcutPOS()
        ' Get the current application directory
        Dim currentDirectory As String = My.Application.Info.DirectoryPath

        ' Check if the file exists in the current directory
        Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

        ' The presence of AppName.dll in the updater's own folder is the switch used throughout
        ' this form: when it is there the executables are taken to live beside the updater,
        ' otherwise the folder in PathTxt is used. Both branches build the same shortcut and
        ' differ only in the folder the target path is built from.
        If IO.File.Exists(fileNameInCurrentDir) Then
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "DordaFen_POS.lnk"
                ' DesktopDirectory is the file-system folder behind the current user's desktop, so
                ' the .lnk lands on that user's desktop and not on the shared public desktop.
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                ' If a .lnk of this name already exists on the desktop it is left untouched, even
                ' when it points at a different folder than the one computed here, so moving an
                ' installation does not refresh its shortcut.
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "DordaFen_POS.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    ' CreateShortcut only builds a shortcut object for the .lnk path; nothing is
                    ' written to disk until Save is called below, so an exception in any property
                    ' assignment leaves no new file on the desktop.
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    ' The working directory is the executable's own folder, so relative paths the
                    ' launched program uses resolve against its install folder rather than against
                    ' the desktop.
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to DordaFen POS"
                    ' For a target of C:\Install\App.exe the icon location becomes
                    ' C:\Install\App.exe,0, the first icon resource in that file.
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        Else
            ' Reached when AppName.dll is absent; the target is built from whatever folder text
            ' PathTxt holds at call time. Path.Combine throws if that text contains invalid path
            ' characters, and the Catch turns that into a message box instead of an exception for
            ' the caller.
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "DordaFen_POS.lnk"
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(PathTxt.Text, "DordaFen_POS.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to DordaFen POS"
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        End If


    End Sub
    ''' <summary>
    ''' Same steps as CreateDesktopShortcutPOS but for the ERP executable and its own .lnk name; the
    ''' two methods are independent, so one shortcut can already exist while the other is created.
    ''' </summary>
    Public Sub CreateDesktopShortcutERP()
        ' Get the current application directory
        Dim currentDirectory As String = My.Application.Info.DirectoryPath

        ' Check if the file exists in the current directory
        Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

        ' Marker present: the ERP target is resolved in the updater's own folder.
        If IO.File.Exists(fileNameInCurrentDir) Then
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "DordaFen_ERP.lnk"
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "DordaFen_ERP.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to DordaFen ERP"
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        Else
            ' Marker absent: the ERP target comes from PathTxt, the same folder the completion
            ' handler extracted into when it calls this method.
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "DordaFen_ERP.lnk"
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(PathTxt.Text, "DordaFen_ERP.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to DordaFen ERP"
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Creates the desktop shortcut for the single-executable package with the same marker rule,
    ''' existing-shortcut check and message-box error handling as the ERP and POS methods.
    ''' </summary>
    Public Sub CreateDesktopShortcutCP()
        ' Get the current application directory
        Dim currentDirectory As String = My.Application.Info.DirectoryPath

        ' Check if the file exists in the current directory
        Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

        ' Marker present: the target is the executable next to the updater.
        If IO.File.Exists(fileNameInCurrentDir) Then
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "ChequePulse.lnk"
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "ChequePulse.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to ChequePulse"
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        Else
            ' Marker absent: the target is the executable in the folder typed in PathTxt.
            Try
                ' Define the shortcut name and path
                Dim shortcutName As String = "ChequePulse.lnk"
                Dim desktopPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Dim shortcutPath As String = Path.Combine(desktopPath, shortcutName)

                ' Define the target file path
                Dim targetFilePath As String = Path.Combine(PathTxt.Text, "ChequePulse.exe")

                ' Check if the shortcut already exists
                If Not IO.File.Exists(shortcutPath) Then
                    ' Create a WshShell object to handle shortcut creation
                    Dim shell As New IWshRuntimeLibrary.WshShell()
                    Dim shortcut As IWshRuntimeLibrary.WshShortcut = DirectCast(shell.CreateShortcut(shortcutPath), IWshRuntimeLibrary.WshShortcut)

                    ' Set shortcut properties
                    shortcut.TargetPath = targetFilePath
                    shortcut.WorkingDirectory = Path.GetDirectoryName(targetFilePath)
                    shortcut.WindowStyle = 1 ' Normal window
                    shortcut.Description = "Shortcut to ChequePulse"
                    shortcut.IconLocation = targetFilePath & ",0" ' Use the icon from the target executable

                    ' Save the shortcut
                    shortcut.Save()
                End If

            Catch ex As Exception
                ' Handle exceptions (e.g., log the error or show a message)
                MessageBox.Show("Failed to create shortcut: " & ex.Message)
            End Try

        End If


    End Sub
    ''' <summary>
    ''' Kills every running process whose name matches one of the three executable names, so their
    ''' executables are not in use when the update later overwrites them. It is called from
    ''' Form1_Load, before the user has chosen anything; processes started after that point are not
    ''' closed.
    ''' </summary>
    Private Sub CloseDordaFenProcesses()
        ' List of possible process names for DordaFen and ERP
        Dim processNames() As String = {"DordaFen_ERP", "DordaFen_POS", "ChequePulse"}

        ' Loop through each process name and try to close the processes
        For Each processName In processNames
            ' GetProcessesByName matches the process name without the .exe extension, which is why
            ' the names in the array have none; several instances of the same program are all
            ' returned and each one is killed.
            Dim runningProcesses() As Process = Process.GetProcessesByName(processName)

            If runningProcesses.Length > 0 Then
                ' Close each process found
                For Each proc In runningProcesses
                    Try
                        ' Kill ends the process at once without letting it close cleanly;
                        ' WaitForExit then blocks the UI thread with no timeout until the process
                        ' has actually exited, so the form finishes loading only after it is gone.
                        proc.Kill()
                        proc.WaitForExit()
                    Catch ex As Exception
                        ' A failure for one process, such as the process exiting on its own or
                        ' access being denied, is reported and the loop moves on to the next
                        ' instance and name; the form load continues either way.
                        MessageBox.Show("Error closing. Please close DordaFen before update or restart your computer. " & processName & ": " & ex.Message)
                    End Try
                Next
            Else
                ' Nothing to close for this name; the message goes to standard output only and the
                ' loop continues with the next name.
                Console.WriteLine("No " & processName & " process found running. Please close DordaFen before update or restart your computer")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drag state for moving the window by Panel2: drag is set on mouse down and cleared on mouse
    ''' up, and only while it is True does MouseMove reposition the form.
    ''' </summary>
    Dim drag As Boolean
    ''' <summary>
    ''' mousex and mousey hold the cursor's offset from the form's top-left corner, captured once at
    ''' mouse down and reused for every move.
    ''' </summary>
    Dim mousex As Integer
    Dim mousey As Integer

    ''' <summary>
    ''' While dragging, the form is placed so the cursor keeps the offset it had at mouse down.
    ''' Example: with the form's Left at 100 and the cursor at screen X 150, mousex is 50; moving
    ''' the cursor to X 300 sets Left to 250.
    ''' </summary>
    Private Sub Panel2_MouseMove(sender As Object, e As MouseEventArgs) Handles Panel2.MouseMove
        If drag Then
            Me.Top = Windows.Forms.Cursor.Position.Y - mousey
            Me.Left = Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub
    Private Sub Panel2_MouseDown(sender As Object, e As MouseEventArgs) Handles Panel2.MouseDown
        drag = True
        ' Screen coordinates from Cursor.Position are used rather than e.X and e.Y, because those
        ' are relative to Panel2 and would shift as the form itself moves.
        mousex = Windows.Forms.Cursor.Position.X - Me.Left
        mousey = Windows.Forms.Cursor.Position.Y - Me.Top
    End Sub
    ''' <summary>
    ''' Clearing the flag stops MouseMove from repositioning the form; the Refresh then redraws the
    ''' form and its children at the final position.
    ''' </summary>
    Private Sub Panel2_MouseUp(sender As Object, e As MouseEventArgs) Handles Panel2.MouseUp
        drag = False
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Starts the update download for the package named by ApplicationNameLBL. Every starting
    ''' branch disables both buttons, starts Timer2, shows Label2, pings PingHost, builds the URL
    ''' from UpdateServer and hands the download to a WebClient whose completion event continues in
    ''' webClient_DownloadFileCompleted. The zip is saved into the folder the completion handler
    ''' later reads, so both methods must agree on the marker rule and the zip name. On a failed
    ''' ping or an exception the buttons are re-enabled and Timer2 stopped here; on the wrong-folder
    ''' branches nothing was disabled.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' The two label checks are separate If blocks rather than an ElseIf chain; a label has one
        ' text at a time, so at most one of them runs, and any other text makes the click do
        ' nothing.
        If ApplicationNameLBL.Text = "DordaFen" Then
            ' RadioButton1 selects the updfiles64 folder on the server and the other option
            ' selects updfiles32; Form1_Load preselects one from the operating system's bitness,
            ' and both choices write to the same local zip name.
            If RadioButton1.Checked = True Then

                ' Get the current application directory
                Dim currentDirectory As String = My.Application.Info.DirectoryPath

                ' Check if the file exists in the current directory
                Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

                ' Marker present: the zip is downloaded into the updater's own folder, the same
                ' place webClient_DownloadFileCompleted and Timer2 look for it.
                If IO.File.Exists(fileNameInCurrentDir) Then
                    Try

                        ' DownloadFile url , to location
                        ' Download the update file
                        Try
                            ' Both buttons stay disabled for the whole download, so a second click
                            ' cannot start a parallel download into the same file; only the
                            ' failure paths here and in the completion handler turn them back on.
                            Button1.Enabled = False
                            Button2.Enabled = False
                            ' Timer2 polls the size of the partially written zip to update Label1;
                            ' it is stopped by the completion handler or by the failure paths
                            ' below.
                            Timer2.Enabled = True
                            ' DownloadFileAsync returns as soon as the transfer starts, so the
                            ' outer Finally restores the default cursor right after the ping and
                            ' setup; the wait cursor is visible only during that synchronous part.
                            Me.Cursor = Cursors.WaitCursor
                            Label2.Visible = True
                            ' Ping blocks the UI thread until it gets a reply or times out. A
                            ' False result shows the offline message, while a host name that
                            ' cannot be resolved makes Ping throw instead, which the Catch below
                            ' reports.
                            If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                                ' The server path is appended directly to the UpdateServer setting
                                ' with no separator handling, so a setting S yields
                                ' S/downloads/erp/updates/updfiles64/ followed by the zip name; a
                                ' missing setting leaves only a relative path, New Uri throws on
                                ' it and the Catch reports it.
                                Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/erp/updates/updfiles64/DordaFen_ERP.zip"
                                ' This local name has to match the name Timer2 watches and the
                                ' completion handler extracts.
                                Dim localFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "DordaFen_ERP.zip")

                                ' Ensure the directory exists


                                Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                                If Not Directory.Exists(directoryPath) Then
                                    Directory.CreateDirectory(directoryPath)
                                End If

                                ' Use WebClient with User-Agent
                                Dim webClient As New WebClient()
                                ' A fixed User-Agent header is sent with the request; the same
                                ' string is used in every download branch.
                                webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                                ' The handler is attached before the transfer starts so the
                                ' completion event reaches it; for a WebClient created on the UI
                                ' thread the event is raised back on that thread, which lets the
                                ' handler update controls directly.
                                AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                                ' The transfer runs in the background; network and HTTP failures
                                ' are reported later through e.Error in the completion handler
                                ' rather than thrown here.
                                webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                            Else
                                ' Offline path: the download never starts, so the controls
                                ' disabled above are restored here.
                                MsgBox("Computer not connected to the internet.")
                                Timer2.Enabled = False
                                Button1.Enabled = True
                                Button2.Enabled = True
                            End If
                        Catch ex As Exception
                            ' Covers exceptions from Ping, from building the Uri and from starting
                            ' the download; the controls are put back to their idle state so the
                            ' user can retry.
                            MsgBox("An error occurred: " & ex.Message)
                            Timer2.Enabled = False
                            Button1.Enabled = True
                            Button2.Enabled = True
                        End Try


                    Finally
                        ' Reset the cursor to the default
                        Me.Cursor = Cursors.Default

                    End Try

                Else

                    ' Marker absent beside the updater: AppName.dll is looked for in the PathTxt
                    ' folder instead.
                    Dim fileNameInCurrentDir2 As String = Path.Combine(PathTxt.Text, "AppName.dll")

                    ' The PathTxt folder must contain AppName.dll; that is the only check that the
                    ' typed folder is an installation of this package before anything is
                    ' downloaded into it.
                    If IO.File.Exists(fileNameInCurrentDir2) Then
                        Try

                            ' DownloadFile url , to location
                            ' Download the update file
                            Try
                                Button1.Enabled = False
                                Button2.Enabled = False
                                Timer2.Enabled = True
                                Me.Cursor = Cursors.WaitCursor
                                Label2.Visible = True
                                If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                                    Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/erp/updates/updfiles64/DordaFen_ERP.zip"
                                    ' The download target is the PathTxt folder, which the
                                    ' completion handler reads again from PathTxt when the
                                    ' download ends.
                                    Dim localFilePath As String = Path.Combine(PathTxt.Text, "DordaFen_ERP.zip")

                                    ' Ensure the directory exists


                                    Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                                    If Not Directory.Exists(directoryPath) Then
                                        Directory.CreateDirectory(directoryPath)
                                    End If

                                    ' Use WebClient with User-Agent
                                    Dim webClient As New WebClient()
                                    webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                                    AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                                    webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                                Else
                                    MsgBox("Computer not connected to the internet.")
                                    Timer2.Enabled = False
                                    Button1.Enabled = True
                                    Button2.Enabled = True
                                End If
                            Catch ex As Exception
                                MsgBox("An error occurred: " & ex.Message)
                                Timer2.Enabled = False
                                Button1.Enabled = True
                                Button2.Enabled = True
                            End Try


                        Finally
                            ' Reset the cursor to the default
                            Me.Cursor = Cursors.Default

                        End Try

                    Else

                        ' Neither folder holds AppName.dll, so nothing is disabled or downloaded
                        ' and the user can pick another folder with Button3.
                        MessageBox.Show("Wrong Path. Please select DordaFen Directory")
                    End If
                End If



            Else

                ' Get the current application directory
                Dim currentDirectory As String = My.Application.Info.DirectoryPath

                ' Check if the file exists in the current directory
                Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

                ' 32-bit branch: identical to the 64-bit one apart from the updfiles32 server
                ' folder.
                If IO.File.Exists(fileNameInCurrentDir) Then
                    Try

                        ' DownloadFile url , to location
                        ' Download the update file
                        Try
                            Button1.Enabled = False
                            Button2.Enabled = False
                            Timer2.Enabled = True
                            Me.Cursor = Cursors.WaitCursor
                            Label2.Visible = True
                            If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                                ' Only the server folder differs from the 64-bit URL; the local
                                ' zip name is the same, so the completion handler does not need to
                                ' know which option was chosen.
                                Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/erp/updates/updfiles32/DordaFen_ERP.zip"
                                Dim localFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "DordaFen_ERP.zip")

                                ' Ensure the directory exists


                                Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                                If Not Directory.Exists(directoryPath) Then
                                    Directory.CreateDirectory(directoryPath)
                                End If

                                ' Use WebClient with User-Agent
                                Dim webClient As New WebClient()
                                webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                                AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                                webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                            Else
                                MsgBox("Computer not connected to the internet.")
                                Timer2.Enabled = False
                                Button1.Enabled = True
                                Button2.Enabled = True
                            End If
                        Catch ex As Exception
                            MsgBox("An error occurred: " & ex.Message)
                            Timer2.Enabled = False
                            Button1.Enabled = True
                            Button2.Enabled = True
                        End Try


                    Finally
                        ' Reset the cursor to the default
                        Me.Cursor = Cursors.Default

                    End Try

                Else
                    ' Marker absent: the same PathTxt check as the 64-bit branch, followed by the
                    ' 32-bit download.
                    Dim fileNameInCurrentDir2 As String = Path.Combine(PathTxt.Text, "AppName.dll")

                    If IO.File.Exists(fileNameInCurrentDir2) Then
                        Try

                            ' DownloadFile url , to location
                            ' Download the update file
                            Try
                                Button1.Enabled = False
                                Button2.Enabled = False
                                Timer2.Enabled = True
                                Me.Cursor = Cursors.WaitCursor
                                Label2.Visible = True
                                If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                                    Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/erp/updates/updfiles32/DordaFen_ERP.zip"
                                    Dim localFilePath As String = Path.Combine(PathTxt.Text, "DordaFen_ERP.zip")

                                    ' Ensure the directory exists


                                    Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                                    If Not Directory.Exists(directoryPath) Then
                                        Directory.CreateDirectory(directoryPath)
                                    End If

                                    ' Use WebClient with User-Agent
                                    Dim webClient As New WebClient()
                                    webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                                    AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                                    webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                                Else
                                    MsgBox("Computer not connected to the internet.")
                                    Timer2.Enabled = False
                                    Button1.Enabled = True
                                    Button2.Enabled = True
                                End If
                            Catch ex As Exception
                                MsgBox("An error occurred: " & ex.Message)
                                Timer2.Enabled = False
                                Button1.Enabled = True
                                Button2.Enabled = True
                            End Try


                        Finally
                            ' Reset the cursor to the default
                            Me.Cursor = Cursors.Default

                        End Try

                    Else
                        MessageBox.Show("Wrong Path. Please select DordaFen Directory")
                    End If
                End If

            End If
        End If
        ' Single-executable package: no bitness choice is made, one URL under
        ' /downloads/cp/updates is used, and the marker rule picks the folder as above.
        If ApplicationNameLBL.Text = "ChequePulse" Then
            ' Get the current application directory
            Dim currentDirectory As String = My.Application.Info.DirectoryPath

            ' Check if the file exists in the current directory
            Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

            If IO.File.Exists(fileNameInCurrentDir) Then
                Try

                    ' DownloadFile url , to location
                    ' Download the update file
                    Try
                        Button1.Enabled = False
                        Button2.Enabled = False
                        Timer2.Enabled = True
                        Me.Cursor = Cursors.WaitCursor
                        Label2.Visible = True
                        If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                            ' The local file name must match the zip name that Timer2 and the
                            ' completion handler build for this package.
                            Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/cp/updates/ChequePulse.zip"
                            Dim localFilePath As String = Path.Combine(My.Application.Info.DirectoryPath, "ChequePulse.zip")

                            ' Ensure the directory exists


                            Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                            If Not Directory.Exists(directoryPath) Then
                                Directory.CreateDirectory(directoryPath)
                            End If

                            ' Use WebClient with User-Agent
                            Dim webClient As New WebClient()
                            webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                            AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                            webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                        Else
                            MsgBox("Computer not connected to the internet.")
                            Timer2.Enabled = False
                            Button1.Enabled = True
                            Button2.Enabled = True
                        End If
                    Catch ex As Exception
                        MsgBox("An error occurred: " & ex.Message)
                        Timer2.Enabled = False
                        Button1.Enabled = True
                        Button2.Enabled = True
                    End Try


                Finally
                    ' Reset the cursor to the default
                    Me.Cursor = Cursors.Default

                End Try

            Else
                ' Marker absent: AppName.dll must be found in the PathTxt folder before this
                ' package is downloaded there.
                Dim fileNameInCurrentDir2 As String = Path.Combine(PathTxt.Text, "AppName.dll")

                If IO.File.Exists(fileNameInCurrentDir2) Then
                    Try

                        ' DownloadFile url , to location
                        ' Download the update file
                        Try
                            Button1.Enabled = False
                            Button2.Enabled = False
                            Timer2.Enabled = True
                            Me.Cursor = Cursors.WaitCursor
                            Label2.Visible = True
                            If My.Computer.Network.Ping(ConfigurationManager.AppSettings("PingHost")) Then

                                Dim updateUrl As String = ConfigurationManager.AppSettings("UpdateServer") & "/downloads/cp/updates/ChequePulse.zip"
                                Dim localFilePath As String = Path.Combine(PathTxt.Text, "ChequePulse.zip")

                                ' Ensure the directory exists


                                Dim directoryPath As String = Path.GetDirectoryName(localFilePath)
                                If Not Directory.Exists(directoryPath) Then
                                    Directory.CreateDirectory(directoryPath)
                                End If

                                ' Use WebClient with User-Agent
                                Dim webClient As New WebClient()
                                webClient.Headers(HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64) VB.NET-Updater"
                                AddHandler webClient.DownloadFileCompleted, AddressOf webClient_DownloadFileCompleted
                                webClient.DownloadFileAsync(New Uri(updateUrl), localFilePath)

                            Else
                                MsgBox("Computer not connected to the internet.")
                                Timer2.Enabled = False
                                Button1.Enabled = True
                                Button2.Enabled = True
                            End If
                        Catch ex As Exception
                            MsgBox("An error occurred: " & ex.Message)
                            Timer2.Enabled = False
                            Button1.Enabled = True
                            Button2.Enabled = True
                        End Try


                    Finally
                        ' Reset the cursor to the default
                        Me.Cursor = Cursors.Default

                    End Try

                Else
                    ' Wrong-folder message for this package; nothing was disabled, so no state
                    ' needs restoring.
                    MessageBox.Show("Wrong Path. Please select ChequePulse Directory")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Continues the update once WebClient finishes, successfully or not. It re-derives the install
    ''' folder from the marker rule and PathTxt rather than receiving it from Button2_Click, checks
    ''' e.Error and the zip's existence, extracts into UpdateTemp, verifies the expected
    ''' executables, then swaps them in before copying the other files. Success ends the whole
    ''' application with End; every failure path re-enables the buttons so the user can retry.
    ''' </summary>
    Private Sub webClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs)

        ' ApplicationNameLBL and PathTxt are read here with the values they have when the download
        ' completes, not the values they had at the time of the click.
        If ApplicationNameLBL.Text = "DordaFen" Then

            ' Get the current application directory
            Dim currentDirectory As String = My.Application.Info.DirectoryPath

            ' Check if the file exists in the current directory
            Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

            ' Marker present: the zip, the staging folder and the final executables all live in
            ' the updater's own folder.
            If IO.File.Exists(fileNameInCurrentDir) Then

                ' Timer2 is stopped first so it no longer reports the size of a zip that is about
                ' to be extracted.
                Timer2.Enabled = False

                Dim currentExecutingFolder As String = My.Application.Info.DirectoryPath
                Dim dordafenERPFilePath As String = Path.Combine(currentExecutingFolder, "DordaFen_ERP.zip")
                ' UpdateTemp is a staging folder under the install folder; extracting there first
                ' keeps a failed or incomplete extraction away from the live files.
                Dim updateTempFolder As String = Path.Combine(currentExecutingFolder, "UpdateTemp")

                Try
                    ' A failed download can leave a partial zip behind, so e.Error is checked as
                    ' well as the file's existence; either condition stops here before anything is
                    ' deleted or extracted.
                    If e.Error IsNot Nothing OrElse Not File.Exists(dordafenERPFilePath) Then
                        MessageBox.Show("Update file was not downloaded." & vbCrLf & vbCrLf & "Your existing DordaFen files were not changed.",
                                        "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Button1.Enabled = True
                        Button2.Enabled = True
                        Me.Cursor = Cursors.Default
                        ' This path returns before UpdateTemp is created, so there is nothing to
                        ' clean up.
                        Exit Sub
                    End If

                    ' Clears any UpdateTemp left by an earlier run. DeleteFolderSafely swallows
                    ' all errors, so if files remain, ExtractToDirectory below throws on the first
                    ' file that already exists and the Catch reports the failure.
                    DeleteFolderSafely(updateTempFolder)

                    ' CreateDirectory does nothing if the folder is still there.
                    Directory.CreateDirectory(updateTempFolder)
                    ' Extraction keeps the archive's internal folder layout; the executables are
                    ' looked up directly under UpdateTemp, so they have to sit at the archive
                    ' root.
                    ZipFile.ExtractToDirectory(dordafenERPFilePath, updateTempFolder)

                    Dim extractedERPFile As String = Path.Combine(updateTempFolder, "DordaFen_ERP.exe")
                    Dim extractedPOSFile As String = Path.Combine(updateTempFolder, "DordaFen_POS.exe")

                    ' Both executables are required before anything in the install folder changes;
                    ' throwing sends control to the Catch, which deletes UpdateTemp and reports
                    ' the missing file while the installed files stay as they were.
                    If Not File.Exists(extractedERPFile) Then
                        Throw New Exception("DordaFen_ERP.exe was not found in the downloaded update.")
                    End If

                    If Not File.Exists(extractedPOSFile) Then
                        Throw New Exception("DordaFen_POS.exe was not found in the downloaded update.")
                    End If

                    Dim finalERPFile As String = Path.Combine(currentExecutingFolder, "DordaFen_ERP.exe")
                    Dim finalPOSFile As String = Path.Combine(currentExecutingFolder, "DordaFen_POS.exe")

                    ' The two executables are swapped in as a pair: if copying the second one
                    ' fails, ReplaceFilesSafely copies the backed-up originals back over both and
                    ' rethrows into the Catch here.
                    ReplaceFilesSafely({extractedERPFile, extractedPOSFile}, {finalERPFile, finalPOSFile})

                    ' Runs only after the executables are in place; errors from this copy are not
                    ' rolled back, and the Catch reports them the same way as earlier failures.
                    CopyFolderContents(updateTempFolder, currentExecutingFolder, True)
                    DeleteFolderSafely(updateTempFolder)

                    ' The shortcut methods catch and display their own errors, so a shortcut
                    ' problem does not reach the Catch here and the update is still reported as
                    ' complete; shortcuts that already exist are left as they are.
                    CreateDesktopShortcutPOS()
                    CreateDesktopShortcutERP()

                    MessageBox.Show("Successfully Updated. Please open DordaFen", "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' End, on the next line, stops the whole application once the message box has
                    ' been closed; nothing after it in this method or elsewhere in the form runs,
                    ' so the buttons are not re-enabled on this path.
                    Me.Cursor = Cursors.Default
                    End

                Catch ex As Exception
                    ' Cleanup on failure removes only the staging folder; the downloaded zip stays
                    ' in the install folder.
                    DeleteFolderSafely(updateTempFolder)
                    MessageBox.Show("Update failed." & vbCrLf & vbCrLf &
                                    "Your existing DordaFen files were not replaced." & vbCrLf & vbCrLf &
                                    "Error: " & ex.Message,
                                    "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Re-enabling lets the user retry; Timer2 was already stopped at the top of
                    ' the branch.
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Me.Cursor = Cursors.Default
                End Try

            Else
                ' Marker absent: the same steps, with the folder in PathTxt as the install folder.
                Timer2.Enabled = False

                ' PathTxt is read again here instead of reusing the path from the click, so if it
                ' was changed during the download this looks for the zip in the new folder and
                ' reports it as not downloaded when it is missing there.
                Dim selectedPath As String = PathTxt.Text
                Dim dordafenERPFilePath As String = Path.Combine(selectedPath, "DordaFen_ERP.zip")
                Dim updateTempFolder As String = Path.Combine(selectedPath, "UpdateTemp")

                Try
                    If e.Error IsNot Nothing OrElse Not File.Exists(dordafenERPFilePath) Then
                        MessageBox.Show("Update file was not downloaded." & vbCrLf & vbCrLf & "Your existing DordaFen files were not changed.",
                                        "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Button1.Enabled = True
                        Button2.Enabled = True
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                    DeleteFolderSafely(updateTempFolder)

                    Directory.CreateDirectory(updateTempFolder)
                    ' Same extraction as the marker-present branch; the archive must again hold
                    ' both executables at its root.
                    ZipFile.ExtractToDirectory(dordafenERPFilePath, updateTempFolder)

                    Dim extractedERPFile As String = Path.Combine(updateTempFolder, "DordaFen_ERP.exe")
                    Dim extractedPOSFile As String = Path.Combine(updateTempFolder, "DordaFen_POS.exe")

                    If Not File.Exists(extractedERPFile) Then
                        Throw New Exception("DordaFen_ERP.exe was not found in the downloaded update.")
                    End If

                    If Not File.Exists(extractedPOSFile) Then
                        Throw New Exception("DordaFen_POS.exe was not found in the downloaded update.")
                    End If

                    Dim finalERPFile As String = Path.Combine(selectedPath, "DordaFen_ERP.exe")
                    Dim finalPOSFile As String = Path.Combine(selectedPath, "DordaFen_POS.exe")

                    ReplaceFilesSafely({extractedERPFile, extractedPOSFile}, {finalERPFile, finalPOSFile})

                    ' Copies into the PathTxt folder; the updater's own folder is not changed in
                    ' this branch.
                    CopyFolderContents(updateTempFolder, selectedPath, True)

                    DeleteFolderSafely(updateTempFolder)

                    CreateDesktopShortcutPOS()
                    CreateDesktopShortcutERP()

                    MessageBox.Show("Successfully Updated. Please open DordaFen", "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Me.Cursor = Cursors.Default
                    End

                Catch ex As Exception
                    DeleteFolderSafely(updateTempFolder)
                    MessageBox.Show("Update failed." & vbCrLf & vbCrLf &
                                    "Your existing DordaFen files were not replaced." & vbCrLf & vbCrLf &
                                    "Error: " & ex.Message,
                                    "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Me.Cursor = Cursors.Default
                End Try


            End If

        End If

        ' Single-executable package: the same staging, check and swap sequence as above, with one
        ' executable.
        If ApplicationNameLBL.Text = "ChequePulse" Then
            ' Get the current application directory
            Dim currentDirectory As String = My.Application.Info.DirectoryPath

            ' Check if the file exists in the current directory
            Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

            If IO.File.Exists(fileNameInCurrentDir) Then

                Timer2.Enabled = False

                Dim currentExecutingFolder As String = My.Application.Info.DirectoryPath
                Dim chequePulseFilePath As String = Path.Combine(currentExecutingFolder, "ChequePulse.zip")
                Dim updateTempFolder As String = Path.Combine(currentExecutingFolder, "UpdateTemp")

                Try
                    If e.Error IsNot Nothing OrElse Not File.Exists(chequePulseFilePath) Then
                        MessageBox.Show("Update file was not downloaded." & vbCrLf & vbCrLf & "Your existing ChequePulse files were not changed.",
                                        "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Button1.Enabled = True
                        Button2.Enabled = True
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                    DeleteFolderSafely(updateTempFolder)

                    Directory.CreateDirectory(updateTempFolder)
                    ZipFile.ExtractToDirectory(chequePulseFilePath, updateTempFolder)

                    ' Only this one executable is required in the archive; any other files are
                    ' optional and are copied by CopyFolderContents.
                    Dim extractedChequePulseFile As String = Path.Combine(updateTempFolder, "ChequePulse.exe")

                    If Not File.Exists(extractedChequePulseFile) Then
                        Throw New Exception("ChequePulse.exe was not found in the downloaded update.")
                    End If

                    Dim finalChequePulseFile As String = Path.Combine(currentExecutingFolder, "ChequePulse.exe")

                    ' With a one-element array ReplaceFilesSafely still backs up the existing
                    ' executable to a .old copy and restores it if the copy fails.
                    ReplaceFilesSafely({extractedChequePulseFile}, {finalChequePulseFile})

                    ' CopyFolderContents skips all three known executable names at the root, so it
                    ' does not overwrite the executable just placed.
                    CopyFolderContents(updateTempFolder, currentExecutingFolder, True)
                    DeleteFolderSafely(updateTempFolder)

                    CreateDesktopShortcutCP()

                    MessageBox.Show("Successfully Updated. Please open ChequePulse", "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Cursor = Cursors.Default
                    End

                Catch ex As Exception
                    DeleteFolderSafely(updateTempFolder)
                    MessageBox.Show("Update failed." & vbCrLf & vbCrLf &
                                    "Your existing ChequePulse files were not replaced." & vbCrLf & vbCrLf &
                                    "Error: " & ex.Message,
                                    "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Me.Cursor = Cursors.Default
                End Try

            Else
                ' Marker absent: uses the folder in PathTxt as it reads at completion time.
                Timer2.Enabled = False

                Dim selectedPath As String = PathTxt.Text
                Dim chequePulseFilePath As String = Path.Combine(selectedPath, "ChequePulse.zip")
                Dim updateTempFolder As String = Path.Combine(selectedPath, "UpdateTemp")

                Try
                    If e.Error IsNot Nothing OrElse Not File.Exists(chequePulseFilePath) Then
                        MessageBox.Show("Update file was not downloaded." & vbCrLf & vbCrLf & "Your existing ChequePulse files were not changed.",
                                        "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Button1.Enabled = True
                        Button2.Enabled = True
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                    DeleteFolderSafely(updateTempFolder)

                    Directory.CreateDirectory(updateTempFolder)
                    ZipFile.ExtractToDirectory(chequePulseFilePath, updateTempFolder)

                    Dim extractedChequePulseFile As String = Path.Combine(updateTempFolder, "ChequePulse.exe")

                    If Not File.Exists(extractedChequePulseFile) Then
                        Throw New Exception("ChequePulse.exe was not found in the downloaded update.")
                    End If

                    Dim finalChequePulseFile As String = Path.Combine(selectedPath, "ChequePulse.exe")

                    ' Same single-file swap as above, into the PathTxt folder.
                    ReplaceFilesSafely({extractedChequePulseFile}, {finalChequePulseFile})

                    CopyFolderContents(updateTempFolder, selectedPath, True)

                    DeleteFolderSafely(updateTempFolder)

                    CreateDesktopShortcutCP()

                    MessageBox.Show("Successfully Updated. Please open ChequePulse", "Update Complete", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Me.Cursor = Cursors.Default
                    End

                Catch ex As Exception
                    DeleteFolderSafely(updateTempFolder)
                    MessageBox.Show("Update failed." & vbCrLf & vbCrLf &
                                    "Your existing ChequePulse files were not replaced." & vbCrLf & vbCrLf &
                                    "Error: " & ex.Message,
                                    "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Button1.Enabled = True
                    Button2.Enabled = True
                    Me.Cursor = Cursors.Default
                End Try


            End If

        End If

    End Sub
    ' Helper method to delete folders safely with force
    Private Sub DeleteFolderSafely(ByVal folderPath As String)
        ' Best-effort recursive delete: a missing folder is a no-op and every error is swallowed,
        ' so callers cannot tell whether the folder is really gone.
        If Not Directory.Exists(folderPath) Then Return

        Try
            ' First try to remove read-only attributes
            For Each filePath As String In Directory.GetFiles(folderPath, "*", SearchOption.AllDirectories)
                Try
                    ' Clearing attributes first lets File.Delete remove read-only files, which it
                    ' otherwise refuses; a file whose attributes cannot be changed is skipped here
                    ' and may then fail to delete.
                    File.SetAttributes(filePath, FileAttributes.Normal)
                Catch
                    ' Ignore errors when setting attributes
                End Try
            Next

            ' Delete all files first
            For Each filePath As String In Directory.GetFiles(folderPath, "*", SearchOption.AllDirectories)
                Try
                    ' Files are deleted one at a time so a single locked file does not stop the
                    ' others from being removed.
                    File.Delete(filePath)
                Catch
                    ' Ignore errors when deleting a file
                End Try
            Next

            ' Delete the subdirectories
            For Each subDir As String In Directory.GetDirectories(folderPath, "*", SearchOption.AllDirectories)
                Try
                    ' A subfolder deleted recursively takes its children with it, so later entries
                    ' in the list may already be gone; their not-found errors are ignored along
                    ' with any others.
                    Directory.Delete(subDir, True)
                Catch
                    ' Ignore errors when deleting a subdirectory
                End Try
            Next

            ' Try to delete the main directory
            Try
                ' Final recursive delete of the root; anything still locked keeps the folder in
                ' place without an error reaching the caller.
                Directory.Delete(folderPath, True)
            Catch
                ' Ignore errors when deleting the main directory
            End Try

        Catch
            ' Swallow any exceptions
        End Try
    End Sub

    ' Helper method to replace files, keeping the old ones until all new ones are in place
    Private Sub ReplaceFilesSafely(ByVal sourceFiles() As String, ByVal destinationFiles() As String)
        ' Backs up every existing destination as name.old before overwriting anything, for example
        ' C:\Install\App.exe to C:\Install\App.exe.old; destinations that do not exist yet get no
        ' backup. An error in this loop happens before any destination is overwritten and goes
        ' straight to the caller.
        For Each destFile As String In destinationFiles
            If File.Exists(destFile) Then File.Copy(destFile, destFile & ".old", True)
        Next

        Try
            ' sourceFiles(i) is copied to destinationFiles(i), so both arrays must list the files
            ' in the same order and destinationFiles needs at least as many entries; an extra
            ' destination would be backed up and its .old removed, but not overwritten.
            For i As Integer = 0 To sourceFiles.Length - 1
                File.Copy(sourceFiles(i), destinationFiles(i), True)
            Next
        Catch
            ' Put the old files back, then let the caller report the failure
            For Each destFile As String In destinationFiles
                ' Restores each backed-up file over whatever was copied before the failure; a
                ' destination that had no backup is left in whatever state the copy reached.
                If File.Exists(destFile & ".old") Then File.Copy(destFile & ".old", destFile, True)
            Next
            ' Rethrowing keeps the original exception, so the caller's Catch reports the real
            ' cause of the copy failure.
            Throw
        Finally
            For Each destFile As String In destinationFiles
                ' The .old files are deleted whether the copy succeeded or was rolled back;
                ' File.Delete does not throw for a missing file, so destinations without a backup
                ' cause no error here.
                File.Delete(destFile & ".old")
            Next
        End Try
    End Sub

    ' Helper method to copy folder contents
    Private Sub CopyFolderContents(ByVal sourceFolder As String, ByVal destinationFolder As String, ByVal skipMainExeFiles As Boolean)
        ' Recursive copy that overwrites existing files; a missing source folder is a silent
        ' no-op.
        If Not Directory.Exists(sourceFolder) Then Return

        ' Ensure destination exists
        If Not Directory.Exists(destinationFolder) Then
            Directory.CreateDirectory(destinationFolder)
        End If

        ' Copy all files
        For Each filePath As String In Directory.GetFiles(sourceFolder)
            ' Files keep their names and land directly in the destination, so the archive layout
            ' is mirrored level by level.
            Dim fileName As String = Path.GetFileName(filePath)

            ' Skip main executables at root if requested
            If skipMainExeFiles AndAlso
               (fileName.Equals("DordaFen_ERP.exe", StringComparison.OrdinalIgnoreCase) OrElse
                fileName.Equals("DordaFen_POS.exe", StringComparison.OrdinalIgnoreCase) OrElse
                fileName.Equals("ChequePulse.exe", StringComparison.OrdinalIgnoreCase)) Then
                ' At the root level the three main executable names are skipped, ignoring case,
                ' because ReplaceFilesSafely has already put them in place; deeper levels copy
                ' everything.
                Continue For
            End If

            Dim destFile As String = Path.Combine(destinationFolder, fileName)
            File.Copy(filePath, destFile, True)  ' Overwrite if exists
        Next

        ' Copy all subdirectories
        For Each subDirectory As String In Directory.GetDirectories(sourceFolder)
            ' Each subfolder is mirrored under the destination by name, for example UpdateTemp\lib
            ' becomes the install folder's lib, and is then filled by the recursive call with
            ' skipping turned off.
            Dim dirName As String = Path.GetFileName(subDirectory)
            Dim destDir As String = Path.Combine(destinationFolder, dirName)

            ' Create dir if it doesn't exist
            If Not Directory.Exists(destDir) Then
                Directory.CreateDirectory(destDir)
            End If

            ' Copy contents recursively (don't skip any files in subdirectories)
            CopyFolderContents(subDirectory, destDir, False)
        Next

    End Sub
    ''' <summary>
    ''' Startup order: default folder for the package, then closing running instances, then showing
    ''' Panel1 only when the marker is missing, then preselecting the 64- or 32-bit option.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The default folder is set only for the two known label texts; any other text leaves
        ' PathTxt as it was.
        If ApplicationNameLBL.Text = "DordaFen" Then
            PathTxt.Text = "C:\DordaFen_ERP"

        ElseIf ApplicationNameLBL.Text = "ChequePulse" Then
            PathTxt.Text = "C:\ChequePulse"
        End If

        ' Closing the programs at load, before any download, means their executables are not in
        ' use when the completion handler overwrites them; this runs on every start of the form,
        ' whether or not the user goes on to update.
        CloseDordaFenProcesses()

        ' Get the current application directory
        Dim currentDirectory As String = My.Application.Info.DirectoryPath

        ' Check if the file exists in the current directory
        Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

        ' Panel1 is hidden when AppName.dll sits beside the updater, because the install folder is
        ' then the updater's own folder and the marker-present branches do not read PathTxt.
        If IO.File.Exists(fileNameInCurrentDir) Then

            Panel1.Visible = False

        Else
            Panel1.Visible = True
        End If

        ' A 64-bit OS preselects RadioButton1, which Button2_Click maps to the updfiles64
        ' download; the user can still change the choice before clicking.
        If Environment.Is64BitOperatingSystem Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If

    End Sub
    'Refresh Download Label Timer2
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        ' Shows how many bytes of the zip have reached disk so far, re-deriving the zip path with
        ' the same marker rule as Button2_Click; nothing changes while the file does not exist
        ' yet.
        If ApplicationNameLBL.Text = "DordaFen" Then

            ' Get the current application directory
            Dim currentDirectory As String = My.Application.Info.DirectoryPath

            ' Check if the file exists in the current directory
            Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

            If IO.File.Exists(fileNameInCurrentDir) Then

                Dim appStartupPath As String = My.Application.Info.DirectoryPath
                ' The path is joined with a literal backslash rather than Path.Combine; it names
                ' the same file Button2_Click downloads into.
                Dim appPath As String = appStartupPath & "\DordaFen_ERP.zip"
                ' GetFileInfo does not require the file to exist, and a new FileInfo is made on
                ' each tick, so Exists and Length reflect the disk at this tick and Length grows
                ' as WebClient writes.
                Dim fileInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(appPath)
                If fileInfo.Exists Then
                    ' The label shows a fixed figure followed by the current byte count; for a
                    ' partial file of 1,500,000 bytes it reads "40000000    Of   1500000".
                    Label1.Text = "40000000" & "    Of   " & fileInfo.Length
                End If
                ' fileInfo.Length displays Size in Bytes

            Else

                ' Marker absent: watches the zip in the PathTxt folder, read fresh on every tick.
                Dim selectedPath As String = PathTxt.Text
                Dim appPath As String = selectedPath & "\DordaFen_ERP.zip"
                Dim fileInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(appPath)
                If fileInfo.Exists Then
                    Label1.Text = "40000000" & "    Of   " & fileInfo.Length
                End If
                ' fileInfo.Length displays Size in Bytes

            End If
        End If

        If ApplicationNameLBL.Text = "ChequePulse" Then

            ' Get the current application directory
            Dim currentDirectory As String = My.Application.Info.DirectoryPath

            ' Check if the file exists in the current directory
            Dim fileNameInCurrentDir As String = Path.Combine(currentDirectory, "AppName.dll")

            If IO.File.Exists(fileNameInCurrentDir) Then

                Dim appStartupPath As String = My.Application.Info.DirectoryPath
                Dim appPath As String = appStartupPath & "\ChequePulse.zip"
                Dim fileInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(appPath)
                If fileInfo.Exists Then
                    ' Same display for the single-executable package, with its own fixed figure
                    ' before the byte count.
                    Label1.Text = "30000000" & "    Of   " & fileInfo.Length
                End If
                ' fileInfo.Length displays Size in Bytes

            Else

                Dim selectedPath As String = PathTxt.Text
                Dim appPath As String = selectedPath & "\ChequePulse.zip"
                Dim fileInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(appPath)
                If fileInfo.Exists Then
                    Label1.Text = "30000000" & "    Of   " & fileInfo.Length
                End If
                ' fileInfo.Length displays Size in Bytes

            End If
        End If

    End Sub
    ''' <summary>
    ''' Button1 is disabled while a download runs, so this close can only happen while the form is
    ''' idle.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'quitting
        Me.Close()
    End Sub
    ' File Select
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Using disposes the dialog once it is closed. Only an OK result changes PathTxt, and the
        ' new folder is what every marker-absent branch reads at the moment it runs, including the
        ' completion handler if a download is in progress.
        Using FBD As FolderBrowserDialog = New FolderBrowserDialog
            FBD.Description = "Select Folder"
            FBD.ShowNewFolderButton = True
            If FBD.ShowDialog() = DialogResult.OK Then
                PathTxt.Text = FBD.SelectedPath
            End If
        End Using
    End Sub
End Class
