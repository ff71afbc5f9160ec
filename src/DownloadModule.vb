' Downloads timetable files listed on a web page, lets the user pick a timetable period and a
' local folder, fetches the files that changed on the server, and merges them into one PDF through
' the Ghostscript DLL. Initialize must run first: it reads the per-period folder list, loads the
' DLL and may override BaseUrl. DownloadTimetableList then fetches and scrapes the page into
' Timetables. RefreshAll and Refresh download entries whose server date is newer than the local
' file, and BuildCompletePDF joins what is on disk. The chosen period (currentttp among ttperiods)
' is shared state: it picks both the query sent to the server and the folder LocalDir returns.
Imports System.Net
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.XPath
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Configuration
Imports System.Security.Permissions
Imports System.Runtime.ConstrainedExecution

Imports IXVALINLib
Imports IXVALINLib.IO
Imports IXVALINLib.Services
Imports IXVALINLib.Services.gsdll
Imports IXVALINLib.Extensions
Imports IXVALINLib.IXVALINGeneric
Imports IXVALINLib.IXVALINGeneric.XmlSupport
Imports ra = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables.logdata_auto.record_area.record_areaRowType
Imports ccl = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables.logdata_auto.commoncontainer_links.commoncontainer_linksRowType
Imports commoncontainer = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables.logdata_auto.commoncontainer.commoncontainerRowType
Imports logdata = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables.logdatacontainer.logdataRowType
Imports metadisplay = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables.logdata.logdata_meta.ROW_AREA.ITEM_AREA.meta_displaycontainer_area.meta_displaycontainerRowType
Imports IXVALIN.Services
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Runtime.Remoting.Messaging
Imports System.IO
Imports IXVALINLib.IXVALINGeneric.MessageBoxSupport

Imports ttperiodforminput = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables_ttperiod.logdata_auto.record_area.record_areaRowType
Imports ttperiodfirstinput = IXVALIN.Resplus_Tagtider.records_tagtidstabeller_timetables_ttperiodfirst.logdata_auto.record_area.record_areaRowType
Imports System.Reflection.Assembly
Imports Microsoft.Win32
Imports IXVALINLib.Annotations

