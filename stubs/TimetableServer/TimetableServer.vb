' Stand-in for the timetable server: serves the timetable list page, the timetables' PDFs and
' their change histories from a data folder, with HttpListener on this machine.
'
' data/periods.txt      one period a line, "value|period text"; the first is the current one.
' data/VALUE/list.txt   one timetable a line, "route|description|yyyy-MM-dd - yyyy-MM-dd|file".
' data/VALUE/FILE       the timetable's PDF; its write date is the list's "last changed" date.
' data/VALUE/NAME.html  the change history of FILE (NAME is FILE without extension), if any.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading

Public Module TimetableServer
    ''' <summary>Arguments: port (8080) and data folder (data beside the program).</summary>
    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), "8080")
        Dim dataDir = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Start(port, dataDir)
        Console.WriteLine("Timetable server stand-in on port " & port & ", data in " & dataDir)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Answers on every host name at port, also as an HTTP proxy.</summary>
    Public Function Start(port As String, dataDir As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Dim worker As New Thread(
            Sub()
                While listener.IsListening
                    Dim context As HttpListenerContext
                    Try
                        context = listener.GetContext()
                    Catch ex As Exception
                        Exit While
                    End Try
                    Try
                        Answer(context, dataDir)
                    Catch ex As Exception
                        Console.WriteLine(ex)
                    End Try
                    context.Response.Close()
                End While
            End Sub) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Answer(context As HttpListenerContext, dataDir As String)
        Dim request = context.Request
        Dim response = context.Response
        Dim body As Byte() = Nothing
        Dim parts = request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        If request.Url.AbsolutePath.EndsWith("/timetablelist_exporttoepi.jsp") Then
            response.ContentType = "text/html; charset=utf-8"
            body = Encoding.UTF8.GetBytes(ListPage(dataDir, request.QueryString("ttperiod"), "http://" & request.UserHostName))
        ElseIf parts.Length = 3 AndAlso parts(0) = "pdf" Then
            response.ContentType = "application/pdf"
            body = ReadData(dataDir, parts(1), parts(2))
        ElseIf request.Url.AbsolutePath = "/pages/showpage.jsp" Then
            response.ContentType = "text/html; charset=utf-8"
            body = ReadData(dataDir, request.QueryString("destination_cd"), request.QueryString("product_cd") & ".html")
        End If
        If body Is Nothing Then
            response.StatusCode = 404
        Else
            response.OutputStream.Write(body, 0, body.Length)
        End If
    End Sub

    Private Function ReadData(dataDir As String, period As String, name As String) As Byte()
        Dim file = Path.Combine(dataDir, Path.GetFileName(period), Path.GetFileName(name))
        Return If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
    End Function

    ''' <summary>
    ''' The list page as the real server writes it, with an unquoted align=left and a broken
    ''' &lt;/b&lt; end tag.
    ''' </summary>
    Private Function ListPage(dataDir As String, ttperiod As String, site As String) As String
        Dim periods = File.ReadAllLines(Path.Combine(dataDir, "periods.txt")).Where(Function(line) line.Contains("|")).Select(Function(line) line.Split("|"c)).ToArray
        Dim current = If(periods.FirstOrDefault(Function(p) p(0) = ttperiod), periods(0))(0)
        Dim page As New StringBuilder("<html><head><title>Tidtabeller</title></head><body>" & vbLf)
        page.Append("<form method=""get"" name=""ttperiodform"" action=""timetablelist_exporttoepi.jsp"">" & vbLf)
        For Each p In periods
            page.Append("<input type=""radio"" name=""ttperiod"" value=""" & p(0) & """" & If(p(0) = current, " checked=""checked""", "") & "/>" & p(1) & "<br>" & vbLf)
        Next
        page.Append("</form>" & vbLf & "<table class=""lineTimeTable"" cellspacing=""0"">" & vbLf)
        page.Append("<tr><th><b>Linje</b</th><th><b>Benämning</b</th><th><b>Period</b</th><th><b>Senast ändrad</b</th></tr>" & vbLf)
        For Each line In File.ReadAllLines(Path.Combine(dataDir, current, "list.txt")).Where(Function(l) l.Contains("|"))
            Dim row = line.Split("|"c)
            Dim pdf = Path.Combine(dataDir, current, row(3))
            Dim changed = File.GetLastWriteTime(pdf).ToString("yyyy-MM-dd")
            Dim name = Path.GetFileNameWithoutExtension(row(3))
            If File.Exists(Path.Combine(dataDir, current, name & ".html")) Then changed = "<a href=""javascript:viewInfo('" & current & "','RES','" & name & "');"">" & changed & "</a>"
            page.Append("<tr><td align=left><a href=""" & site & "/pdf/" & current & "/" & row(3) & """>" & row(0) & "</a></td><td align=left>" & row(1) & "</td><td>" & row(2) & "</td><td>" & changed & "</td></tr>" & vbLf)
        Next
        page.Append("</table>" & vbLf & "</body></html>" & vbLf)
        Return page.ToString
    End Function
End Module
