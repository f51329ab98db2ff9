<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute turns off xUnit's parallel collections, so these tests run one after
''' another. Each one makes its own folder with TestData.NewFolder and opens a window rooted there.
''' </summary>
Public Class ScanTests
    <Fact>
    Public Sub ScanOfTwoFoldersReportsPlantedDuplicatesAndSkipsZeroSizeFile()
        Dim root As String = TestData.NewFolder()
        Dim first As String = TestData.Plant(root, "first", {"copy1.txt", "same", "other.txt", "different"})
        Dim second As String = TestData.Plant(root, "second", {"copy2.txt", "same", "copy3.txt", "same", "empty.txt", ""})
        Dim form As FileSearchForm = TestData.StartMainWindow(root)
        form.LocationsList.Items.Add(first, True)
        form.LocationsList.Items.Add(second, True)

        TestData.Scan(form)

        ' Three files hold "same": the results list shows all three, while the duplicates count
        ' and list show two, one fewer. "different" has no match, and the empty file is the one
        ' filtered file.
        Assert.Equal("2", form.DuplicatesLabel.Text)
        Assert.Equal("1", form.FilteredLabel.Text)
        Assert.Equal(2, form.DuplicatesList.Items.Count)
        Assert.Equal(3, form.ResultsListView.Items.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub SizeBoundsAreInclusiveExcludedPathsAreSkippedAndResultsAreSaved()
        Dim root As String = TestData.NewFolder()
        Dim folder As String = TestData.Plant(root, "files", {"a.txt", "four", "b.txt", "four", "c.txt", "tw", "d.txt", "tw",
            "e.txt", "x", "f.txt", "x", "g.txt", "too long!", "h.txt", "too long!"})
        TestData.Plant(folder, "skip", {"i.txt", "four"})
        Dim form As FileSearchForm = TestData.StartMainWindow(root)
        form.LocationsList.Items.Add(folder, True)
        form.ExcludedPathsList.Items.Add("SKIP")
        form.MinSizeCheck.Checked = True
        form.MinSizeInput.Value = 2
        form.MaxSizeCheck.Checked = True
        form.MaxSizeInput.Value = 4

        TestData.Scan(form)

        ' The bounds 2 and 4 are inclusive. c and d (2 bytes) and a and b (4 bytes) are the four
        ' scanned, while e and f (1 byte) and g and h (9 bytes) fall outside. i.txt is left out
        ' although the excluded entry is "SKIP" and the folder is "skip", so the exclusion ignores
        ' case.
        Assert.Equal("2", form.DuplicatesLabel.Text)
        Assert.Equal("4", form.ScannedLabel.Text)
        Assert.Equal("5", form.FilteredLabel.Text)
        Dim saved As String() = File.ReadAllLines(Path.Combine(root, "AppProperties", "results.txt"))
        ' Two duplicate pairs give two saved lines, and a and b appear on the same line.
        Assert.Equal(2, saved.Length)
        Assert.Contains(saved, Function(line) line.Contains(Path.Combine(folder, "a.txt")) And line.Contains(Path.Combine(folder, "b.txt")))

        ' A scan again on the same window starts from zero; with zero-size files included, two
        ' empty files are duplicates of each other, as are the one-byte files now kept.
        form.MinSizeCheck.Checked = False
        form.ZeroSizeCheck.Checked = True
        File.WriteAllText(Path.Combine(folder, "empty1.txt"), "")
        File.WriteAllText(Path.Combine(folder, "empty2.txt"), "")
        TestData.Scan(form)
        ' With the minimum removed and the maximum still 4, the pairs a/b, c/d, e/f and
        ' empty1/empty2 give 4, while g and h stay over the maximum.
        Assert.Equal("4", form.DuplicatesLabel.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub StopEndsTheScanBetweenFilesAndKeepsNoCount()
        Dim root As String = TestData.NewFolder()
        Dim folder As String = TestData.Plant(root, "files", {"a.txt", "same", "b.txt", "same", "c.txt", "same", "d.txt", "same"})
        Dim form As FileSearchForm = TestData.StartMainWindow(root)
        form.LocationsList.Items.Add(folder, True)
        ' The handler presses Stop when the count first shows 1. The label must therefore update
        ' during the scan, and the stop must take effect before the next file is counted.
        AddHandler form.DuplicatesLabel.TextChanged, Sub() If form.DuplicatesLabel.Text = "1" Then form.StopButton.PerformClick()

        TestData.Scan(form)

        Assert.Equal("1", form.DuplicatesLabel.Text)
        ' After a stopped scan, ReadLongSetting returns 0 for this folder's entry under "counts".
        Assert.Equal(0, FormTheme.ReadLongSetting("counts", folder, 0))
        form.Close()
    End Sub
End Class
