Public Class StartTests
    <Fact>
    Public Sub StartupMakesDataFoldersAndSweepsOnlyAgedTempFiles()
        Dim root As String = TestData.NewFolder()
        Dim dataDir As String = Path.Combine(root, "AppProperties")
        Dim now As Long = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        TestData.Plant(root, "AppProperties", {(now - 3700) & "_old.tmp", "", now & "_fresh.tmp", "", "nonumber_x.tmp", ""})
        Environment.SetEnvironmentVariable("APPDATA", root)

        FormTheme.Startup(New Form)

        Assert.True(Directory.Exists(Path.Combine(dataDir, "Windows")))
        Assert.Equal({now & "_fresh.tmp", "nonumber_x.tmp"}, Directory.GetFiles(dataDir, "*.tmp").Select(Function(name) Path.GetFileName(name)).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub CleanupSwitchRemovesTempFilesAndEnds()
        Dim root As String = TestData.NewFolder()
        Dim dataDir As String = TestData.Plant(root, "AppProperties", {DateTimeOffset.UtcNow.ToUnixTimeSeconds() & "_fresh.tmp", "", "keep.txt", ""})
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppProperties.exe") & """ /cleanup")
        info.UseShellExecute = False
        info.EnvironmentVariables("APPDATA") = root

        Using program As Process = Process.Start(info)
            Assert.True(program.WaitForExit(60000))
        End Using

        Assert.Empty(Directory.GetFiles(dataDir, "*.tmp"))
        Assert.True(File.Exists(Path.Combine(dataDir, "keep.txt")))
    End Sub
End Class
