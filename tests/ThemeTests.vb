''' <summary>
''' Opens the main window the way the program does, through Startup and then Show, and checks the
''' themed layout, the saved window position and the caption translation. Each test sets APPDATA to
''' a fresh folder first and closes the form at the end.
''' </summary>
Public Class ThemeTests
    <Fact>
    Public Sub ThemedWindowHasTitleBarCaptionAndButtonsWhereTheCommentsSay()
        Dim form As FileSearchForm = TestData.StartMainWindow(TestData.NewFolder())
        Dim titleBar As Panel = form.Controls("TitleBar")

        Assert.Equal(New Point(1, 1), titleBar.Location)
        Assert.Equal(form.Width - 2, titleBar.Width)
        ' Int rounds down, so a 798-pixel title bar needs a panel at least Int(319.2) = 319 pixels
        ' wide.
        Assert.True(FormTheme.TitleBarPanel.Width >= Int(titleBar.Width / 2.5))
        Assert.Equal(New Point(13, 7), FormTheme.TitleBarPanel.Controls("TitleCaption").Location)
        Assert.Equal(titleBar.Width - 45, titleBar.Controls("CloseButton").Left)
        Assert.Equal(titleBar.Width - 90, titleBar.Controls("MinimizeButton").Left)
        ' The report panel sits just above the client area, one pixel past its own height, out of
        ' view.
        Assert.Equal(-form.ReportPanel.Height - 1, form.ReportPanel.Top)
        Assert.Equal(31, form.HomePanel.Top)
        form.Close()
    End Sub

    <Theory>
    <InlineData("40x30", 40, 30)>
    <InlineData("40xabc", -1, -1)>
    Public Sub SavedPositionIsUsedAndAnUnreadableOneFallsBackToCentring(ByVal saved As String, ByVal left As Integer, ByVal top As Integer)
        Dim root As String = TestData.NewFolder()
        TestData.Plant(root, Path.Combine("AppProperties", "Windows"), {"FileSearchForm.txt", saved})
        Dim form As FileSearchForm = TestData.StartMainWindow(root)

        If left < 0 Then
            ' As an example, a 1920 by 1040 working area and an 800 by 600 form give a left of 560
            ' and a top of 220 - 50 = 170.
            left = Int(Screen.PrimaryScreen.WorkingArea.Width / 2 - form.Width / 2)
            top = Int(Screen.PrimaryScreen.WorkingArea.Height / 2 - form.Height / 2) - 50
        End If
        Assert.Equal(New Point(left, top), form.Location)
        form.Close()
    End Sub

    <Fact>
    Public Sub TranslateControlsReplacesPrefixedCaptionsFromTheLanguageFileAndLeavesOthers()
        Environment.SetEnvironmentVariable("APPDATA", TestData.NewFolder())
        Dim form As New FileSearchForm
        FormTheme.Startup(form)
        ' Resources are set after Startup but before Show, and the captions are checked after
        ' Show.
        FormTheme.ActiveResources = FormTheme.LoadResourceFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "language.txt"))
        form.Show()

        Assert.Equal("Folders to scan", form.LocationsCaption.Text)
        Assert.Equal("Scan", form.ScanButton.Text)
        Assert.Equal("File", form.PathColumn.Text)
        Assert.Equal("Stop", form.StopButton.Text)
        form.Close()
    End Sub
End Class
