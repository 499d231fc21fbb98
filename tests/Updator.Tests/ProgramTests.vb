' The built Updator.exe run in a child process, as a user runs it, against the stand-in update
' server: an update ends the whole process.
Public Class ProgramTests
    Implements IClassFixture(Of UpdateServer), IDisposable
    ''' <summary>
    ''' One server is shared by every test in the class, so its Requests list grows across tests;
    ''' tests compare counts taken before they act.
    ''' </summary>
    Private ReadOnly _server As UpdateServer

    Public Sub New(server As UpdateServer)
        _server = server
    End Sub

    <Theory>
    <InlineData("^64 Bit$", "updfiles64", "64 bit")>
    <InlineData("^32 Bit .V590.$", "updfiles32", "32 bit")>
    Public Sub UpdateInTheAppFolderReplacesTheProgramsCopiesTheRestAndMakesShortcuts(choice As String, packages As String, bits As String)
        Dim folder = NewFolder("AppName.dll", "DordaFen_ERP.exe", "DordaFen_POS.exe")
        Dim home = NewFolder()
        Install(folder, _server.Address, "localhost")
        Dim program = Start(folder, home)
        Assert.Equal("", Xdo("search --onlyvisible --name ""^\.\.\.$"""))
        Click(choice)
        Click("^Update$")
        WaitWindow("^Update Complete$")
        Answer()
        ' A successful update ends the whole process, so exiting is part of what passes.
        Assert.True(program.WaitForExit(30000))
        AssertUpdated(folder, home, bits)
        ' python's http.server logs each request on stderr. The trailing space after the zip name
        ' pins the exact path, which is followed by the HTTP version.
        Assert.Contains(_server.Requests, Function(line) line.Contains("GET /downloads/erp/updates/" & packages & "/DordaFen_ERP.zip "))
    End Sub

    <Fact>
    Public Sub UpdateInAChosenFolderNeedsAppNameDllThere()
        Dim updator = NewFolder()
        Dim product = NewFolder("AppName.dll", "DordaFen_ERP.exe", "DordaFen_POS.exe")
        Dim home = NewFolder()
        Install(updator, _server.Address, "localhost")
        Dim asked = _server.Requests.Count
        Dim program = Start(updator, home)
        Click("^Update$")
        ' The updator's own folder has no AppName.dll, so the first Update only raises a message
        ' box. The unchanged request count shows nothing was downloaded.
        Answer()
        Assert.Equal(asked, _server.Requests.Count)
        ' The path box is found by its text, the default C:\DordaFen_ERP, where '.' matches the
        ' backslash; Ctrl+A and typing then replace that text.
        Click("^C:.DordaFen_ERP$")
        Xdo("key ctrl+a type " & product)
        Click("^Update$")
        WaitWindow("^Update Complete$")
        Answer()
        Assert.True(program.WaitForExit(30000))
        AssertUpdated(product, home, "64 bit")
        ' Nothing from the package may land beside the updator itself.
        Assert.False(File.Exists(Path.Combine(updator, "DordaFen_ERP.exe")))
    End Sub

    <Fact>
    Public Sub APingHostThatCannotBeLookedUpDownloadsNothingAndXStillCloses()
        Dim folder = NewFolder("AppName.dll", "DordaFen_ERP.exe", "DordaFen_POS.exe")
        ' The .invalid top level domain is reserved and never resolves, so the reachability check
        ' fails before any download.
        Install(folder, _server.Address, "updator-ping-host.invalid")
        Dim asked = _server.Requests.Count
        Dim program = Start(folder, NewFolder())
        Click("^Update$")
        WaitWindow("^Updator$")
        Answer()
        Assert.Equal(asked, _server.Requests.Count)
        Assert.False(File.Exists(Path.Combine(folder, "DordaFen_ERP.zip")))
        AssertOld(folder)
        Click("^X$")
        Assert.True(program.WaitForExit(10000))
    End Sub

    ' A DordaFen_POS.exe that cannot be replaced stands for one that is locked: made immutable.
    <Theory>
    <InlineData("package without DordaFen_POS.exe")>
    <InlineData("no package")>
    <InlineData("DordaFen_POS.exe cannot be replaced")>
    Public Sub AFailedUpdateKeepsTheOldFilesAndXStillCloses(failure As String)
        Dim folder = NewFolder("AppName.dll", "DordaFen_ERP.exe", "DordaFen_POS.exe")
        Dim pos = Path.Combine(folder, "DordaFen_POS.exe")
        ' No packages exist under /missing, so the download gets a not-found reply.
        Dim server = If(failure = "no package", _server.Address & "/missing", _server.Address)
        If failure.StartsWith("package") Then server = _server.WithoutPOS("broken")
        Install(folder, server, "localhost")
        ' chattr +i makes the file immutable, so replacing it fails. The Finally clears the flag
        ' again, or the folder could not be changed or removed afterwards.
        If failure.EndsWith("replaced") Then Process.Start("chattr", "+i " & pos).WaitForExit()
        Try
            Dim program = Start(folder, NewFolder())
            Click("^Update$")
            WaitWindow("^Update Error$")
            Answer()
            AssertOld(folder)
            ' A failed update must leave no UpdateTemp folder and no .old backups behind.
            Assert.False(Directory.Exists(Path.Combine(folder, "UpdateTemp")))
            Assert.Empty(Directory.GetFiles(folder, "*.old"))
            Click("^X$")
            Assert.True(program.WaitForExit(10000))
        Finally
            Process.Start("chattr", "-i " & pos).WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub ChequePulseVariantUpdatesChequePulse()
        Dim folder = NewFolder("AppName.dll", "ChequePulse.exe")
        Dim home = NewFolder()
        ' The test assembly's exe is installed in place of Updator.exe, because its Main starts
        ' Form1 as ChequePulse; Install copies it because its name starts with Updator.
        Install(folder, _server.Address, "localhost", "Updator.Tests.exe")
        Dim program = Start(folder, home, "Updator.Tests.exe")
        Click("^Update$")
        WaitWindow("^Update Complete$")
        Answer()
        Assert.True(program.WaitForExit(30000))
        Assert.Equal("placeholder ChequePulse.exe" & vbLf, File.ReadAllText(Path.Combine(folder, "ChequePulse.exe")))
        Assert.True(File.Exists(Path.Combine(folder, "Templates", "Cheque.tpl")))
        Assert.Contains("TargetPath=" & Path.Combine(folder, "ChequePulse.exe"), File.ReadAllLines(Path.Combine(home, "Desktop", "ChequePulse.lnk")))
        Assert.Contains(_server.Requests, Function(line) line.Contains("GET /downloads/cp/updates/ChequePulse.zip "))
    End Sub

    <Fact>
    Public Sub TheTitleBarDragsTheWindowAndXClosesTheProgram()
        Dim folder = NewFolder()
        Install(folder, _server.Address, "localhost")
        Dim program = Start(folder, NewFolder())
        Dim window = WaitWindow("^DordaFen Updatoer$")
        Dim before = Position(window)
        ' The press lands 20 pixels down inside the title bar. Two relative moves of (20,10) and
        ' (20,20) total (40,30), and the sleeps let each event be handled.
        Xdo("mousemove --window " & window & " 300 20 mousedown 1 sleep 0.3 mousemove_relative 20 10 sleep 0.3 mousemove_relative 20 20 sleep 0.3 mouseup 1")
        ' Waiting for any move first keeps the exact comparison from running before the window
        ' manager has applied it.
        WaitUntil(Function() Position(window) <> before)
        Assert.Equal(New Drawing.Point(before.X + 40, before.Y + 30), Position(window))
        Click("^X$")
        Assert.True(program.WaitForExit(10000))
    End Sub

    ' Ends what a test left running, a program that waits behind a failed update among them.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Started is module wide and is filled by Start. xUnit disposes each test's instance, so
        ' this ends that test's programs, and Clear keeps later tests from revisiting them.
        For Each program In Started
            If Not program.HasExited Then program.Kill()
            program.WaitForExit()
        Next
        Started.Clear()
    End Sub

    Private Shared Function Position(window As String) As Drawing.Point
        ' getwindowgeometry --shell prints KEY=value lines, and all of them are integers, so each
        ' parses with CInt; only X and Y are used.
        Dim values = Xdo("getwindowgeometry --shell " & window).Split(CChar(vbLf)).Select(Function(line) line.Split("="c)).ToDictionary(Function(pair) pair(0), Function(pair) CInt(pair(1)))
        Return New Drawing.Point(values("X"), values("Y"))
    End Function

    Private Shared Sub AssertOld(folder As String)
        ' "old <name>" is the content NewFolder wrote, so any replacement shows here.
        Assert.Equal("old DordaFen_ERP.exe", File.ReadAllText(Path.Combine(folder, "DordaFen_ERP.exe")))
        Assert.Equal("old DordaFen_POS.exe", File.ReadAllText(Path.Combine(folder, "DordaFen_POS.exe")))
    End Sub

    Private Shared Sub AssertUpdated(folder As String, home As String, bits As String)
        For Each name In {"DordaFen_ERP", "DordaFen_POS"}
            Dim target = Path.Combine(folder, name & ".exe")
            Assert.Equal("placeholder " & name & ".exe, " & bits & " package" & vbLf, File.ReadAllText(target))
            ' The expected lines follow WshShortcut.Save's order. For DordaFen_ERP the description
            ' becomes "Shortcut to DordaFen ERP", and the icon is the target with index 0.
            Assert.Equal({"[Shortcut]", "TargetPath=" & target, "WorkingDirectory=" & folder, "WindowStyle=1",
                          "Description=Shortcut to " & name.Replace("_", " "), "IconLocation=" & target & ",0"},
                         File.ReadAllLines(Path.Combine(home, "Desktop", name & ".lnk")))
        Next
        Assert.Equal("placeholder settings, " & bits & " package" & vbLf, File.ReadAllText(Path.Combine(folder, "Settings.ini")))
        Assert.True(File.Exists(Path.Combine(folder, "Reports", "Sales.rpt")))
        ' The temporary extraction folder must be gone after a successful update as well.
        Assert.False(Directory.Exists(Path.Combine(folder, "UpdateTemp")))
    End Sub
End Class
