<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DataGridView = New System.Windows.Forms.DataGridView()
        Me.RoutenumberDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescriptionDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PeriodDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChangedateDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TimetableMetaDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tbLocalFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnLocalFolder = New System.Windows.Forms.Button()
        Me.btnUpdateList = New System.Windows.Forms.Button()
        Me.btnRefreshAll = New System.Windows.Forms.Button()
        Me.btnBuildCompletePDF = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnAbout = New System.Windows.Forms.Button()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimetableMetaDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView
        '
        Me.DataGridView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataGridView.AutoGenerateColumns = False
        Me.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.RoutenumberDataGridViewTextBoxColumn, Me.DescriptionDataGridViewTextBoxColumn, Me.PeriodDataGridViewTextBoxColumn, Me.ChangedateDataGridViewTextBoxColumn})
        Me.DataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DataGridView.DataSource = Me.TimetableMetaDataBindingSource
        Me.DataGridView.Location = New System.Drawing.Point(2, 75)
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.ReadOnly = True
        Me.DataGridView.RowHeadersVisible = False
        Me.DataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView.Size = New System.Drawing.Size(634, 457)
        Me.DataGridView.TabIndex = 6
        '
        'RoutenumberDataGridViewTextBoxColumn
        '
        Me.RoutenumberDataGridViewTextBoxColumn.DataPropertyName = "routenumber"
        Me.RoutenumberDataGridViewTextBoxColumn.HeaderText = "Linje"
        Me.RoutenumberDataGridViewTextBoxColumn.Name = "RoutenumberDataGridViewTextBoxColumn"
        Me.RoutenumberDataGridViewTextBoxColumn.ReadOnly = True
        Me.RoutenumberDataGridViewTextBoxColumn.Width = 54
        '
        'DescriptionDataGridViewTextBoxColumn
        '
        Me.DescriptionDataGridViewTextBoxColumn.DataPropertyName = "description"
        Me.DescriptionDataGridViewTextBoxColumn.HeaderText = "Benämning"
        Me.DescriptionDataGridViewTextBoxColumn.Name = "DescriptionDataGridViewTextBoxColumn"
        Me.DescriptionDataGridViewTextBoxColumn.ReadOnly = True
        Me.DescriptionDataGridViewTextBoxColumn.Width = 85
        '
        'PeriodDataGridViewTextBoxColumn
        '
        Me.PeriodDataGridViewTextBoxColumn.DataPropertyName = "period"
        Me.PeriodDataGridViewTextBoxColumn.HeaderText = "Period"
        Me.PeriodDataGridViewTextBoxColumn.Name = "PeriodDataGridViewTextBoxColumn"
        Me.PeriodDataGridViewTextBoxColumn.ReadOnly = True
        Me.PeriodDataGridViewTextBoxColumn.Width = 62
        '
        'ChangedateDataGridViewTextBoxColumn
        '
        Me.ChangedateDataGridViewTextBoxColumn.DataPropertyName = "serverdate"
        Me.ChangedateDataGridViewTextBoxColumn.HeaderText = "Senast ändrad"
        Me.ChangedateDataGridViewTextBoxColumn.Name = "ChangedateDataGridViewTextBoxColumn"
        Me.ChangedateDataGridViewTextBoxColumn.ReadOnly = True
        Me.ChangedateDataGridViewTextBoxColumn.Width = 101
        '
        'TimetableMetaDataBindingSource
        '
        Me.TimetableMetaDataBindingSource.DataSource = GetType(DownloadModule.TimetableMetaData)
        '
        'tbLocalFolder
        '
        Me.tbLocalFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbLocalFolder.Location = New System.Drawing.Point(84, 3)
        Me.tbLocalFolder.Name = "tbLocalFolder"
        Me.tbLocalFolder.ReadOnly = True
        Me.tbLocalFolder.Size = New System.Drawing.Size(491, 20)
        Me.tbLocalFolder.TabIndex = 0
        Me.tbLocalFolder.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Lokal mapp:"
        '
        'btnLocalFolder
        '
        Me.btnLocalFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLocalFolder.Location = New System.Drawing.Point(574, 3)
        Me.btnLocalFolder.Name = "btnLocalFolder"
        Me.btnLocalFolder.Size = New System.Drawing.Size(62, 20)
        Me.btnLocalFolder.TabIndex = 1
        Me.btnLocalFolder.Text = "Ändra"
        Me.btnLocalFolder.UseVisualStyleBackColor = True
        '
        'btnUpdateList
        '
        Me.btnUpdateList.Location = New System.Drawing.Point(2, 29)
        Me.btnUpdateList.Name = "btnUpdateList"
        Me.btnUpdateList.Size = New System.Drawing.Size(185, 24)
        Me.btnUpdateList.TabIndex = 2
        Me.btnUpdateList.Text = "Uppdatera tidtabellslistan"
        Me.btnUpdateList.UseVisualStyleBackColor = True
        '
        'btnRefreshAll
        '
        Me.btnRefreshAll.Location = New System.Drawing.Point(193, 29)
        Me.btnRefreshAll.Name = "btnRefreshAll"
        Me.btnRefreshAll.Size = New System.Drawing.Size(188, 24)
        Me.btnRefreshAll.TabIndex = 3
        Me.btnRefreshAll.Text = "Synkronisera alla tidtabeller"
        Me.btnRefreshAll.UseVisualStyleBackColor = True
        '
        'btnBuildCompletePDF
        '
        Me.btnBuildCompletePDF.Location = New System.Drawing.Point(387, 29)
        Me.btnBuildCompletePDF.Name = "btnBuildCompletePDF"
        Me.btnBuildCompletePDF.Size = New System.Drawing.Size(188, 24)
        Me.btnBuildCompletePDF.TabIndex = 4
        Me.btnBuildCompletePDF.Text = "Sammanställ komplett PDF-fil"
        Me.btnBuildCompletePDF.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(190, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Vitt = Du har senaste tidtabellen"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkRed
        Me.Label3.Location = New System.Drawing.Point(272, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(271, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Rött = Det finns uppdaterad tidtabell att hämta"
        '
        'btnAbout
        '
        Me.btnAbout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbout.Location = New System.Drawing.Point(574, 29)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(62, 24)
        Me.btnAbout.TabIndex = 5
        Me.btnAbout.Text = "Om"
        Me.btnAbout.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(639, 535)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnBuildCompletePDF)
        Me.Controls.Add(Me.btnRefreshAll)
        Me.Controls.Add(Me.btnUpdateList)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnLocalFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbLocalFolder)
        Me.Controls.Add(Me.DataGridView)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nedladdningsverktyg Resplus Tågtider"
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimetableMetaDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents DataGridView As System.Windows.Forms.DataGridView
    Private WithEvents TimetableMetaDataBindingSource As System.Windows.Forms.BindingSource
    Private WithEvents tbLocalFolder As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents btnLocalFolder As System.Windows.Forms.Button
    Private WithEvents btnUpdateList As System.Windows.Forms.Button
    Private WithEvents btnRefreshAll As System.Windows.Forms.Button
    Private WithEvents btnBuildCompletePDF As System.Windows.Forms.Button
    Private WithEvents RoutenumberDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents DescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents PeriodDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ChangedateDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents btnAbout As System.Windows.Forms.Button
End Class
