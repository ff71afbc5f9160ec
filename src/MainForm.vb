' Shows a grid of timetable metadata bound to Timetables and lets the user download timetables,
' open their local PDFs or change histories, choose the local folder and combine everything into
' one PDF. Each action that changes the list or the local files ends in RefreshList, which runs
' any download behind a progress message, rebinds the grid, and recolors rows so that timetables
' whose needsupdate flag is set show in red. OnLoad must download the list before anything is
' bound; if that fails, the form disposes itself.
Imports System.IO
Imports IXVALINLib
Imports IXVALINLib.IXVALINGeneric

Public Class MainForm
    ''' <summary>
    ''' Returns False only when a requested list download fails. Exceptions are not caught here and
    ''' reach the caller, but the Finally block still runs.
    ''' </summary>
    Public Function RefreshList(downloadNewList As Boolean) As Boolean
        Try
            Dim res =
                DoWorkWithProgressMessage(Me, waitMsg,
                                          Function(AsyncMessageBox As AsyncMessageBox)
                                              ' With downloadNewList False, the work returns True
                                              ' at once, so the call only redraws the folder box,
                                              ' the row colors and the selection.
                                              If downloadNewList Then
                                                  If Not DownloadTimetableList(AsyncMessageBox) Then Return False
                                              End If

                                              Return True
                                          End Function)

            ' The new list was written behind the BindingList's back, so the grid is told here.
            If downloadNewList Then Timetables.ResetBindings()
            ' Colors are recomputed on every call because a download may have changed needsupdate
            ' on the bound items.
            UpdateDataGridViewColors()

            Return res
        Finally
            ' Runs even after a failed or thrown download, so the box always shows LocalDir, which
            ' SelectLocalDir may have just changed.
            tbLocalFolder.Text = LocalDir

            ' Clears the selection on the first row so that no timetable looks selected after a
            ' refresh.
            If DataGridView.RowCount > 0 Then DataGridView.Rows(0).Selected = False

        End Try
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Try
            ' A failed list download closes the form. Exit Sub skips the binding, which would
            ' otherwise show a stale or empty list.
            If Not RefreshList(True) Then Me.Dispose() : Exit Sub

            ' When currentttp is Nothing, the title stays as designed.
            If currentttp IsNot Nothing Then
                Me.Text = Me.Text & " " & currentttp.period
            End If

            ' Binding here fires DataBindingComplete on .NET, which applies the row colors; Mono
            ' raises none for it, so they are applied here as well.
            TimetableMetaDataBindingSource.DataSource = Timetables
            UpdateDataGridViewColors()

        Catch ex As Exception
            ' Any load failure is logged in full and shown with the innermost exception's message
            ' and type before the form is disposed.
            Trace.WriteLine(ex.ToString)
            MessageBox.Show(ex.GetBaseException.Message, ex.GetBaseException().GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Dispose()
        End Try
    End Sub

    Private Sub DataGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView.CellDoubleClick
        ' CurrentRow can be Nothing, for example when the grid has no rows.
        If DataGridView.CurrentRow Is Nothing Then Exit Sub

        Dim ttmd As TimetableMetaData = TryCast(DataGridView.CurrentRow.DataBoundItem, TimetableMetaData)
        If ttmd Is Nothing Then Exit Sub

        ' If the user declines the download, nothing else happens. After a download, the same ttmd
        ' object goes on to the update check below.
        If Not File.Exists(ttmd.localpath) Then
            If MessageBox.Show(Me, "Tidtabellen har inte laddats ner. Vill du ladda ner den nu?", "Fil saknas", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                DoWorkWithProgressMessage(Me, waitMsg,
                                          Function(AsyncMessageBox As AsyncMessageBox)
                                              DownloadModule.Refresh(AsyncMessageBox, ttmd)
                                              Return True
                                          End Function)
                RefreshList(False)
            Else
                Exit Sub
            End If
        End If

        ' Thanks to AndAlso, the question is asked only when needsupdate is True, which can also
        ' be the case right after the download above.
        If ttmd.needsupdate AndAlso MessageBox.Show(Me, "Tidtabellen har ändrats sedan du laddade ner den senast. Vill du ladda ner den uppdaterade nu?", "Ändring", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
            DoWorkWithProgressMessage(Me, waitMsg,
                                      Function(AsyncMessageBox As AsyncMessageBox)
                                          DownloadModule.Refresh(AsyncMessageBox, ttmd)
                                          Return True
                                      End Function)
            RefreshList(False)
        End If

        ' Double-clicking the "Senast ändrad" column shows the change history, and any other column
        ' opens the PDF.
        If e.ColumnIndex = ChangedateDataGridViewTextBoxColumn.Index Then
            ' A Nothing revision_history means the timetable has no history at all, so nothing is
            ' fetched.
            If ttmd.revision_history Is Nothing Then
                MessageBox.Show(Me, "Det finns ingen ändringshistorik för tidtabell " & ttmd.routenumber & ".", "Fil saknas", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The history is downloaded only when no local copy exists. An existing file is shown
            ' as it is.
            If Not File.Exists(ttmd.localhistorypath) Then
                DownloadRevisionHistory(ttmd)
            End If

            ' The stream belongs to the same Using block because the WebBrowser reads it while the
            ' dialog is open. Both are disposed only after ShowDialog returns.
            Using frm = New Form With {.Size = Me.Size, .Text = "Ändringshistorik för tabell " & ttmd.routenumber}, historyStream = File.OpenRead(ttmd.localhistorypath)
                Dim wb = New WebBrowser With {.Dock = DockStyle.Fill, .DocumentStream = historyStream, .ScriptErrorsSuppressed = True}
                frm.Controls.Add(wb)

                frm.ShowDialog(Me)
            End Using
        Else
            Try
                ' Opens the file with the program registered for it. A missing program or another
                ' failure is reported rather than thrown.
                Process.Start(ttmd.localpath)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                MessageBox.Show(Me, "PDF-filen går inte att öppna: " & ex.GetBaseException.Message, ex.GetBaseException().GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End If
    End Sub

    Private Sub btnLocalFolder_Click(sender As Object, e As EventArgs) Handles btnLocalFolder.Click
        ' When SelectLocalDir returns False, the list is left untouched. Otherwise the list is
        ' redisplayed against the new folder without downloading it again.
        If Not SelectLocalDir(Me) Then Exit Sub
        RefreshList(False)
    End Sub

    Private Sub btnUpdateList_Click(sender As Object, e As EventArgs) Handles btnUpdateList.Click
        RefreshList(True)
    End Sub

    Private Sub btnRefreshAll_Click(sender As Object, e As EventArgs) Handles btnRefreshAll.Click
        RefreshAll(Me, False)
        RefreshList(False)
    End Sub

    Private Sub btnBuildCompletePDF_Click(sender As Object, e As EventArgs) Handles btnBuildCompletePDF.Click
        ' A Nothing GSInstance means the PDF combiner is unavailable, so the user is told to
        ' install it and nothing else runs.
        If GSInstance Is Nothing Then
            MessageBox.Show(Me, "Du måste installera GhostScript (32-bitarsversionen) för att använda den här funktionen. GhostScript kan laddas ner från http://www.ghostscript.com/download/gsdnld.html", "Fil saknas", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim resPath As String
        Using frm As New SaveFileDialog With {.AddExtension = True,
                .AutoUpgradeEnabled = True,
                .CheckPathExists = True,
                .DefaultExt = "pdf",
                .Filter = "PDF (*.pdf)|*.pdf",
                .OverwritePrompt = True,
                .RestoreDirectory = True,
                .SupportMultiDottedExtensions = True,
                .ShowHelp = False,
                .ValidateNames = True,
                .InitialDirectory = LocalDir}
            If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            resPath = frm.FileName
        End Using

        ' Repaints the form at once so the area of the closed dialog is not left blank during the
        ' long work that follows.
        Me.Update()
        ' Yes downloads every change first, No builds from the local files as they are, and Cancel
        ' or closing the box aborts.
        If UpdatedTimetables.Any Then
            Select Case MessageBox.Show(Me, "En eller flera tidtabeller har ändrats sedan du laddade ner senast. Vill du ladda ner alla ändringar nu?", "Ändring", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information)
                Case Windows.Forms.DialogResult.Yes
                    RefreshAll(Me, True)
                    RefreshList(False)
                Case Windows.Forms.DialogResult.No
                Case Else
                    Exit Sub
            End Select
        End If


        Me.Update()
        Try
            ' A failed build stops here, so there is never an attempt to open a missing or partial
            ' file.
            BuildCompletePDF(Me, resPath)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MessageBox.Show(Me, "Det gick inte att skapa PDF-filen: " & ex.GetBaseException.Message, ex.GetBaseException().GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Try
            ' Opening is kept apart from building so that a failure to open still tells the user
            ' the file was created.
            Process.Start(resPath)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MessageBox.Show(Me, "PDF-filen skapades, men den går inte att öppna: " & ex.GetBaseException.Message, ex.GetBaseException().GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAbout_Click(sender As Object, e As EventArgs) Handles btnAbout.Click
        Using frm As New AboutBox()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub DataGridView_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DataGridView.DataBindingComplete
        UpdateDataGridViewColors()
    End Sub

    Private Sub UpdateDataGridViewColors()
        ' Rows not bound to TimetableMetaData are skipped.
        For Each dgvr In DataGridView.Rows.OfType(Of DataGridViewRow)
            Dim tt = TryCast(dgvr.DataBoundItem, TimetableMetaData)
            If tt Is Nothing Then Continue For

            If tt.needsupdate Then
                With dgvr.DefaultCellStyle
                    .ForeColor = Color.White
                    .BackColor = Color.IndianRed
                    .SelectionForeColor = Color.DarkGray
                    .SelectionBackColor = Color.DarkRed
                End With
            Else
                ' A clone is used because the branch above edits the row style in place. Sharing
                ' the grid's own style object would let that edit recolor the whole grid.
                dgvr.DefaultCellStyle = DataGridView.DefaultCellStyle.Clone()
            End If
        Next
    End Sub
End Class
