''' <summary>Each test starts from a fresh site, database and settings, and closes its window.</summary>
Public MustInherit Class ProgramTest
    Protected window As Form1

    <SetUp>
    Public Sub StartFresh()
        Harness.Reset()
    End Sub

    <TearDown>
    Public Sub CloseWindow()
        If window IsNot Nothing Then
            Harness.WaitIdle(window)
            Harness.CloseProgram(window)
        End If
    End Sub

    ''' <summary>Closes the window and opens it again, with the settings saved as at exit.</summary>
    Protected Sub Restart()
        Harness.CloseProgram(window)
        My.MySettings.Default.Save()
        My.MySettings.Default.Reload()
        window = Harness.StartProgram()
    End Sub

    Protected Sub ChooseVolumes(ByVal ParamArray boxes As CheckBox())
        Harness.ClickLink(window.lblSettings)
        For Each box As CheckBox In boxes
            box.Checked = True
        Next
    End Sub
End Class
