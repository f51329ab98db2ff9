<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FileSearchForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.HomeMenuItem = New System.Windows.Forms.Label()
        Me.ReportMenuItem = New System.Windows.Forms.Label()
        Me.HomePanel = New System.Windows.Forms.Panel()
        Me.LocationsCaption = New System.Windows.Forms.Label()
        Me.LocationsList = New System.Windows.Forms.CheckedListBox()
        Me.AddLocationButton = New System.Windows.Forms.Button()
        Me.ExcludedCaption = New System.Windows.Forms.Label()
        Me.ExcludedPathsList = New System.Windows.Forms.ListBox()
        Me.AddExcludedButton = New System.Windows.Forms.Button()
        Me.ZeroSizeCheck = New System.Windows.Forms.CheckBox()
        Me.MinSizeCheck = New System.Windows.Forms.CheckBox()
        Me.MinSizeInput = New System.Windows.Forms.NumericUpDown()
        Me.MaxSizeCheck = New System.Windows.Forms.CheckBox()
        Me.MaxSizeInput = New System.Windows.Forms.NumericUpDown()
        Me.ScanButton = New System.Windows.Forms.Button()
        Me.ReportPanel = New System.Windows.Forms.Panel()
        Me.ScanPanel = New System.Windows.Forms.Panel()
        Me.ScanProgressBar = New System.Windows.Forms.ProgressBar()
        Me.CurrentPathLabel = New System.Windows.Forms.Label()
        Me.CountsCaption = New System.Windows.Forms.Label()
        Me.DuplicatesLabel = New System.Windows.Forms.Label()
        Me.ScannedLabel = New System.Windows.Forms.Label()
        Me.SpaceLabel = New System.Windows.Forms.Label()
        Me.FilteredLabel = New System.Windows.Forms.Label()
        Me.DuplicatePercentLabel = New System.Windows.Forms.Label()
        Me.ElapsedLabel = New System.Windows.Forms.Label()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.ResultsPanel = New System.Windows.Forms.Panel()
        Me.ResultsListView = New System.Windows.Forms.ListView()
        Me.PathColumn = New System.Windows.Forms.ColumnHeader()
        Me.SizeColumn = New System.Windows.Forms.ColumnHeader()
        Me.DuplicatesList = New System.Windows.Forms.ListBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'Menu items: they stand in the title bar row, each with its panel in Tag.
        '
        Me.HomeMenuItem.Location = New System.Drawing.Point(320, 1)
        Me.HomeMenuItem.Size = New System.Drawing.Size(90, 30)
        Me.HomeMenuItem.Text = "Home"
        Me.HomeMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.HomeMenuItem.Tag = Me.HomePanel
        Me.ReportMenuItem.Location = New System.Drawing.Point(410, 1)
        Me.ReportMenuItem.Size = New System.Drawing.Size(90, 30)
        Me.ReportMenuItem.Text = "Report"
        Me.ReportMenuItem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ReportMenuItem.Tag = Me.ReportPanel
        '
        'HomePanel
        '
        Me.HomePanel.Size = New System.Drawing.Size(760, 470)
        Me.HomePanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.LocationsCaption, Me.LocationsList, Me.AddLocationButton, Me.ExcludedCaption, Me.ExcludedPathsList, Me.AddExcludedButton, Me.ZeroSizeCheck, Me.MinSizeCheck, Me.MinSizeInput, Me.MaxSizeCheck, Me.MaxSizeInput, Me.ScanButton})
        Me.LocationsCaption.Location = New System.Drawing.Point(20, 15)
        Me.LocationsCaption.AutoSize = True
        Me.LocationsCaption.Text = "lbl_Locations"
        Me.LocationsList.Location = New System.Drawing.Point(20, 40)
        Me.LocationsList.Size = New System.Drawing.Size(540, 140)
        Me.LocationsList.CheckOnClick = True
        Me.AddLocationButton.Location = New System.Drawing.Point(580, 40)
        Me.AddLocationButton.Size = New System.Drawing.Size(160, 32)
        Me.AddLocationButton.Text = "btn_AddLocation"
        Me.ExcludedCaption.Location = New System.Drawing.Point(20, 195)
        Me.ExcludedCaption.AutoSize = True
        Me.ExcludedCaption.Text = "lbl_Excluded"
        Me.ExcludedPathsList.Location = New System.Drawing.Point(20, 220)
        Me.ExcludedPathsList.Size = New System.Drawing.Size(540, 100)
        Me.AddExcludedButton.Location = New System.Drawing.Point(580, 220)
        Me.AddExcludedButton.Size = New System.Drawing.Size(160, 32)
        Me.AddExcludedButton.Text = "btn_AddExcluded"
        Me.ZeroSizeCheck.Location = New System.Drawing.Point(20, 335)
        Me.ZeroSizeCheck.Size = New System.Drawing.Size(300, 26)
        Me.ZeroSizeCheck.Text = "lbl_ZeroSize"
        Me.ZeroSizeCheck.Tag = Strings.StringTable.Text2()
        Me.MinSizeCheck.Location = New System.Drawing.Point(20, 370)
        Me.MinSizeCheck.Size = New System.Drawing.Size(300, 26)
        Me.MinSizeCheck.Text = "lbl_MinSize"
        Me.MinSizeCheck.Tag = Strings.StringTable.Text8()
        Me.MinSizeInput.Location = New System.Drawing.Point(330, 370)
        Me.MinSizeInput.Size = New System.Drawing.Size(160, 26)
        Me.MinSizeInput.Maximum = New Decimal(1000000000000L)
        Me.MaxSizeCheck.Location = New System.Drawing.Point(20, 405)
        Me.MaxSizeCheck.Size = New System.Drawing.Size(300, 26)
        Me.MaxSizeCheck.Text = "lbl_MaxSize"
        Me.MaxSizeCheck.Tag = Strings.StringTable.Text7()
        Me.MaxSizeInput.Location = New System.Drawing.Point(330, 405)
        Me.MaxSizeInput.Size = New System.Drawing.Size(160, 26)
        Me.MaxSizeInput.Maximum = New Decimal(1000000000000L)
        Me.ScanButton.Location = New System.Drawing.Point(580, 415)
        Me.ScanButton.Size = New System.Drawing.Size(160, 36)
        Me.ScanButton.Text = "btn_Scan"
        '
        'ReportPanel: the scan's progress, then its results, over the status line.
        '
        Me.ReportPanel.Size = New System.Drawing.Size(760, 470)
        Me.ReportPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.ScanPanel, Me.ResultsPanel, Me.StatusLabel})
        Me.ScanPanel.Size = New System.Drawing.Size(760, 435)
        Me.ScanPanel.Visible = False
        Me.ScanPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.ScanProgressBar, Me.CurrentPathLabel, Me.CountsCaption, Me.DuplicatesLabel, Me.ScannedLabel, Me.SpaceLabel, Me.FilteredLabel, Me.DuplicatePercentLabel, Me.ElapsedLabel, Me.StopButton})
        Me.ScanProgressBar.Location = New System.Drawing.Point(20, 40)
        Me.ScanProgressBar.Size = New System.Drawing.Size(720, 24)
        Me.CurrentPathLabel.Location = New System.Drawing.Point(20, 75)
        Me.CurrentPathLabel.Size = New System.Drawing.Size(720, 24)
        Me.CountsCaption.Location = New System.Drawing.Point(20, 120)
        Me.CountsCaption.Size = New System.Drawing.Size(720, 24)
        Me.CountsCaption.Text = "Duplicates / scanned / bytes freed / filtered / share / minutes"
        Me.DuplicatesLabel.Location = New System.Drawing.Point(20, 150)
        Me.DuplicatesLabel.Size = New System.Drawing.Size(110, 24)
        Me.ScannedLabel.Location = New System.Drawing.Point(140, 150)
        Me.ScannedLabel.Size = New System.Drawing.Size(110, 24)
        Me.SpaceLabel.Location = New System.Drawing.Point(260, 150)
        Me.SpaceLabel.Size = New System.Drawing.Size(110, 24)
        Me.FilteredLabel.Location = New System.Drawing.Point(380, 150)
        Me.FilteredLabel.Size = New System.Drawing.Size(110, 24)
        Me.DuplicatePercentLabel.Location = New System.Drawing.Point(500, 150)
        Me.DuplicatePercentLabel.Size = New System.Drawing.Size(110, 24)
        Me.ElapsedLabel.Location = New System.Drawing.Point(620, 150)
        Me.ElapsedLabel.Size = New System.Drawing.Size(110, 24)
        Me.StopButton.Location = New System.Drawing.Point(580, 390)
        Me.StopButton.Size = New System.Drawing.Size(160, 36)
        Me.StopButton.Text = "Stop"
        Me.ResultsPanel.Size = New System.Drawing.Size(760, 435)
        Me.ResultsPanel.Visible = False
        Me.ResultsPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.ResultsListView, Me.DuplicatesList})
        Me.ResultsListView.Location = New System.Drawing.Point(20, 15)
        Me.ResultsListView.Size = New System.Drawing.Size(720, 280)
        Me.ResultsListView.View = System.Windows.Forms.View.Details
        Me.ResultsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PathColumn, Me.SizeColumn})
        Me.PathColumn.Text = "lbl_Path"
        Me.PathColumn.Width = 560
        Me.SizeColumn.Text = "lbl_Size"
        Me.SizeColumn.Width = 140
        Me.DuplicatesList.Location = New System.Drawing.Point(20, 305)
        Me.DuplicatesList.Size = New System.Drawing.Size(720, 125)
        Me.StatusLabel.Location = New System.Drawing.Point(20, 440)
        Me.StatusLabel.Size = New System.Drawing.Size(720, 24)
        '
        'FileSearchForm
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Name = "FileSearchForm"
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.HomeMenuItem, Me.ReportMenuItem, Me.HomePanel, Me.ReportPanel})
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HomeMenuItem As System.Windows.Forms.Label
    Friend WithEvents ReportMenuItem As System.Windows.Forms.Label
    Friend WithEvents HomePanel As System.Windows.Forms.Panel
    Friend WithEvents LocationsCaption As System.Windows.Forms.Label
    Friend WithEvents LocationsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents AddLocationButton As System.Windows.Forms.Button
    Friend WithEvents ExcludedCaption As System.Windows.Forms.Label
    Friend WithEvents ExcludedPathsList As System.Windows.Forms.ListBox
    Friend WithEvents AddExcludedButton As System.Windows.Forms.Button
    Friend WithEvents ZeroSizeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MinSizeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MinSizeInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents MaxSizeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MaxSizeInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents ScanButton As System.Windows.Forms.Button
    Friend WithEvents ReportPanel As System.Windows.Forms.Panel
    Friend WithEvents ScanPanel As System.Windows.Forms.Panel
    Friend WithEvents ScanProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents CurrentPathLabel As System.Windows.Forms.Label
    Friend WithEvents CountsCaption As System.Windows.Forms.Label
    Friend WithEvents DuplicatesLabel As System.Windows.Forms.Label
    Friend WithEvents ScannedLabel As System.Windows.Forms.Label
    Friend WithEvents SpaceLabel As System.Windows.Forms.Label
    Friend WithEvents FilteredLabel As System.Windows.Forms.Label
    Friend WithEvents DuplicatePercentLabel As System.Windows.Forms.Label
    Friend WithEvents ElapsedLabel As System.Windows.Forms.Label
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents ResultsPanel As System.Windows.Forms.Panel
    Friend WithEvents ResultsListView As System.Windows.Forms.ListView
    Friend WithEvents PathColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SizeColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents DuplicatesList As System.Windows.Forms.ListBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FolderDialog As System.Windows.Forms.FolderBrowserDialog
End Class
