Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Threading.Tasks

' Form1 made and shown in this process, as My.Application makes the main form. Updator.exe does
' not lie here beside AppName.dll, so the form works on the folder in its path box.
Public Class FormTests
    <Theory>
    <InlineData("DordaFen", "C:\DordaFen_ERP")>
    <InlineData("ChequePulse", "C:\ChequePulse")>
    Public Sub StartShowsTheWindowCentredWithThePathPanel(product As String, defaultFolder As String)
        ' A fresh form per product: ApplicationNameLBL is set before Show, since the folder shown
        ' in PathTxt and the choices made on load depend on the product name when the form first
        ' appears.
        Using form As New Updator.Form1()
            Control(form, "ApplicationNameLBL").Text = product
            form.Show()
            Assert.Equal("DordaFen Updatoer", form.Text)
            Assert.Equal("Updater", Control(form, "TittleHead").Text)
            Assert.Equal("V-13", Control(form, "Label4").Text)
            ' The two radio buttons must start out as each other's opposite, with the 64 bit one
            ' checked exactly when the operating system is 64 bit.
            Assert.Equal(Environment.Is64BitOperatingSystem, CType(Control(form, "RadioButton1"), RadioButton).Checked)
            Assert.Equal(Not Environment.Is64BitOperatingSystem, CType(Control(form, "RadioButton2"), RadioButton).Checked)
            Assert.True(Control(form, "Panel1").Visible)
            Assert.Equal(defaultFolder, Control(form, "PathTxt").Text)
            Dim screen = Windows.Forms.Screen.PrimaryScreen.WorkingArea
            ' Centring allows one pixel either way for the integer halving: a 1920 wide working
            ' area and a 651 wide form give (1920 - 651) \ 2 = 634, so a Left of 633, 634 or 635
            ' passes.
            Assert.InRange(form.Left - (screen.Width - form.Width) \ 2, -1, 1)
            Assert.InRange(form.Top - (screen.Height - form.Height) \ 2, -1, 1)
        End Using
    End Sub

    <Fact>
    Public Sub StartEndsARunningDordaFenPOS()
        ' Copying /bin/sleep under the name DordaFen_POS gives a harmless process with that name
        ' for the form to find and end.
        Dim pos = Path.Combine(NewFolder(), "DordaFen_POS")
        File.Copy("/bin/sleep", pos)
        ' The copy is marked executable so that Process.Start can run it.
        Process.Start("chmod", "+x " & pos).WaitForExit()
        Using running = Process.Start(pos, "60"), form As New Updator.Form1()
            form.Show()
            ' Sleep would otherwise run for 60 seconds, so exiting within 5 seconds shows that
            ' showing the form ended it.
            Assert.True(running.WaitForExit(5000))
        End Using
    End Sub

    <Fact>
    Public Sub BrowsePutsThePickedFolderIntoThePathBox()
        Using form As New Updator.Form1()
            form.Show()
            WhenDialogOpens(form,
                Sub(picker)
                    Dim tree = picker.Controls.OfType(Of TreeView)().Single()
                    ' Picks the first child of the first root node; the assertion below requires
                    ' that node to be the user's Personal folder.
                    tree.SelectedNode = tree.Nodes(0).Nodes(0)
                    picker.Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                End Sub)
            ' The handler is armed before the click, because the picker runs its own modal loop
            ' and only the timer can answer it from inside.
            CType(Control(form, "Button3"), Button).PerformClick()
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Control(form, "PathTxt").Text)
        End Using
    End Sub

    ' The package comes from this test's own server (App.config), which sends half of it in one
    ' chunk of 400000 bytes, waits until the form has shown the bytes so far, then breaks off: the
    ' package was not downloaded.
    <Fact>
    Public Sub DownloadShowsTheBytesSoFarAndACutOffDownloadIsNotUpdated()
        Dim folder = NewFolder("AppName.dll")
        ' The listener has to be up before the click so that the form's request finds it; it
        ' serves exactly one connection.
        Dim listener As New TcpListener(IPAddress.Loopback, 18931)
        listener.Start()
        Dim shown As New ManualResetEventSlim()
        Task.Run(
            Sub()
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    ' The request is read once and thrown away; the reply does not depend on it.
                    stream.Read(New Byte(4095) {}, 0, 4096)
                    ' The chunk header announces 61a80 hex (400000) bytes, but only 200000 follow,
                    ' so the body is never complete.
                    Dim head = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Transfer-Encoding: chunked" & vbCrLf & vbCrLf & "61a80" & vbCrLf)
                    stream.Write(head, 0, head.Length)
                    stream.Write(New Byte(199999) {}, 0, 200000)
                    ' Holding the connection open keeps the partial file on disk while the form's
                    ' label is checked; leaving the Using then closes the socket mid-chunk.
                    shown.Wait(30000)
                End Using
                listener.Stop()
            End Sub)
        Using form As New Updator.Form1()
            form.Show()
            Control(form, "PathTxt").Text = folder
            Dim message As String = Nothing
            ' The box is closed rather than answered, after its title and text are captured for
            ' the final assertion.
            WhenDialogOpens(form,
                Sub(box)
                    ' Mono's message box keeps its text in msgbox_text
                    message = box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                    box.Close()
                End Sub)
            CType(Control(form, "Button2"), Button).PerformClick()
            Dim package As New FileInfo(Path.Combine(folder, "DordaFen_ERP.zip"))
            Try
                WaitUntil(
                    Function()
                        package.Refresh()
                        ' Refresh is needed because FileInfo caches Exists and Length; the label
                        ' must end with the current length of the partly written file.
                        Return package.Exists AndAlso package.Length > 0 AndAlso Control(form, "Label1").Text = "40000000    Of   " & package.Length
                    End Function)
            Finally
                ' In Finally, so the server is released and the error box can appear even if the
                ' label wait timed out.
                shown.Set()
                ' This waits for the captured message so the assertion sees the text of the error
                ' box and not Nothing.
                WaitUntil(Function() message IsNot Nothing)
            End Try
            Assert.StartsWith("Update Error: Update file was not downloaded.", message)
        End Using
    End Sub
End Class
