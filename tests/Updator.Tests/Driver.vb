Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs Updator as its users do: Form1 in this process, or the built Updator.exe in a child
' process on the same X display, driven with xdotool, against the stand-in update server.
Friend Module Driver
    Friend ReadOnly BuildFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Friend ReadOnly Started As New List(Of Process)

    Friend Function NewFolder(ParamArray oldFiles() As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "updator-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each name In oldFiles
            File.WriteAllText(Path.Combine(folder, name), "old " & name)
        Next
        Return folder
    End Function

    ' Puts the program into folder, its config pointed at server and pingHost as the README says.
    Friend Sub Install(folder As String, server As String, pingHost As String, Optional exe As String = "Updator.exe")
        For Each built In Directory.GetFiles(BuildFolder)
            Dim name = Path.GetFileName(built)
            If name.StartsWith("Updator") OrElse name.StartsWith("System.") OrElse name = "IWshRuntimeLibrary.dll" Then
                File.Copy(built, Path.Combine(folder, name))
            End If
        Next
        File.WriteAllText(Path.Combine(folder, exe & ".config"),
            File.ReadAllText(Path.Combine(BuildFolder, "Updator.exe.config")).Replace("https://updates.example", server).Replace("www.google.com", pingHost))
    End Sub

    ' Starts exe in folder with home as $HOME, and waits for its window.
    Friend Function Start(folder As String, home As String, Optional exe As String = "Updator.exe") As Process
        Directory.CreateDirectory(Path.Combine(home, "Desktop"))
        Dim info As New ProcessStartInfo("mono", exe) With {.WorkingDirectory = folder, .UseShellExecute = False}
        info.EnvironmentVariables("HOME") = home
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim program = Process.Start(info)
        Started.Add(program)
        WaitWindow("^DordaFen Updatoer$")
        Return program
    End Function

    Friend Function Xdo(args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using xdotool = Process.Start(info)
            Dim output = xdotool.StandardOutput.ReadToEnd()
            xdotool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ' Waits for a shown window whose title matches pattern and returns its id.
    Friend Function WaitWindow(pattern As String) As String
        Dim found = ""
        WaitUntil(
            Function()
                found = Xdo("search --onlyvisible --name """ & pattern & """")
                Return found <> ""
            End Function)
        Return found.Split(CChar(vbLf))(0)
    End Function

    Friend Sub Click(pattern As String)
        Xdo("mousemove --window " & WaitWindow(pattern) & " 5 5 click 1")
    End Sub

    ' Presses OK on the open message box and waits until it has closed.
    Friend Sub Answer()
        Click("^OK$")
        WaitUntil(Function() Xdo("search --onlyvisible --name ""^OK$""") = "")
    End Sub

    Friend Function Control(form As Form, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ' Waits until condition holds, handling this thread's window messages meanwhile.
    Friend Sub WaitUntil(condition As Func(Of Boolean))
        Dim deadline = DateTime.Now.AddSeconds(30)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ' Answers the next dialog that opens over form (a message box or the folder picker) from
    ' within its modal loop.
    Friend Sub WhenDialogOpens(form As Form, answer As Action(Of Form))
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form AndAlso f.Visible)
                If dialog IsNot Nothing Then
                    timer.Stop()
                    Try
                        answer(dialog)
                    Catch
                        dialog.Close() ' never left waiting: the test's own checks fail instead
                    End Try
                End If
            End Sub
        timer.Start()
    End Sub
End Module

' The stand-in update server as the README starts it: python3's http.server on 127.0.0.1, here
' serving a copy of stubs/update-server, to which a test may add packages under another base path.
Public Class UpdateServer
    Implements IDisposable
    Public ReadOnly Root As String = NewFolder()
    Public ReadOnly Address As String
    ' What the server printed: a line for each request.
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly _server As Process

    Public Sub New()
        Dim repo = BuildFolder
        While Not Directory.Exists(Path.Combine(repo, "stubs"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        End While
        FileIO.FileSystem.CopyDirectory(Path.Combine(repo, "stubs", "update-server"), Root)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Address = "http://127.0.0.1:" & port
        Dim info As New ProcessStartInfo("python3", "-m http.server " & port & " --bind 127.0.0.1 --directory " & Root) With
            {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        _server = Process.Start(info)
        AddHandler _server.ErrorDataReceived, Sub(sender, e) Requests.Add(e.Data)
        _server.BeginErrorReadLine()
        WaitUntil(Function() Listening(port))
    End Sub

    Private Shared Function Listening(port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ' Adds under base path name a copy of the 64 bit package without DordaFen_POS.exe.
    Public Function WithoutPOS(name As String) As String
        Dim package = Path.Combine(Root, name, "downloads/erp/updates/updfiles64/DordaFen_ERP.zip")
        Directory.CreateDirectory(Path.GetDirectoryName(package))
        File.Copy(Path.Combine(Root, "downloads/erp/updates/updfiles64/DordaFen_ERP.zip"), package)
        Using zip = ZipFile.Open(package, ZipArchiveMode.Update)
            zip.GetEntry("DordaFen_POS.exe").Delete()
        End Using
        Return Address & "/" & name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
    End Sub
End Class
