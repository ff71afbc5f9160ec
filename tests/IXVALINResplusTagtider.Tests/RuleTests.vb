Imports ttperiodforminput = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables_ttperiod.logdata_auto.record_area.record_areaRowType

Public Class RuleTests
    <Fact>
    Public Sub LocalDirIsTheFolderOfTheCurrentPeriod()
        Dim second As New ttperiodforminput
        ttperiods = {New ttperiodforminput, second}
        LocalDirs = {"a"}
        ' LocalDirs is indexed by currentttp's place in ttperiods, and no current period counts as
        ' the first place.
        currentttp = Nothing
        Assert.Equal("a", LocalDir)
        currentttp = second
        ' The second period has no entry in LocalDirs yet, so its folder is null.
        Assert.Null(LocalDir)
        ' Setting the folder of the second period grows LocalDirs to two entries.
        LocalDir = "b"
        Assert.Equal({"a", "b"}, LocalDirs)
        ' A period that is not in ttperiods falls back to the first entry.
        currentttp = New ttperiodforminput
        Assert.Equal("a", LocalDir)
    End Sub

    <Fact>
    Public Sub TimetableNeedsUpdateUntilACopyAsNewAsTheServersIsDownloaded()
        ttperiods = Nothing
        LocalDirs = {NewFolder("rules")}
        Dim timetable As New TimetableMetaData With {.filename = "1.pdf", .serverdate = Date.Today}
        Assert.True(timetable.needsupdate)
        ' A local copy written now is no older than today's server date, so no update is needed.
        WritePdf(timetable.localpath, 201)
        Assert.False(timetable.needsupdate)
        ' A server date one day ahead makes the copy outdated again.
        timetable.serverdate = Date.Today.AddDays(1)
        Assert.True(timetable.needsupdate)
    End Sub
End Class
