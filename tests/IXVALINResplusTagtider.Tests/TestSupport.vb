Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>
''' The timetable server stand-in on loopback, with data made anew for each test; the program's
''' start as Program.Main does it; and answers to the dialogs that the program opens.
''' </summary>
Public Module TestSupport
    Public ReadOnly WorkDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "tt-tests-" & Process.GetCurrentProcess.Id)
    Public ReadOnly DataDir As String = Path.Combine(WorkDir, "server")
    Public ReadOnly Period1 As String = Date.Today.AddDays(-3).ToString("yyyy-MM-dd") & " - " & Date.Today.AddDays(180).ToString("yyyy-MM-dd")
    Public Port As Integer
    ''' <summary>The title and text of each dialog that the last answered action opened.</summary>
    Public Seen As New List(Of String)

    ''' <summary>
    ''' Period P1 (current) lists timetable 1 (with a change history) and 7, and one row of each
    ''' kind that the program drops; P2 lists timetable 5.
    ''' </summary>
    Public Sub NewServerData()
        If Port = 0 Then
            Port = FreePort()
            TimetableServer.Start(Port.ToString, DataDir)
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Port)
        End If
        DownloadModule.Cleanup()
        DownloadModule.Initialize()
        If Directory.Exists(WorkDir) Then Directory.Delete(WorkDir, True)
        Directory.CreateDirectory(Path.Combine(DataDir, "P1"))
        Directory.CreateDirectory(Path.Combine(DataDir, "P2"))
        Dim period2 = Date.Today.AddDays(181).ToString("yyyy-MM-dd") & " - " & Date.Today.AddDays(365).ToString("yyyy-MM-dd")
        Dim ended = Date.Today.AddDays(-200).ToString("yyyy-MM-dd") & " - " & Date.Today.AddDays(-1).ToString("yyyy-MM-dd")
        File.WriteAllText(Path.Combine(DataDir, "periods.txt"), "P1|" & Period1 & vbLf & "P2|" & period2 & vbLf)
        File.WriteAllText(Path.Combine(DataDir, "P1", "list.txt"), String.Join(vbLf,
            "1|Stockholm C - Göteborg C|" & Period1 & "|1.pdf", "7|Stockholm C - Malmö C|" & Period1 & "|7.pdf",
            "1|Stockholm C - Göteborg C, tåg|" & Period1 & "|1_tag.pdf", "7-1|Stockholm C - Malmö C, del|" & Period1 & "|7.pdf",
            "3|Stockholm C - Uppsala C|" & ended & "|3.pdf"))
        File.WriteAllText(Path.Combine(DataDir, "P2", "list.txt"), "5|Luleå C - Boden C|" & period2 & "|5.pdf")
        File.WriteAllText(ServerFile("1.html"), "<html><body>Ändringshistorik</body></html>")
        For Each route In {1, 7, 3}
            WritePdf(ServerFile(route & ".pdf"), 200 + route)
        Next
        WritePdf(ServerFile("1_tag.pdf"), 300)
        WritePdf(Path.Combine(DataDir, "P2", "5.pdf"), 205)
    End Sub

    Public Function ServerFile(name As String) As String
        Return Path.Combine(DataDir, "P1", name)
    End Function

    Public Function NewFolder(name As String) As String
        Return Directory.CreateDirectory(Path.Combine(WorkDir, name)).FullName
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>A one-page PDF whose page is width points wide, so that pages can be told apart.</summary>
    Public Sub WritePdf(file As String, width As Integer)
        Dim objects = {"<</Type/Catalog/Pages 2 0 R>>", "<</Type/Pages/Kids[3 0 R]/Count 1>>", "<</Type/Page/Parent 2 0 R/MediaBox[0 0 " & width & " 400]>>"}
        Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i = 0 To objects.Length - 1
            offsets.Add(pdf.Length)
            pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = pdf.Length
        pdf.Append("xref" & vbLf & "0 4" & vbLf & "0000000000 65535 f " & vbLf)
        offsets.ForEach(Sub(offset) pdf.Append(offset.ToString("0000000000") & " 00000 n " & vbLf))
        pdf.Append("trailer" & vbLf & "<</Size 4/Root 1 0 R>>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        IO.File.WriteAllText(file, pdf.ToString)
    End Sub

    ''' <summary>
    ''' Starts MainForm as Program.Main does after Initialize, with no period chosen yet and
    ''' localDir as the folder of the first period, answering the dialogs that the start opens.
    ''' </summary>
    Public Function StartMainForm(localDir As String, ParamArray answers As Action(Of Form)()) As MainForm
        ttperiods = Nothing
        currentttp = Nothing
        LocalDirs = {localDir}
        Dim form As New MainForm
        Using New Answerer(answers)
            form.Show()
        End Using
        Return form
    End Function

    ''' <summary>The period dialog's answer: the current period, checked by default.</summary>
    Public ReadOnly CurrentPeriod As Action(Of Form) = Click("Fortsätt")

    Public Function Grid(form As Form) As DataGridView
        Return form.Controls.Find("DataGridView", True).Single
    End Function

    Public Function Routes(form As Form) As String
        Return String.Join(" ", Grid(form).Rows.Cast(Of DataGridViewRow).Select(Function(row) row.Cells(0).Value))
    End Function

    ''' <summary>The routes of the rows marked red.</summary>
    Public Function RedRoutes(form As Form) As String
        Return String.Join(" ", Grid(form).Rows.Cast(Of DataGridViewRow).Where(Function(row) row.DefaultCellStyle.BackColor = Color.IndianRed).Select(Function(row) row.Cells(0).Value))
    End Function

    ''' <summary>Clicks a button of form (by name), answering the dialogs that it opens.</summary>
    Public Sub ClickButton(form As Form, name As String, ParamArray answers As Action(Of Form)())
        Using New Answerer(answers)
            CType(form.Controls.Find(name, True).Single, Button).PerformClick()
        End Using
    End Sub

    ''' <summary>Double-clicks a cell of the grid, answering the dialogs that it opens.</summary>
    Public Sub DoubleClickCell(form As Form, row As Integer, column As Integer, ParamArray answers As Action(Of Form)())
        Dim dataGrid = Grid(form)
        dataGrid.CurrentCell = dataGrid.Rows(row).Cells(column)
        Using New Answerer(answers)
            GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dataGrid, {New DataGridViewCellEventArgs(column, row)})
        End Using
    End Sub

    ''' <summary>An answer that clicks the dialog's button with that text.</summary>
    Public Function Click(text As String) As Action(Of Form)
        Return Sub(dialog) Controls(dialog).OfType(Of Button).First(Function(button) button.Text = text).PerformClick()
    End Function

    ''' <summary>An answer to the folder dialog: picks folder, then OK.</summary>
    Public Function ChooseFolder(folder As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim tree As Object = Controls(dialog).OfType(Of TreeView).Single
                   tree.SelectedPath = folder
                   Click("OK")(dialog)
               End Sub
    End Function

    ''' <summary>An answer to the save dialog: types file in its empty file name box, then Save.</summary>
    Public Function SaveAs(file As String) As Action(Of Form)
        Return Sub(dialog)
                   Controls(dialog).OfType(Of ComboBox).First(Function(box) box.Text = "").Text = file
                   Click("Save")(dialog)
               End Sub
    End Function

    Private Function Controls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(Controls(child)))
    End Function

    ''' <summary>
    ''' Answers each modal dialog that opens on this thread with the next answer, from a timer, and
    ''' keeps each dialog's title and text in Seen. A dialog with no answer left is closed.
    ''' </summary>
    Public Class Answerer
        Implements IDisposable

        Private ReadOnly timer As New Timer With {.Interval = 50}
        Private ReadOnly answered As New HashSet(Of Form)

        Public Sub New(answers As Action(Of Form)())
            Dim pending As New Queue(Of Action(Of Form))(answers)
            Seen = New List(Of String)
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not TypeOf f Is IXVALINLib.IXVALINGeneric.AsyncMessageBox AndAlso Not answered.Contains(f))
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    answered.Add(dialog)
                    Dim message = dialog.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(dialog)
                    Seen.Add(dialog.Text & ": " & If(message, String.Join(" ", Controls(dialog).Select(Function(c) c.Text))))
                    If pending.Count > 0 Then pending.Dequeue()(dialog) Else dialog.Close()
                    timer.Start()
                End Sub
            timer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            timer.Dispose()
        End Sub
    End Class
End Module
