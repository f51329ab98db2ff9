''' <summary>
''' Checks the work done at startup. Startup creates the data folders and removes only aged temp
''' files. The /cleanup switch, run as a separate Mono process, removes every temp file and exits. A
''' plain run writes Text149 to log.txt. Each test points APPDATA at its own fresh folder before the
''' program reads it.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartupMakesDataFoldersAndSweepsOnlyAgedTempFiles()
        Dim root As String = TestData.NewFolder()
        Dim dataDir As String = Path.Combine(root, "AppProperties")
        Dim now As Long = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        ' Temp names start with Unix seconds: one is 3700 seconds old, one is from now, and one
        ' has no number, which the sweep leaves in place.
        TestData.Plant(root, "AppProperties", {(now - 3700) & "_old.tmp", "", now & "_fresh.tmp", "", "nonumber_x.tmp", ""})
        Environment.SetEnvironmentVariable("APPDATA", root)

        FormTheme.Startup(New Form)

        Assert.True(Directory.Exists(Path.Combine(dataDir, "Windows")))
        ' Only the 3700-second-old file is gone, while the fresh and unnumbered ones remain;
        ' sorting by name makes the comparison stable.
        Assert.Equal({now & "_fresh.tmp", "nonumber_x.tmp"}, Directory.GetFiles(dataDir, "*.tmp").Select(Function(name) Path.GetFileName(name)).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub CleanupSwitchRemovesTempFilesAndEnds()
        Dim root As String = TestData.NewFolder()
        Dim dataDir As String = TestData.Plant(root, "AppProperties", {DateTimeOffset.UtcNow.ToUnixTimeSeconds() & "_fresh.tmp", "", "keep.txt", ""})
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppProperties.exe") & """ /cleanup")
        ' Environment variables can be set for the child process only when UseShellExecute is off.
        info.UseShellExecute = False
        info.EnvironmentVariables("APPDATA") = root

        Using program As Process = Process.Start(info)
            Assert.True(program.WaitForExit(60000))
        End Using

        ' Unlike the startup sweep, /cleanup removes even a fresh temp file, while the non-.tmp
        ' file stays.
        Assert.Empty(Directory.GetFiles(dataDir, "*.tmp"))
        Assert.True(File.Exists(Path.Combine(dataDir, "keep.txt")))
    End Sub

    ''' <summary>Under Mono a process never reports Responding, so each hang-check tick logs Text149.</summary>
    <Fact>
    Public Sub PlainStartRunsTheHangCheck()
        Dim root As String = TestData.NewFolder()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AppProperties.exe") & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("APPDATA") = root
        info.EnvironmentVariables("HOME") = root

        ' With no server the trial notice stays up, and the hang check ticks every 5 seconds.
        Using program As Process = Process.Start(info)
            If Not program.WaitForExit(15000) Then program.Kill()
        End Using

        Assert.Contains("Text149", File.ReadAllText(Path.Combine(root, "AppProperties", "log.txt")))
    End Sub
End Class