Public Class DownloadModule
    Public Const waitMsg As String = "Vänta..."
    ''' <summary>
    ''' Filled once from the period form on the page, then left set, so later list downloads skip
    ''' the period dialog and reuse currentttp.
    ''' </summary>
    Public Shared Property ttperiods As ttperiodforminput()
    Public Shared Property currentttp As ttperiodforminput
    ''' <summary>
    ''' One folder per period, split from the LocalDir setting on ";" and indexed by the period's
    ''' position in ttperiods.
    ''' </summary>
    Public Shared Property LocalDirs As String()
    ''' <summary>
    ''' Describes one row of the scraped list; its local paths and dates follow whatever LocalDir
    ''' points to at the moment they are read.
    ''' </summary>
    Public Class TimetableMetaData
        Public Property routenumber As String
        Public Property description As String
        Public Property downloadurl As Uri
        Public Property filename As String
        Public Property periodbounds As Date()
        Public Property serverdate As Date
        Public Property revision_history As Uri

        ''' <summary>
        ''' Depends on the shared LocalDir, so switching the period switches which file this entry
        ''' refers to.
        ''' </summary>
        Public ReadOnly Property localpath As String
            Get
                If String.IsNullOrEmpty(_filename) Then Return Nothing
                Return Path.Combine(LocalDir, _filename)
            End Get
        End Property

        ''' <summary>
        ''' The revision history page is stored beside the timetable under the same name with an
        ''' .html extension.
        ''' </summary>
        Public ReadOnly Property localhistorypath As String
            Get
                If String.IsNullOrEmpty(_filename) Then Return Nothing
                Return Path.Combine(LocalDir, Path.ChangeExtension(_filename, ".html"))
            End Get
        End Property

        ''' <summary>
        ''' With no file name this yields Date.MinValue. For a missing file GetLastWriteTime returns
        ''' a fixed very early date instead of throwing, so an entry never downloaded counts as
        ''' older than any parsed server date.
        ''' </summary>
        Public ReadOnly Property localdate As Date
            Get
                If String.IsNullOrEmpty(_filename) Then Return Nothing
                Return File.GetLastWriteTime(localpath)
            End Get
        End Property

        ''' <summary>
        ''' True when the server date is later than the local file's write time, so a file written
        ''' after the server date is considered current.
        ''' </summary>
        Public ReadOnly Property needsupdate As Boolean
            Get
                Return _serverdate > localdate
            End Get
        End Property

        Public ReadOnly Property period As String
            Get
                If _periodbounds Is Nothing OrElse _periodbounds.Length = 0 Then Return Nothing
                ' Formats the two bounds as "start - end" in the current culture's short date
                ' form.
                Return _periodbounds(0).ToShortDateString & " - " & _periodbounds(1).ToShortDateString
            End Get
        End Property
    End Class
    Public Shared GSInstance As GSInstance
    Public Shared BaseUrl As String = "http://tidtabell.resplus.se/pages/org/RES/pages/timetablelist_exporttoepi.jsp?prodtype1=&ttperiod="
    ''' <summary>
    ''' One shared client serves every list, file and history download, so these calls must run one
    ''' at a time.
    ''' </summary>
    Private Shared ReadOnly WebClient As New WebClient()
    Private Shared ReadOnly TimetablesInnerlist As New List(Of TimetableMetaData)
    ''' <summary>
    ''' Read-only view for data binding; entries are replaced only through TimetablesInnerlist.
    ''' </summary>
    Public Shared ReadOnly Timetables As New BindingList(Of TimetableMetaData)(TimetablesInnerlist) With
        {.AllowEdit = False, .AllowNew = False, .AllowRemove = False, .RaiseListChangedEvents = True}

    Public Shared Sub Initialize()
        Try
            ' Empty entries are kept (StringSplitOptions.None), so each folder stays at the index
            ' of its period.
            LocalDirs = My.Settings.LocalDir.Split({";"}, StringSplitOptions.None)

            ' The DLL path is taken from the GSDLLPath app setting, then from the registry, then
            ' from gnugs\bin\gsdll32.dll beside the executing assembly.
            Dim gsdllPath = If(Not String.IsNullOrEmpty(ConfigurationManager.AppSettings("GSDLLPath")), ConfigurationManager.AppSettings("GSDLLPath"), GetGSDLLPathFromRegistry())
            If String.IsNullOrEmpty(gsdllPath) Then gsdllPath = Path.Combine(Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "gnugs\bin"), "gsdll32.dll")
            Trace.WriteLine("Attempting to load " & gsdllPath)
            ' Loading the library here makes it available before GSInstance is created; if loading
            ' fails, GSInstance stays Nothing and Refresh skips its file check.
            If IXVALINLib.IO.NativeMethods.LoadLibrary(gsdllPath) <> IntPtr.Zero Then
                Trace.WriteLine("Successfully loaded " & gsdllPath)
                GSInstance = New GSInstance
            Else
                ' A Win32Exception built without arguments takes the last Win32 error, here the
                ' one left by LoadLibrary.
                Dim ex = (New Win32Exception)
                Trace.WriteLine("Win32 Error " & ex.NativeErrorCode & ": " & ex.Message)
            End If

            If Not String.IsNullOrEmpty(ConfigurationManager.AppSettings("BaseUrl")) Then BaseUrl = ConfigurationManager.AppSettings("BaseUrl")

        Catch ex As Exception
            ' Any failure during start-up is only reported, so later members can run with partly
            ' set state.
            MessageBox.Show(ex.GetBaseException.Message, ex.GetBaseException.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Shared ReadOnly Property AllLocalFiles As String()
        Get
            ' Timetables never downloaded, or removed after a failed download, are left out.
            Return Timetables.Select(Function(timetable) timetable.localpath).Where(Function(localpath) File.Exists(localpath)).ToArray()
        End Get
    End Property

    Public Shared Property LocalDir As String
        Get
            ' With no period chosen the last configured folder is used; otherwise the index of
            ' currentttp in ttperiods. A negative index becomes 0, and an index past the end
            ' yields Nothing. Example: setting "C:\a;C:\b" with the third of three periods chosen
            ' gives index 2 and returns Nothing.
            Dim periodindex As Integer
            If _ttperiods Is Nothing OrElse _currentttp Is Nothing Then
                periodindex = _LocalDirs.Length - 1
            Else
                periodindex = Array.IndexOf(_ttperiods, _currentttp)
            End If
            If periodindex < 0 Then periodindex = 0
            If _LocalDirs Is Nothing OrElse _LocalDirs.Length <= periodindex Then Return Nothing
            Return _LocalDirs(periodindex)
        End Get
        Set(value As String)
            Dim periodindex As Integer
            If _ttperiods Is Nothing OrElse _currentttp Is Nothing Then
                periodindex = _LocalDirs.Length - 1
            Else
                periodindex = Array.IndexOf(_ttperiods, _currentttp)
            End If
            If periodindex < 0 Then periodindex = 0
            ' Grows the array so the index exists; slots added by the resize stay Nothing. In the
            ' example above the array becomes three long and C:\a and C:\b keep their places.
            If _LocalDirs Is Nothing OrElse _LocalDirs.Length <= periodindex Then Array.Resize(LocalDirs, periodindex + 1)
            LocalDirs(periodindex) = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the user pick the folder for the current period on owner's UI thread, and keeps it in
    ''' the LocalDir setting. Returns False when the dialog is cancelled.
    ''' </summary>
    Public Shared Function SelectLocalDir(owner As Control) As Boolean
        ' Invoke returns an Object, which is converted back to the Boolean the lambda produced.
        Return owner.Invoke(
            Function()
                Using dialog As New FolderBrowserDialog With {.SelectedPath = LocalDir, .Description = "Välj mapp för tidtabellerna"}
                    If dialog.ShowDialog(owner) <> DialogResult.OK Then Return False
                    LocalDir = dialog.SelectedPath
                End Using
                ' Writing the joined list back keeps the setting in the same ";"-separated form
                ' Initialize splits.
                My.Settings.LocalDir = String.Join(";", LocalDirs)
                Return True
            End Function)
    End Function

    Public Shared ReadOnly Property UpdatedTimetables As IEnumerable(Of TimetableMetaData)
        Get
            ' Evaluated lazily, so each enumeration compares against the files on disk as they are
            ' at that moment.
            Return Timetables.Where(Function(row) row.needsupdate)
        End Get
    End Property

    ''' <summary>
    ''' All members are shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
        'prevents construction
    End Sub

    Public Shared Function ParseTimetableDate(formatted As String) As Date
        Dim retval As Date
        ' Only the exact yyyy-MM-dd form is accepted, with invariant culture and surrounding white
        ' space allowed. Anything else yields Date.MinValue, which callers test with "<> Nothing".
        If Date.TryParseExact(formatted, "yyyy-MM-dd", DateTimeFormatInfo.InvariantInfo, DateTimeStyles.AllowWhiteSpaces, retval) Then Return retval
        Return Nothing
    End Function

    Private Shared Function FetchTimetableListHtml() As String
        ' Without a chosen period the query value is empty. The two replacements repair markup on
        ' the page so that XmlReader can later parse the table.
        Return WebClient.DownloadString(BaseUrl & currentttp?.value).Replace(" align=left", " align=""left""").Replace("</b<", "</b><")
    End Function

    Public Shared Function DownloadTimetableList(AsyncMessageBox As AsyncMessageBox) As Boolean
        Dim tableraw As String

        ' The first pass fetches the page without a period. If the page offers a period form and
        ' no periods are known yet, the user picks one and the loop fetches again with that
        ' period; otherwise the loop ends after one fetch.
        Do
            AsyncMessageBox.SetProgressMessage("Listan över tidtabeller laddas ner...")

            tableraw = FetchTimetableListHtml()

            Dim start As Integer = tableraw.IndexOf("<form method=""get"" name=""ttperiodform""")
            If ttperiods IsNot Nothing OrElse start < 0 Then Exit Do

            Dim formstart As Integer = tableraw.IndexOf(">", start) + 1
            Dim formend As Integer = tableraw.IndexOf("</form>", formstart)
            Dim formsection = tableraw.Substring(formstart, formend - formstart)

            ' The form is split on "<br>" and only lines containing an input tag are kept. Each
            ' line has "/>" changed to ">" and "</input>" appended, so it becomes one closed XML
            ' element that can be deserialized into a ttperiodforminput.
            ttperiods = formsection.Split({"<br>"}, StringSplitOptions.RemoveEmptyEntries).Where(Function(line) line.Contains("<input ")).Select(Function(line) line.Replace("/>", ">") & "</input>").Select(Function(line) CreateObjectFromXmlString(Of ttperiodforminput)(line)).ToArray
            AsyncMessageBox.SetProgressMessage("")
            AsyncMessageBox.Invoke(
                Sub()
                    Using pForm As New Form With {.StartPosition = FormStartPosition.CenterParent, .Text = "Välj tidtabellsperiod", .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False, .Width = 400, .Height = 250, .ShowInTaskbar = True}
                        ' There is one row per period, plus one for the label and one for the
                        ' button, each taking an equal percentage of the height.
                        Dim panel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = ttperiods.Count + 2}
                        For i = 0 To panel.RowCount - 1
                            panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F / panel.RowCount))
                        Next
                        pForm.Controls.Add(panel)
                        Dim bFont As New Font("Tahoma", 10, FontStyle.Bold)
                        ' The bold font is shared by every control and disposed together with the
                        ' form.
                        AddHandler pForm.Disposed, Sub() bFont.Dispose()
                        Dim label = New Label With {.Text = "Det finns tidtabeller för innevarande och kommande tidtabellsperioder. Välj vilken period du vill hämta tidtabeller för:", .Font = bFont, .Dock = DockStyle.Fill}
                        panel.Controls.Add(label)
                        For Each ttp In ttperiods
                            ' A period arrives preselected when its input carried a checked
                            ' attribute.
                            Dim radio = New RadioButton With {.Text = ttp.period, .Font = bFont, .Checked = ttp.checked IsNot Nothing, .Dock = DockStyle.Fill, .Tag = ttp}
                            panel.Controls.Add(radio)
                        Next
                        Dim button = New Button With {.Text = "Fortsätt", .Font = bFont, .Dock = DockStyle.Fill}
                        pForm.AcceptButton = button
                        AddHandler button.Click, Sub() pForm.Close()
                        panel.Controls.Add(button)
                        ' The control box is hidden, so the dialog closes only through the button
                        ' or Enter, which AcceptButton maps to it.
                        pForm.ShowDialog(AsyncMessageBox)
                        ' Single expects exactly one checked radio; all radios sit in one panel,
                        ' so checking one clears the others.
                        currentttp = panel.Controls.OfType(Of RadioButton).Where(Function(input) input.Checked).Select(Function(input) DirectCast(input.Tag, ttperiodforminput)).Single
                    End Using
                End Sub)
        Loop

        ' The folder for the chosen period must exist before the list is processed; cancelling the
        ' folder dialog ends the download with False.
        If String.IsNullOrEmpty(LocalDir) OrElse Not Directory.Exists(LocalDir) Then
            If Not SelectLocalDir(AsyncMessageBox) Then Return False
        End If

        AsyncMessageBox.SetProgressMessage("Listan över tidtabeller bearbetas...")

        Dim tablestart = tableraw.IndexOf("<table class=""lineTimeTable""")
        If tablestart < 0 Then
            AsyncMessageBox.Invoke(Of String, String, MessageBoxButtons, MessageBoxIcon, DialogResult)(AddressOf MessageBox.Show, "Det går inte att hitta någon lista över tidtabeller.", "Fel", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Dim tbl As table
        Dim tablereader As New StringReader(tableraw.Substring(tablestart))
        Try
            ' Read positions the reader on the table element, and ReadSubtree limits
            ' deserialization to that element, so markup after the closing table tag is not
            ' parsed.
            With System.Xml.XmlReader.Create(tablereader)
                .Read()
                tbl = XmlDeserialize(Of table)(.ReadSubtree)
                ' A table without rows is thrown into the catch below, which reports it the same
                ' way as unparsable markup.
                If tbl.tr Is Nothing Then Throw New Exception("Det går inte att hitta tidtabellslistan på sidan.")
            End With
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            AsyncMessageBox.Invoke(Of String, String, MessageBoxButtons, MessageBoxIcon, DialogResult)(AddressOf MessageBox.Show, "Listan över tidtabeller är inte formatterad på ett sätt som det här programmet kan tolka." & System.Environment.NewLine & System.Environment.NewLine & ex.GetBaseException.Message, ex.GetBaseException.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        TimetablesInnerlist.Clear()
        ' A row is kept only with exactly four cells, where the first has a link not ending in
        ' "_tag.pdf", the route number has no "-", and the third cell holds a " - " range. Cells
        ' are route and file link, description, validity period, and server date with the history
        ' link. The projection is deferred until AddRange.
        Dim parsedtimetables = tbl.tr.Where(Function(row) row.td IsNot Nothing).Select(Function(row) row.td).Where(Function(td) td.Length = 4 AndAlso td(0).linkurl IsNot Nothing AndAlso Not td(0).linkurl.EndsWith("_tag.pdf") AndAlso Not td(0).displaytext.Contains("-") AndAlso td(2).displaytext.Contains(" - ")).Select(
            Function(td)
                Dim retval = New TimetableMetaData
                retval.routenumber = td(0).displaytext
                retval.description = td(1).displaytext
                retval.downloadurl = New Uri(td(0).linkurl)
                retval.filename = Path.GetFileName(retval.downloadurl.LocalPath)
                ' A range in the form "yyyy-MM-dd - yyyy-MM-dd" gives two dates; parts that fail
                ' to parse are dropped, which leaves fewer than two bounds.
                retval.periodbounds = td(2).displaytext.Split({" - "}, StringSplitOptions.RemoveEmptyEntries).Select(Function(formatteddate) ParseTimetableDate(formatteddate)).Where(Function(parseddate) parseddate <> Nothing).ToArray
                retval.serverdate = ParseTimetableDate(td(3).displaytext)
                retval.revision_history = GetRevisionHistory(td(3).linkurl)
                Return retval
            End Function)
        ' Drops entries whose server date did not parse, whose period lacks two bounds, or whose
        ' period ended before today.
        Dim currenttimetables = parsedtimetables.Where(Function(timetable) timetable.serverdate <> Nothing AndAlso timetable.periodbounds.Length = 2 AndAlso timetable.periodbounds(1) >= Date.Now.Date)
        TimetablesInnerlist.AddRange(currenttimetables)
        Return True
    End Function

    Public Shared Function Refresh(AsyncMessageBox As AsyncMessageBox, update As TimetableMetaData) As DialogResult
        ' The loop repeats the whole download only when the user answers Retry.
        While True
            Try
                AsyncMessageBox.SetProgressMessage("Laddar ner " & update.filename & "...")
                WebClient.DownloadFile(update.downloadurl, update.localpath)
                DownloadRevisionHistory(update)

                AsyncMessageBox.SetProgressMessage("Kontrollerar " & update.filename & "...")
                ' Running the file through Ghostscript with its output sent to the nul device
                ' discards the result, so the conversion serves only to raise an exception for a
                ' damaged download.
                GSInstance?.ConvertToPDF({update.localpath}, "nul", Nothing)
                Return DialogResult.OK
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Dim retval = AsyncMessageBox.Invoke(Of String, String, MessageBoxButtons, MessageBoxIcon, DialogResult)(AddressOf MessageBox.Show, "Tabellen " & update.filename & " verkar inte blivit korrekt nedladdad. Försöka igen?" & System.Environment.NewLine & System.Environment.NewLine & "(" & ex.GetBaseException.Message & ")", ex.GetBaseException.GetType.ToString, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning)
                Try
                    ' The possibly partial file is removed so that it counts as needing an update
                    ' again; a failed delete is ignored.
                    File.Delete(update.localpath)
                Catch
                End Try
                If retval = DialogResult.Retry Then Continue While
                ' Abort or Ignore is handed back to the caller, which decides whether to stop or
                ' continue.
                Return retval
            End Try
        End While
    End Function

    Public Shared Sub RefreshAll(owner As IWin32Window, quiet As Boolean)
        Dim cnt = 0
        Directory.CreateDirectory(LocalDir)
        ' When nothing needs updating, this message appears even when quiet is set.
        If Not UpdatedTimetables.Any Then
            MessageBox.Show(owner, "Inga tidtabeller har ändrats sedan sista nedladdning.", "Inga ändringar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        IXVALINLib.IXVALINGeneric.MessageBoxSupport.DoWorkWithProgressMessage(owner, waitMsg,
            Function(AsyncMessageBox)
                For Each update In UpdatedTimetables
                    ' Only OK is counted. Abort ends the whole run, and Ignore moves on to the
                    ' next timetable.
                    Select Case Refresh(AsyncMessageBox, update)
                        Case DialogResult.OK
                            cnt += 1
                        Case DialogResult.Abort
                            Return False
                        Case Else
                            Continue For
                    End Select
                Next
                Return True
            End Function)
        ' Reports the count accumulated inside the work lambda.
        If Not quiet Then MessageBox.Show(owner, cnt & " tidtabeller har laddats ner.", "Nedladdning", MessageBoxButtons.OK, MessageBoxIcon.Information)


    End Sub

    Public Shared Sub BuildCompletePDF(owner As IWin32Window, filename As String)
        DoWorkWithProgressMessage(owner, waitMsg,
            Function(AsyncMessageBox As AsyncMessageBox)
                AsyncMessageBox.SetProgressMessage("Skapar komplett PDF-fil med alla tidtabeller...")
                ' Merges every timetable file present in the current folder into one PDF, in list
                ' order.
                GSInstance.ConvertToPDF(AllLocalFiles, filename, Nothing)
                Return True
            End Function)
    End Sub

    Public Shared Sub Cleanup()
        ' Releases the Ghostscript instance; does nothing when the DLL never loaded.
        GSInstance?.Dispose()
    End Sub

    Public Shared Function GetGSDLLPathFromRegistry() As String
        Try
            ' Opened read-only; each subkey name is an installed version.
            Using swkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\GPL Ghostscript", False)
                ' Ordering is by version number, so "10.00" sorts after "9.50". A missing key throws
                ' and the method returns Nothing.
                Dim newestversion = swkey.GetSubKeyNames.OrderBy(Function(n) Val(n)).Last
                ' The GS_DLL value of the newest version's key holds the DLL path; a missing value
                ' throws and the method returns Nothing.
                Using key = swkey.OpenSubKey(newestversion)
                    Return key.GetValue("GS_DLL").ToString
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Nothing
    End Function

    Private Shared Function GetRevisionHistory(scriptCall As String) As Uri
        ' Only a link shaped as javascript:viewInfo(...); is accepted; anything else, including
        ' null, gives no history link.
        If scriptCall Is Nothing OrElse Not scriptCall.StartsWith("javascript:viewInfo(") OrElse Not scriptCall.EndsWith(");") Then Return Nothing
        Dim methodargs = scriptCall.Substring("javascript:viewInfo(".Length, scriptCall.IndexOf(");") - "javascript:viewInfo(".Length)
        ' The quoted arguments are split on commas and their quotes trimmed; a link without
        ' exactly three arguments is rejected.
        Dim args = methodargs.Split(","c).Select(Function(param) param.Trim("'"c)).ToArray
        If args.Length <> 3 Then Return Nothing
        Dim page_cd = args(0)
        ' The second argument is the resort code and the third the product code. Example:
        ' viewInfo('P','R','X') gives page_cd P, resort_cd R and product_cd X.
        Dim product_cd = args(2)
        Dim resort_cd = args(1)
        Return New Uri("http://tidtabell.resplus.se/pages/showpage.jsp?page_cd=RES.TIMETABLEPOPUP&destination_cd=" & page_cd & "&resort_cd=" & resort_cd & "&product_cd=" & product_cd)
    End Function

    Public Shared Sub DownloadRevisionHistory(update As TimetableMetaData)
        ' Timetables without a history link get no .html file, and an existing one is left as it
        ' is.
        If update.revision_history Is Nothing Then Return
        WebClient.DownloadFile(update.revision_history, update.localhistorypath)
    End Sub

End Class
