' Runs a duplicate-file search over the checked folders in LocationsList and reports every file
' whose SHA-256 content hash occurs more than once. ScanSelectedFolders resets the shared counters
' and FileHashes, then awaits ResetAndScanPath for each existing checked folder. That path
' recurses through ScanSubdirectories into ScanFilesAsync, which filters each file, hashes it off
' the UI thread and appends an entry under its hash. StopRequested, set by the Stop button, is
' polled between files and folders. After the loop the table is saved to disk, and ShowResults
' builds one list-view group per repeated hash.
Imports System.IO
Imports System.Threading

Partial Public Class FileSearchForm
    Inherits Form

    '-----------------------------------------------------------------------------
    'Private sub/functions
    '-----------------------------------------------------------------------------
    'procedure to perform search files
    Private Async Sub ScanSelectedFolders() 'job search files

        ' Must run first: it sets RootPrefix and reloads ExcludedHashes, both of which
        ' ScanFilesAsync reads for every file.
        PrepareScan()

        ' Starts empty and grows by one slot per checked item; below it is only used to test
        ' whether anything is checked at all.
        Dim selectedPaths() As String = {}

        Try

            For itemIndex As Integer = 0 To LocationsList.Items.Count - 1
                ' If the item is checked, view it
                If LocationsList.GetItemChecked(itemIndex) = True Then
                    ' Add the path of your locations 
                    Array.Resize(selectedPaths, selectedPaths.Length + 1)
                    selectedPaths(selectedPaths.Length - 1) = LocationsList.Items(itemIndex)
                End If
            Next

        Catch ex As Exception

            FormTheme.LogError(Strings.StringTable.Text950(), ex.Message)

        End Try

        ' With no checked location, a message is shown and none of the scan state below is
        ' touched.
        If selectedPaths.Length = 0 Then

            FormTheme.ShowMessage(Me, Nothing, Nothing, FormTheme.Translate(Strings.StringTable.Text951()), FormTheme.Translate(Strings.StringTable.Text952()), Strings.StringTable.Text16(), Strings.StringTable.Text16(), True)

        Else

            Dim pathIndex As Integer
            ' Every counter and result list is cleared here, so figures never carry over from an
            ' earlier scan.
            FileHashes.Clear()
            ResultsListView.Items.Clear()
            DuplicatesList.Items.Clear()
            ScannedCount = 0
            DuplicateCount = 0
            DuplicateSize = 0
            'do scan
            ScanPanel.Visible = True
            ResultsPanel.Visible = False

            ' Cleared before the loop, so a Stop pressed during the previous scan does not cut
            ' this one short.
            StopRequested = False
            ScanProgressBar.Visible = True
            DuplicatesLabel.Text = Strings.StringTable.Text5()
            ScannedLabel.Text = Strings.StringTable.Text5()
            SpaceLabel.Text = Strings.StringTable.Text5()
            FilteredLabel.Text = Strings.StringTable.Text5()
            CurrentPathLabel.Text = Strings.StringTable.Text16()
            FilteredCount = 0
            ' Pumps pending messages so the reset labels and panels are painted before the long
            ' scan begins.
            Application.DoEvents()
            FormTheme.ClearStatus()
            ' creation report
            FormTheme.SelectMenuItem(ReportMenuItem, Me)
            ' ScanFilesAsync measures the elapsed time it displays from this moment.
            ScanStart = Now
            'run procedura SearchFiles
            IsScanning = True

            ' Walks the list again and reads the check state live, rather than using
            ' selectedPaths.
            For pathIndex = 0 To LocationsList.Items.Count - 1
                ' If the item is checked, view it
                If LocationsList.GetItemChecked(pathIndex) = True Then
                    ' Add the path of your locations 
                    Dim currentPath As String = LocationsList.Items(pathIndex)

                    If FormTheme.FolderExists(currentPath) = True Then

                        ' The count saved after the last completed scan of this exact path, or 0
                        ' on the first scan; with 0 the bar can only spin.
                        Dim totalCount As Long = FormTheme.ReadLongSetting(Strings.StringTable.Text953(), currentPath, 0)
                        If totalCount = 0 Then
                            ScanProgressBar.Style = ProgressBarStyle.Marquee
                        Else
                            ScanProgressBar.Style = ProgressBarStyle.Continuous
                            ScanProgressBar.Value = 0
                            ScanProgressBar.Maximum = totalCount
                        End If


                        CurrentPathLabel.Text = currentPath

                        System.Windows.Forms.Application.DoEvents()

                        ' Each location is fully awaited before the next one starts, so locations
                        ' are scanned one at a time.
                        Await ResetAndScanPath(currentPath, totalCount)

                        ' Only a scan that ran to completion stores its count, so an interrupted
                        ' run never shrinks the next run's Maximum.
                        If StopRequested = False Then FormTheme.WriteSetting(Strings.StringTable.Text953(), currentPath, CStr(ProgressCount))

                        Try
                            ' Fills the bar even when fewer files were counted this time than the
                            ' stored Maximum.
                            ScanProgressBar.Value = ScanProgressBar.Maximum
                        Catch ex As Exception

                            FormTheme.LogError(Strings.StringTable.Text954(), ex.Message)

                        End Try
                        ' Blocks the UI thread for 300 ms so the full bar stays visible between
                        ' locations.
                        Thread.Sleep(300)
                        System.Windows.Forms.Application.DoEvents()

                    End If

                End If

            Next 'search cycle

            IsScanning = False

            CurrentPathLabel.Text = Strings.StringTable.Text16()
            ScanProgressBar.Visible = False
            ' Written even after a Stop, so the file holds whatever was hashed up to that point.
            SaveResults(FormTheme.Paths.DataFolder & Strings.StringTable.Text864(), FileHashes)
            ScanPanel.Visible = False
            StopRequested = False
            Application.DoEvents()
            ' DuplicateCount grows only when a hash is seen again, so 0 means every kept file was
            ' unique.
            If DuplicateCount = 0 Then
                FormTheme.ClearStatus()
                FormTheme.ShowMessage(Me, Nothing, Nothing, FormTheme.Translate(Strings.StringTable.Text955()), FormTheme.Translate(Strings.StringTable.Text956()), Strings.StringTable.Text16(), Strings.StringTable.Text16(), True)
                FormTheme.SelectMenuItem(HomeMenuItem, Me)
            Else

                ' ShowResults puts each hash in its own ListViewGroup, and the groups only appear
                ' with ShowGroups on.
                ResultsListView.ShowGroups = True

                ShowResults()
                ResultsPanel.Visible = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Depth-first walk: a folder's own files are scanned before any of its subfolders, each
    ''' subfolder in full before the next.
    ''' </summary>
    Private Async Function ScanSubdirectories(ByVal folderPath As String, ByVal totalCount As Long) As System.Threading.Tasks.Task

        ' Checked on entry, so a Stop makes every pending recursive call return at once.
        If StopRequested Then Return

        Await ScanFilesAsync(folderPath, totalCount)

        Try

            Dim di As New IO.DirectoryInfo(folderPath)

            Dim subFolders() As IO.DirectoryInfo

            ' Only the immediate children are listed; deeper levels are reached through the
            ' recursive call.
            subFolders = di.GetDirectories(Strings.StringTable.Text957(), SearchOption.TopDirectoryOnly)


            For Each subFolder As DirectoryInfo In subFolders

                Await ScanSubdirectories(subFolder.FullName, totalCount)

                ' Stops at the first subfolder that finished after a Stop, so later siblings are
                ' skipped.
                If StopRequested = True Then Exit For
                '
            Next
            '
        Catch ex As Exception
            ' A failure listing subfolders is logged and drops only this branch; files already
            ' counted here stay in FileHashes.
            FormTheme.LogError(Strings.StringTable.Text958(), ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' ProgressCount restarts at 0 for each location, so the value stored after the scan is a count
    ''' for that path alone.
    ''' </summary>
    Private Async Function ResetAndScanPath(ByVal folderPath As String, ByVal totalCount As Long) As System.Threading.Tasks.Task

        If FormTheme.FolderExists(folderPath) Then
            ProgressCount = 0
            Await ScanSubdirectories(folderPath, totalCount)
        End If

    End Function

    Private Async Function ScanFilesAsync(ByVal folderPath As String, ByVal totalCount As Long) As System.Threading.Tasks.Task

        Dim outsideRoot As Boolean = False
        ' Both sides are lowercased, so a folder under the user profile matches whatever its
        ' casing; the flag is written into every entry from this folder.
        If Not LCase(folderPath).StartsWith(RootPrefix) Then outsideRoot = True

        Try
            Dim di As New IO.DirectoryInfo(folderPath)
            Dim files() As IO.FileInfo
            ' Only this folder's own files; subfolders are handled by ScanSubdirectories.
            files = di.GetFiles(Strings.StringTable.Text957(), SearchOption.TopDirectoryOnly)

            Dim include As Boolean
            For Each fileItem As FileInfo In files
                If StopRequested = True Then Exit For

                Dim fileSize As Long
                fileSize = fileItem.Length
                ' A file starts included. An empty file stays in only when the Text2 option holds
                ' Text3, the on-value the option check boxes write; otherwise a zero-length file
                ' is dropped.
                include = True
                'title=b mos vendos limitin madhesi
                If FormTheme.GetOption(Strings.StringTable.Text2()) = Strings.StringTable.Text3() Then
                ElseIf fileSize = 0 Then
                    include = False
                End If

                If FormTheme.GetOption(Strings.StringTable.Text8()) = Strings.StringTable.Text3() Then
                    ' Both size limits compare against the raw byte length, e.g. with a minimum of
                    ' 1024 a 1000-byte file is filtered out.
                    If fileSize < MinSizeInput.Value Then include = False
                End If

                If FormTheme.GetOption(Strings.StringTable.Text7()) = Strings.StringTable.Text3() Then
                    If fileSize > MaxSizeInput.Value Then include = False
                End If


                If include = True Then
                    ' The hash is computed on a pool thread; awaiting it returns here, so the
                    ' counters below are only updated between awaits.
                    Dim fileHash As String = Await ComputeHashAsync(fileItem.FullName)
                    Dim isKnown As Boolean = False
                    ' Matched with = against the 64-character uppercase hex digest that
                    ' ComputeHashAsync produces, with no dashes.
                    For Each knownHash As String In ExcludedHashes
                        If knownHash = fileHash Then
                            isKnown = True
                            Exit For
                        End If
                    Next

                    'exception title
                    If fileHash = Strings.StringTable.Text5() Then
                        ' Text5 is the value ComputeHashAsync returns when a file cannot be read,
                        ' so unreadable files are filtered instead of grouped as one false
                        ' duplicate set.
                        isKnown = True
                    End If

                    'check omit files
                    For pathIndex As Integer = 0 To ExcludedPathsList.Items.Count - 1
                        ' A case-insensitive substring test on the full path, so an excluded
                        ' folder also excludes everything beneath it.
                        If InStr(LCase(fileItem.FullName), LCase(ExcludedPathsList.Items(pathIndex))) > 0 Then
                            isKnown = True
                        End If
                    Next
                    '
                    If isKnown = False Then
                        Dim entry As String
                        ' The fields are path, size and outside-root flag, each followed by
                        ' Text934. Int(True) gives -1, so the flag reads -1 or 0.
                        entry = fileItem.FullName & Strings.StringTable.Text934() & fileSize & Strings.StringTable.Text934() & Int(outsideRoot) & Strings.StringTable.Text934()
                        ScannedCount += 1
                        ' Counts only the files that were kept, which is the figure saved as the
                        ' next scan's progress maximum.
                        ProgressCount += 1

                        ' A missing key gives Nothing, whose Len is 0, so the Else branch creates
                        ' the first entry. A later match appends, and each match after the first
                        ' adds its size to DuplicateSize.
                        If Len(FileHashes.Item(fileHash)) > 0 Then
                            DuplicateCount += 1
                            DuplicateSize += fileSize
                            SpaceLabel.Text = FormatAmount(DuplicateSize)
                            FileHashes.Item(fileHash) = FileHashes.Item(fileHash) & entry & EntrySeparator
                        Else
                            FileHashes.Add(fileHash, entry & EntrySeparator)
                        End If

                        'afer fix progress bar
                        If totalCount > 0 Then
                            ' The stored count can be smaller than what is found now, so the bar
                            ' stops at Maximum instead of going past it.
                            If ProgressCount <= ScanProgressBar.Maximum Then
                                ScanProgressBar.Value = ProgressCount
                            End If
                        End If

                        'elapsed- left time

                        Dim ratio As Double
                        ' Works out DuplicateCount * 100 / ScannedCount, truncated. With 7
                        ' duplicates among 40 kept files, ratio is 0.4 and 7 / 0.4 = 17.5 gives
                        ' 17. At 0 the label is left at Text16.
                        ratio = (ScannedCount / 100)
                        Dim percentText As String
                        percentText = Strings.StringTable.Text16()
                        Dim percent As Integer
                        If ratio > 0 Then
                            percent = Int(DuplicateCount / ratio)
                            If percent > 0 Then
                                percentText = CStr(percent) & Strings.StringTable.Text959() & FormTheme.Translate(Strings.StringTable.Text960())
                            End If
                        End If

                        DuplicatePercentLabel.Text = percentText
                        Dim elapsed As Long

                        ' The interval unit comes from Text148, and the result is shown with
                        ' thousands grouping.
                        elapsed = DateDiff(Strings.StringTable.Text148(), ScanStart, Now)
                        ElapsedLabel.Text = FormatAmount(elapsed)

                        DuplicatesLabel.Text = FormatAmount(DuplicateCount)
                        ScannedLabel.Text = FormatAmount(ScannedCount)
                    Else
                        ' Files dropped by hash or path exclusion share this counter with the
                        ' size-filtered ones below.
                        FilteredCount += 1
                        FilteredLabel.Text = CStr(FilteredCount)
                    End If

                    ' Lets the UI repaint and handle a Stop click after every file.
                    System.Windows.Forms.Application.DoEvents()

                Else
                    'te filtruarat
                    FilteredCount += 1
                    FilteredLabel.Text = CStr(FilteredCount)
                    System.Windows.Forms.Application.DoEvents()
                End If


            Next
            '
        Catch ex As Exception
            FormTheme.LogError(Strings.StringTable.Text961(), ex.Message)
        End Try

    End Function

    '-----------------------------------------------------------------------------
    'Scan state, window events and result helpers
    '-----------------------------------------------------------------------------
    ' Each hash maps to its entries joined into one string; a missing hash reads as Nothing.
    Private FileHashes As New Hashtable
    ''' <summary>
    ''' ScannedCount, DuplicateCount and DuplicateSize run across the whole scan; ProgressCount is
    ''' reset per location.
    ''' </summary>
    Private ScannedCount, DuplicateCount, DuplicateSize, FilteredCount, ProgressCount As Long
    Private ScanStart As Date
    Private StopRequested, IsScanning As Boolean
    ''' <summary>
    ''' Lowercased user-profile path, set by PrepareScan and compared against lowercased folder
    ''' paths.
    ''' </summary>
    Private RootPrefix As String
    ' Follows each entry of a hash. No Windows path holds it, nor Text934's separator.
    Private ReadOnly EntrySeparator As String = "*"
    ''' <summary>
    ''' Refilled by PrepareScan before each scan, so edits to the list file take effect on the next
    ''' scan.
    ''' </summary>
    Private ExcludedHashes As New List(Of String)

    Private Sub FileSearchForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts the form on HomePanel, with HomePanel and ReportPanel as the panels the menu
        ' items switch between.
        FormTheme.ShowThemedForm(Me, False, HomePanel, {HomePanel, ReportPanel}, {}, {ResultsListView})
        FormTheme.AddWindowButtons(Me, True, True)
        FormTheme.TranslateControls(Me)
        FormTheme.ApplyThemeColors(Me, {AddLocationButton, AddExcludedButton, ScanButton, StopButton})
        FormTheme.StatusLine = StatusLabel
        For Each optionCheck As CheckBox In {ZeroSizeCheck, MinSizeCheck, MaxSizeCheck}
            ' Each check box's Tag is its option key; it is checked when the stored value equals
            ' Text3.
            optionCheck.Checked = FormTheme.GetOption(optionCheck.Tag) = Strings.StringTable.Text3()
        Next
        FormTheme.SelectMenuItem(HomeMenuItem, Me)
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As EventArgs) Handles HomeMenuItem.Click, ReportMenuItem.Click
        FormTheme.SelectMenuItem(sender, Me)
    End Sub

    Private Sub OptionCheck_CheckedChanged(sender As Object, e As EventArgs) Handles ZeroSizeCheck.CheckedChanged, MinSizeCheck.CheckedChanged, MaxSizeCheck.CheckedChanged
        ' Stores Text3 when checked and Text5 otherwise, the same values the Load handler and
        ' ScanFilesAsync test.
        FormTheme.WriteSetting(Strings.StringTable.Text16(), sender.Tag, If(sender.Checked, Strings.StringTable.Text3(), Strings.StringTable.Text5()))
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddLocationButton.Click, AddExcludedButton.Click
        If FolderDialog.ShowDialog(Me) = DialogResult.OK Then
            If sender Is AddLocationButton Then
                ' New locations are added already checked, so they are scanned without another
                ' click.
                LocationsList.Items.Add(FolderDialog.SelectedPath, True)
            Else
                ExcludedPathsList.Items.Add(FolderDialog.SelectedPath)
            End If
        End If
    End Sub

    Private Sub ScanButton_Click(sender As Object, e As EventArgs) Handles ScanButton.Click
        ' Not awaited; the scan carries on through its own awaits and DoEvents calls while the
        ' form stays responsive.
        ScanSelectedFolders()
    End Sub

    Private Sub StopButton_Click(sender As Object, e As EventArgs) Handles StopButton.Click
        ' Only raises the flag; the scan loops notice it at their next check, so a file being
        ' hashed is finished first.
        StopRequested = True
    End Sub

    ''' <summary>
    ''' Files whose content hash is listed in excluded.txt in the data folder, one a line, are
    ''' never reported.
    ''' </summary>
    Private Sub PrepareScan()
        RootPrefix = LCase(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))
        ExcludedHashes.Clear()
        ' A missing list leaves ExcludedHashes empty, so no file is skipped by hash.
        Dim listPath As String = FormTheme.Paths.DataFolder & Strings.StringTable.Text64() & "excluded.txt"
        If FormTheme.FileExists(listPath) Then ExcludedHashes.AddRange(File.ReadAllLines(listPath))
    End Sub

    Private Function ComputeHashAsync(ByVal filePath As String) As Tasks.Task(Of String)
        ' Opening and hashing run on a pool thread, so a large file does not freeze the form.
        Return Tasks.Task.Run(
            Function()
                Try
                    Using stream As FileStream = File.OpenRead(filePath), hasher As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
                        ' ToString writes the bytes as dash-separated hex pairs; removing the
                        ' dashes leaves 64 hex characters.
                        Return BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", "")
                    End Using
                Catch ex As Exception
                    FormTheme.LogError("ComputeHashAsync", ex.Message)
                    ' Any read or hash failure becomes Text5, which ScanFilesAsync treats as an
                    ' excluded hash.
                    Return Strings.StringTable.Text5()
                End Try
            End Function)
    End Function

    Private Function FormatAmount(ByVal value As Double) As String
        ' Rounds to a whole number and groups thousands with the current culture's separator, e.g.
        ' 1234567.6 becomes 1,234,568 with a comma separator.
        Return Format(value, "#,##0")
    End Function

    Private Sub SaveResults(ByVal resultsPath As String, ByVal table As Hashtable)
        Dim lines As New List(Of String)
        ' One line per hash: the hash, Text934, then the joined entries. Hashtable key order is
        ' not defined, so line order can differ between runs.
        For Each fileHash As String In table.Keys
            lines.Add(fileHash & Strings.StringTable.Text934() & table(fileHash))
        Next
        ' Replaces any earlier results file in full.
        File.WriteAllLines(resultsPath, lines)
    End Sub

    ''' <summary>
    ''' One group per hash found more than once; the copies after the first of each group also go
    ''' into DuplicatesList.
    ''' </summary>
    Private Sub ShowResults()
        ResultsListView.Groups.Clear()
        For Each fileHash As String In FileHashes.Keys
            ' The trailing EntrySeparator leaves an empty last piece, which RemoveEmptyEntries
            ' drops; a hash seen once yields one entry and is skipped.
            Dim entries As String() = CStr(FileHashes(fileHash)).Split({EntrySeparator}, StringSplitOptions.RemoveEmptyEntries)
            If entries.Length > 1 Then
                ' The group is named after the hash, so copies with the same content sit together.
                Dim group As New ListViewGroup(fileHash)
                ResultsListView.Groups.Add(group)
                For entryIndex As Integer = 0 To entries.Length - 1
                    ' fields(0) is the path and fields(1) the size; the flag and the empty piece
                    ' after the last Text934 are not used here.
                    Dim fields As String() = entries(entryIndex).Split({Strings.StringTable.Text934()}, StringSplitOptions.None)
                    ResultsListView.Items.Add(New ListViewItem({fields(0), FormatAmount(CDbl(fields(1)))}, group))
                    ' For a hash with three copies, three rows go into the group and two paths
                    ' into DuplicatesList, matching the 2 that DuplicateCount gained for it.
                    If entryIndex > 0 Then DuplicatesList.Items.Add(fields(0))
                Next
            End If
        Next
        ' Duplicates, kept files and the bytes taken up by the extra copies, each with thousands
        ' grouping.
        StatusLabel.Text = FormatAmount(DuplicateCount) & " / " & FormatAmount(ScannedCount) & " / " & FormatAmount(DuplicateSize)
    End Sub

End Class
