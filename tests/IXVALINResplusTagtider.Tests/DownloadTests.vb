Imports System.IO

Public Class DownloadTests
    <Fact>
    Public Sub SyncAllDownloadsTheRedTimetables()
        NewServerData()
        Dim folder = NewFolder("local")
        Using form = StartMainForm(folder, CurrentPeriod)
            ' The program drops the 1_tag, 7-1 and ended rows, so the P1 list shows only 1 and 7
            ' and two files are fetched; timetable 1 also has a change history on the server,
            ' which lands as 1.html.
            ClickButton(form, "btnRefreshAll", Click("OK"))
            Assert.Equal("Nedladdning: 2 tidtabeller har laddats ner.", Seen.Single)
            Assert.Equal("", RedRoutes(form))
            Assert.True(File.Exists(Path.Combine(folder, "1.html")))
            ' Both local copies are now as new as the server's, so the second run downloads
            ' nothing and reports no changes.
            ClickButton(form, "btnRefreshAll", Click("OK"))
            Assert.Equal("Inga ändringar: Inga tidtabeller har ändrats sedan sista nedladdning.", Seen.Single)
        End Using
    End Sub

    <Fact>
    Public Sub BrokenDownloadIsRemovedAndAbortRetryIgnoreIsAsked()
        NewServerData()
        Dim folder = NewFolder("local")
        ' The server now answers HTML for both PDFs, so each download fails the check for a real
        ' PDF.
        File.WriteAllText(ServerFile("1.pdf"), "<html>Serverfel</html>")
        File.WriteAllText(ServerFile("7.pdf"), "<html>Serverfel</html>")
        Using form = StartMainForm(folder, CurrentPeriod)
            ' Abort at the first broken file ends the whole run, so only one question precedes the
            ' summary and nothing is counted.
            ClickButton(form, "btnRefreshAll", Click("Abort"), Click("OK"))
            Assert.Contains("Tabellen 1.pdf verkar inte blivit korrekt nedladdad.", Seen(0))
            Assert.Equal("Nedladdning: 0 tidtabeller har laddats ner.", Seen(1))
            ' Ignore skips each broken file in turn, so both rows stay red and the broken 1.pdf is
            ' not kept in the local folder.
            ClickButton(form, "btnRefreshAll", Click("Ignore"), Click("Ignore"), Click("OK"))
            Assert.Contains("Tabellen 7.pdf", Seen(1))
            Assert.Equal("1 7", RedRoutes(form))
            Assert.False(File.Exists(Path.Combine(folder, "1.pdf")))
            ' The answer writes a valid 1.pdf on the server before choosing Retry, so the retry
            ' succeeds while 7 is ignored again, giving a count of 1.
            ClickButton(form, "btnRefreshAll",
                Sub(question)
                    WritePdf(ServerFile("1.pdf"), 201)
                    Click("Retry")(question)
                End Sub, Click("Ignore"), Click("OK"))
            Assert.Equal("Nedladdning: 1 tidtabeller har laddats ner.", Seen(2))
            Assert.Equal("7", RedRoutes(form))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOffersTheDownloadThenOpensTheTimetable()
        NewServerData()
        Dim folder = NewFolder("local")
        Using form = StartMainForm(folder, CurrentPeriod)
            ' Row 1 is timetable 7, which has no local copy yet, so the double-click asks whether
            ' to download it, and No leaves the file absent.
            DoubleClickCell(form, 1, 0, Click("No"))
            Assert.StartsWith("Fil saknas: ", Seen.Single)
            Assert.False(File.Exists(Path.Combine(folder, "7.pdf")))
            DoubleClickCell(form, 1, 0, Click("Yes"), Click("OK"))
            Assert.True(File.Exists(Path.Combine(folder, "7.pdf")))
            Assert.Equal("1", RedRoutes(form))
            ' A server date one day ahead, after a list refresh, makes the local 7.pdf outdated,
            ' so the next double-click asks about a change instead of a missing file.
            File.SetLastWriteTime(ServerFile("7.pdf"), Date.Today.AddDays(1))
            ClickButton(form, "btnUpdateList")
            DoubleClickCell(form, 1, 0, Click("Yes"), Click("OK"))
            Assert.StartsWith("Ändring: ", Seen(0))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOnLastChangedShowsTheChangeHistory()
        NewServerData()
        Dim folder = NewFolder("local")
        WritePdf(Path.Combine(folder, "1.pdf"), 201)
        WritePdf(Path.Combine(folder, "7.pdf"), 207)
        Using form = StartMainForm(folder, CurrentPeriod)
            ' Column 3 is the last-changed date; timetable 1's history opens in a window that the
            ' answer closes, and a local 1.html copy is kept.
            DoubleClickCell(form, 0, 3, Sub(history) history.Close())
            Assert.StartsWith("Ändringshistorik för tabell 1:", Seen.Single)
            Assert.Contains("Ändringshistorik", File.ReadAllText(Path.Combine(folder, "1.html")))
            DoubleClickCell(form, 1, 3, Click("OK"))
            Assert.Equal("Fil saknas: Det finns ingen ändringshistorik för tidtabell 7.", Seen.Single)
        End Using
    End Sub

    <Fact>
    Public Sub CompletePdfHoldsEveryTimetableInTheGridsOrder()
        NewServerData()
        Dim folder = NewFolder("local")
        Using form = StartMainForm(folder, CurrentPeriod)
            ' With no Ghostscript instance the build stops with an install message; the instance
            ' is put back so that the rest of this test and later tests still have it.
            Dim ghostscript = GSInstance
            GSInstance = Nothing
            ClickButton(form, "btnBuildCompletePDF", Click("OK"))
            Assert.StartsWith("Fil saknas: Du måste installera GhostScript", Seen.Single)
            GSInstance = ghostscript

            ' Neither timetable is local yet, and Cancel at the question about missing ones writes
            ' no file.
            ClickButton(form, "btnBuildCompletePDF", SaveAs(Path.Combine(folder, "a.pdf")), Click("Cancel"))
            Assert.False(File.Exists(Path.Combine(folder, "a.pdf")))
            ' No merges the timetables that are there and leaves out the missing one.
            WritePdf(Path.Combine(folder, "7.pdf"), 207)
            ' Seen(2) is the message after the save dialog and the question, and it must not
            ' report a failure.
            ClickButton(form, "btnBuildCompletePDF", SaveAs(Path.Combine(folder, "b.pdf")), Click("No"), Click("OK"))
            Assert.DoesNotContain("Det gick inte att skapa PDF-filen: ", Seen(2))
            Assert.Contains("0 0 207 400", File.ReadAllText(Path.Combine(folder, "b.pdf")))
            ClickButton(form, "btnBuildCompletePDF", SaveAs(Path.Combine(folder, "c.pdf")), Click("Yes"), Click("OK"))
            Assert.Equal("", RedRoutes(form))
            Dim merged = File.ReadAllText(Path.Combine(folder, "c.pdf"))
            ' The 201-wide page must be found at index 1 or later and before the 207-wide page,
            ' which proves row order 1 then 7.
            Assert.InRange(merged.IndexOf("0 0 201 400"), 1, merged.IndexOf("0 0 207 400"))
        End Using
    End Sub
End Class
