''' <summary>
''' These tests drive the main window through Harness: each one starts the program, clicks task
''' links or sets controls, and then checks which boxes are visible, what My.Settings holds, or what
''' a message or helper script recorded. ProgramTest gives each test a reset site and closes the
''' window afterwards. Restart saves and reloads settings, so any value that survives a restart must
''' already be in My.Settings before the window closes.
''' </summary>
Public Class WindowTests
    Inherits ProgramTest

    <Test>
    Public Sub StartReadsTheUpdateFileAndShowsItsVersion()
        window = Harness.StartProgram()
        Assert.That(window.Visible)
        Assert.That(window.lblTPPSyncVersion.Text, [Is].EqualTo("2613"))
        Assert.That(My.Settings.TPPSyncLocation, [Is].EqualTo("http://charts.example/tpp/2613/d-tpp_Metafile.xml"))
        Assert.That(My.Settings.AFDSyncLocation, [Is].EqualTo("http://charts.example/afd/2613/afd.xml"))
        Assert.That(My.Settings.AFDSyncVersion, [Is].EqualTo("2613"))
        Assert.That(My.Settings.LastTPPSyncVersion, [Is].EqualTo("2612"))
    End Sub

    <TestCase(False, TestName:="StartWithoutAnUpdateFileSaysSoAndCloses")>
    <TestCase(True, TestName:="StartWithAnUpdateFileLackingLastTPPSaysSoAndCloses")>
    Public Sub StartWithoutVersionInformationSaysSoAndCloses(ByVal updateFileThere As Boolean)
        If updateFileThere Then
            ' Dropping the LastTPP element leaves an update file with no last-TPP version, which
            ' must give the same error as having no file at all.
            Harness.EditSite(Harness.UpdateFile, Function(text) text.Replace("<LastTPP version=""2612"" />", ""))
        Else
            File.Delete(Path.Combine(Harness.Site, Harness.UpdateFile))
        End If
        window = Harness.StartProgram()
        ' The program shows its error and then closes, so the test waits until the window is
        ' disposed or hidden before checking the message.
        Harness.Pump(Function() window.IsDisposed OrElse Not window.Visible)
        Assert.That(Harness.MessageShown("Error: Cannot get current version information"))
    End Sub

    <Test>
    Public Sub EachTaskLinkShowsItsOwnBox()
        window = Harness.StartProgram()
        ' The boxes line up with the links by position, so the two arrays must stay in the same
        ' order. boxWelcome has no link and so should never be the box a link shows.
        Dim boxes As GroupBox() = {window.boxDBUpdate, window.boxSettings, window.boxDirectories, window.boxSync, window.boxCreate, window.boxWelcome}
        Dim links As LinkLabel() = {window.lblDatabase, window.lblSettings, window.lblDirectories, window.lblSync, window.lblCreate}
        For i As Integer = 0 To links.Length - 1
            Harness.ClickLink(links(i))
            ' Comparing against a one-item list requires exactly one visible box, and the link
            ' text names the failing link.
            Assert.That(boxes.Where(Function(b) b.Visible), [Is].EquivalentTo({boxes(i)}), links(i).Text)
        Next
    End Sub

    <Test>
    Public Sub ChosenVolumesAreThereAfterARestart()
        window = Harness.StartProgram()
        ChooseVolumes(window.chkSW, window.chkNE)
        ' Checking the boxes updates My.Settings at once, and the unchosen SC volume stays false.
        Assert.That(My.Settings.SWSync AndAlso My.Settings.NESync AndAlso Not My.Settings.SCSync)
        Restart()
        Assert.That(window.chkSW.Checked AndAlso window.chkNE.Checked AndAlso Not window.chkSC.Checked)
    End Sub

    <Test>
    Public Sub TypedDirectoriesAreThereAfterARestart()
        window = Harness.StartProgram()
        Harness.ClickLink(window.lblDirectories)
        window.txtSyncDir.Text = "/tmp/charts"
        window.txtOutputDir.Text = "/tmp/groups"
        Assert.That(My.Settings.SyncDirectory, [Is].EqualTo("/tmp/charts"))
        Assert.That(My.Settings.AirportSyncDirectory, [Is].EqualTo("/tmp/groups"))
        Restart()
        Assert.That(window.txtSyncDir.Text, [Is].EqualTo("/tmp/charts"))
        Assert.That(window.txtOutputDir.Text, [Is].EqualTo("/tmp/groups"))
    End Sub

    <Test>
    Public Sub HomePageLinkHandsItsAddressToTheDesktopOpener()
        Dim opener As String = Path.Combine(Harness.Work, "bin")
        Directory.CreateDirectory(opener)
        ' The fake xdg-open writes its first argument into the file "opened", and it is put first
        ' on PATH so it is found before any real opener.
        File.WriteAllText(Path.Combine(opener, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & Path.Combine(Harness.Work, "opened") & vbLf)
        ' The script must be executable before the click, so the test waits for chmod to finish.
        Process.Start("chmod", "+x " & Path.Combine(opener, "xdg-open")).WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", opener & ":" & searchPath)
        Try
            window = Harness.StartProgram()
            Harness.ClickLink(window.lblHomePage)
            Harness.Pump(Function() File.Exists(Path.Combine(Harness.Work, "opened")), 10)
        Finally
            ' PATH is restored even if the start or click throws, so later tests do not pick up
            ' the fake opener.
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        Assert.That(File.ReadAllText(Path.Combine(Harness.Work, "opened")).Trim(), [Is].EqualTo("http://www.productsite.example"))
    End Sub

    <Test>
    Public Sub ClosingTheWindowClosesTheDatabase()
        window = Harness.StartProgram()
        Harness.CloseProgram(window)
        ' initConn throws on a connection that is still open, so a second start shows that it was closed.
        window = Harness.StartProgram()
        Assert.That(window.Visible)
    End Sub
End Class
