Imports System.IO
Imports System.Net

Public Class StartTests
    <Fact>
    Public Sub StartListsTheChosenPeriodsCurrentTimetables()
        NewServerData()
        Dim folder = NewFolder("local")
        WritePdf(Path.Combine(folder, "7.pdf"), 207)
        ' An empty local folder makes the start ask for a period first and then for a folder; the
        ' dropped rows leave 1 and 7, and only 1 is red because 7.pdf is already local.
        Using form = StartMainForm("", CurrentPeriod, ChooseFolder(folder))
            Assert.StartsWith("Välj tidtabellsperiod: ", Seen(0))
            Assert.Equal("1 7", Routes(form))
            Assert.Equal("1", RedRoutes(form))
            Assert.EndsWith(" " & Period1, form.Text)
            Assert.Equal(folder, form.Controls.Find("tbLocalFolder", True).Single.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartThatFailsClosesTheWindow()
        NewServerData()
        Dim folder = NewFolder("local")
        Dim listUrl = BaseUrl
        Try
            ' A page without the timetable table.
            BaseUrl = "http://tidtabell.resplus.se/pages/showpage.jsp?destination_cd=P1&product_cd=1&ttperiod="
            Assert.True(StartMainForm(folder, Click("OK")).IsDisposed)
            Assert.Equal("Fel: Det går inte att hitta någon lista över tidtabeller.", Seen.Single)
        Finally
            ' Later tests need the real list address back.
            BaseUrl = listUrl
        End Try

        ' The folder choice cancelled.
        Assert.True(StartMainForm("", CurrentPeriod, Click("Cancel")).IsDisposed)
        ' Two dialogs were seen: the period question and the cancelled folder dialog.
        Assert.Equal(2, Seen.Count)

        ' A server that can't be reached.
        Dim proxy = WebRequest.DefaultWebProxy
        Try
            ' No one listens on a freshly freed port, so the list request fails with a
            ' SocketException that is shown before the form closes.
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", FreePort())
            Assert.True(StartMainForm(folder, Click("OK")).IsDisposed)
            Assert.StartsWith("System.Net.Sockets.SocketException: ", Seen.Single)
        Finally
            ' Restores the proxy that routes requests to the test server for later tests.
            WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub
End Class
