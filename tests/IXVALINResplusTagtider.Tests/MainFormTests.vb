Imports System.IO

Public Class MainFormTests
    <Fact>
    Public Sub ChangeFolderRecoloursTheRowsAndKeepsTheChoice()
        NewServerData()
        Dim first = NewFolder("first")
        Dim second = NewFolder("second")
        WritePdf(Path.Combine(second, "1.pdf"), 201)
        Using form = StartMainForm(first, CurrentPeriod)
            ' Cancel in the folder dialog keeps the current period's folder unchanged.
            ClickButton(form, "btnLocalFolder", Click("Cancel"))
            Assert.Equal(first, LocalDir)
            ClickButton(form, "btnLocalFolder", ChooseFolder(second))
            Assert.Equal(second, form.Controls.Find("tbLocalFolder", True).Single.Text)
            ' The second folder holds only 1.pdf, so only timetable 7 is marked red after the
            ' switch.
            Assert.Equal("7", RedRoutes(form))
            ' The next start reads the folder back from the LocalDir setting.
            DownloadModule.Cleanup()
            DownloadModule.Initialize()
            ' Exactly one folder, the second, is read back, not the first one that the form
            ' started with.
            Assert.Equal({second}, LocalDirs)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateListShowsWhatTheServerListsNow()
        NewServerData()
        Dim folder = NewFolder("local")
        WritePdf(Path.Combine(folder, "1.pdf"), 201)
        WritePdf(Path.Combine(folder, "7.pdf"), 207)
        Using form = StartMainForm(folder, CurrentPeriod)
            ' Both timetables are present locally, so no row starts red.
            Assert.Equal("", RedRoutes(form))
            File.WriteAllText(ServerFile("list.txt"), String.Join(vbLf, "1|Stockholm C - Göteborg C|" & Period1 & "|1.pdf",
                "42|Kiruna C - Narvik|" & Period1 & "|42.pdf", "99|Luleå C - Boden C|" & Period1 & "|99.pdf"))
            WritePdf(ServerFile("42.pdf"), 242)
            WritePdf(ServerFile("99.pdf"), 299)
            ' The new list has 1, 42 and 99; 1 becomes outdated by its later server date, and 42
            ' and 99 have no local copy, so all three rows turn red.
            File.SetLastWriteTime(ServerFile("1.pdf"), Date.Today.AddDays(1))
            ClickButton(form, "btnUpdateList")
            Assert.Equal("1 42 99", Routes(form))
            Assert.Equal("1 42 99", RedRoutes(form))
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheProgramAndClosesWithOK()
        NewServerData()
        Using form = StartMainForm(NewFolder("local"), CurrentPeriod)
            ClickButton(form, "btnAbout", Click("OK"))
            Assert.Contains("Resplus Tågtider Version 1.0.0.0 Copyright © IXVALIN", Seen.Single)
            ' OK closes and disposes the about box, so none is left among the open forms.
            Assert.Empty(Application.OpenForms.OfType(Of AboutBox))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheProgramReleasesGhostscriptAndKeepsTheSettings()
        NewServerData()
        Dim folder = NewFolder("closing")
        ' Cleanup and the cleared period state make the entry point start as on a fresh launch,
        ' which asks for a period and a folder.
        DownloadModule.Cleanup()
        ttperiods = Nothing
        currentttp = Nothing
        Using closer As New Timer With {.Interval = 100, .Enabled = True}
            ' The timer closes MainForm only once its title ends with the period, so the start has
            ' finished; closing ends Application.Run, and Main goes on to Cleanup and
            ' Settings.Save.
            AddHandler closer.Tick, Sub() Application.OpenForms.OfType(Of MainForm).FirstOrDefault(Function(form) form.Visible AndAlso form.Text.EndsWith(Period1))?.Close()
            Using New Answerer({CurrentPeriod, ChooseFolder(folder)})
                GetType(MainForm).Assembly.EntryPoint.Invoke(Nothing, Nothing)
            End Using
        End Using
        ' GSInstance.Dispose zeroes the private instance field, so a zero value here shows that
        ' Cleanup released Ghostscript.
        Assert.Equal(IntPtr.Zero, CType(GSInstance.GetType.GetField("instance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(GSInstance), IntPtr))
        Dim saved = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories)
        ' A user.config holding the chosen folder shows that My.Settings.Save ran after the window
        ' closed.
        Assert.Contains(saved, Function(file) IO.File.ReadAllText(file).Contains(folder))
    End Sub
End Class
