''' <summary>
''' Checks how Update Database turns the update file and the cycle metafile into Cities, Airports
''' and Charts rows, reading them back through Harness.Query. A first load stores every 2613 chart
''' with lastDownload 0, and a second click only reports that the database is current. A missing
''' metafile is reported, and no chart is stored. UpdateFromCycle2612 first loads a 2612 metafile
''' with every action cleared, then loads 2613 with LastTPP set to the given cycle. With 2612, the
''' D, A and C actions change the stored rows. With 2611, the load starts over and leaves no
''' 2612-only chart.
''' </summary>
Public Class DatabaseTests
    Inherits ProgramTest

    Private Sub UpdateDatabase()
        Harness.ClickLink(window.lblDatabase)
        window.btnUpdateDatabase.PerformClick()
        Harness.WaitIdle(window)
    End Sub

    <Test>
    Public Sub UpdateDatabaseLoadsTheMetafileOnce()
        window = Harness.StartProgram()
        UpdateDatabase()
        Assert.That(window.btnUpdateDatabase.Enabled)
        Assert.That(Harness.Query("SELECT CityName || '/' || State || '/' || Volume FROM Cities ORDER BY 1"), [Is].EqualTo({"ALBUQUERQUE/NM/SW-3", "AUSTIN/TX/SC-5", "DALLAS-FORT WORTH/TX/SC-2", "DENVER/CO/NC-1", "PHOENIX/AZ/SW-4", "SCOTTSDALE/AZ/SW-4"}))
        Assert.That(Harness.Query("SELECT AirportID || '/' || AirportName || '/' || AirportICAO || '/' || AlNum FROM Airports WHERE AirportID = 'PHX'"), [Is].EqualTo({"PHX/PHOENIX SKY HARBOR INTL/KPHX/1001"}))
        ' The D record of a chart that was never stored adds nothing.
        Assert.That(Harness.Query("SELECT COUNT(*) FROM Charts WHERE lastRev = '2613' AND lastDownload = '0' AND NOT removed"), [Is].EqualTo({"15"}))
        Assert.That(Harness.Query("SELECT CustomFileName FROM Charts WHERE uniqID = 'KPHX_101_1001_00322IL8.PDF'"), [Is].EqualTo({"AZ__PHX__ILS OR LOC RWY 08__[PHOENIX SKY HARBOR INTL].pdf"}))
        window.btnUpdateDatabase.PerformClick()
        Harness.Pump(Function() Harness.MessageShown("Database is already current"), 10)
    End Sub

    <Test>
    Public Sub AMetafileThatCannotBeDownloadedIsReported()
        File.Delete(Path.Combine(Harness.Site, Harness.Metafile))
        window = Harness.StartProgram()
        UpdateDatabase()
        Harness.Pump(Function() Harness.MessageShown("Version 2613 could not be downloaded"), 10)
        Assert.That(Harness.Query("SELECT COUNT(*) FROM Charts"), [Is].EqualTo({"0"}))
    End Sub

    ''' <summary>
    ''' Loads cycle 2612 (every record without an action) and then cycle 2613, whose update file
    ''' names lastCycle as the one before it.
    ''' </summary>
    Private Sub UpdateFromCycle2612(ByVal lastCycle As String)
        Directory.CreateDirectory(Path.Combine(Harness.Site, "charts.example/tpp/2612"))
        File.WriteAllText(Path.Combine(Harness.Site, "charts.example/tpp/2612/d-tpp_Metafile.xml"),
            Text.RegularExpressions.Regex.Replace(File.ReadAllText(Path.Combine(Harness.Site, Harness.Metafile)).Replace("cycle=""2613""", "cycle=""2612"""), "<useraction>.</useraction>", "<useraction></useraction>"))
        Dim currentUpdate As String = File.ReadAllText(Path.Combine(Harness.Site, Harness.UpdateFile))
        Harness.EditSite(Harness.UpdateFile, Function(text) text.Replace("2613", "2612").Replace("LastTPP version=""2612""", "LastTPP version=""2611"""))
        window = Harness.StartProgram()
        UpdateDatabase()
        File.WriteAllText(Path.Combine(Harness.Site, Harness.UpdateFile), currentUpdate.Replace("LastTPP version=""2612""", "LastTPP version=""" & lastCycle & """"))
        Restart()
        UpdateDatabase()
    End Sub

    <Test>
    Public Sub UpdateFromTheLastCycleAppliesTheChartActions()
        UpdateFromCycle2612("2612")
        Dim chart As Func(Of String, String) = Function(uniqID) String.Join(",", Harness.Query("SELECT lastRev || '/' || removed FROM Charts WHERE uniqID = '" & uniqID & "'"))
        Assert.That(chart("KABQ_110_1003_00006V26.PDF"), [Is].EqualTo("2612/1"), "D flags the chart removed")
        Assert.That(chart("KPHX_102_1001_00322R26.PDF"), [Is].EqualTo("2613/0"), "A reactivates the stored chart")
        Assert.That(Harness.Query("SELECT lastRev FROM Charts WHERE uniqID = 'KPHX_104_1001_00322BRUSR.PDF'"), [Is].EqualTo({"2613"}), "C stores the new revision")
        Assert.That(chart("KPHX_101_1001_00322IL8.PDF"), [Is].EqualTo("2613/0"))
    End Sub

    <Test>
    Public Sub UpdateFromAnOlderCycleEmptiesTheDatabaseFirst()
        UpdateFromCycle2612("2611")
        Assert.That(Harness.Query("SELECT COUNT(*) FROM Charts WHERE uniqID = 'KABQ_110_1003_00006V26.PDF'"), [Is].EqualTo({"0"}))
        Assert.That(Harness.Query("SELECT COUNT(*) FROM Charts WHERE lastRev = '2613'"), [Is].EqualTo({"15"}))
    End Sub
End Class
