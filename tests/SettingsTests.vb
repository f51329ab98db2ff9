''' <summary>
''' The settings store keeps each value with a hash of it in the section's INI file.
''' </summary>
Public Class SettingsTests
    Private ReadOnly SettingsFile As String

    ''' <summary>
    ''' Each test gets its own empty folder as APPDATA, so Startup creates the AppProperties data
    ''' folder there and the tests section lands in a fresh tests.ini.
    ''' </summary>
    Public Sub New()
        Dim root As String = TestData.NewFolder()
        Environment.SetEnvironmentVariable("APPDATA", root)
        FormTheme.Startup(New Form)
        SettingsFile = Path.Combine(root, "AppProperties", "tests.ini")
    End Sub

    <Fact>
    Public Sub ValueWrittenIsReadBack()
        FormTheme.WriteSetting("tests", "number", "42")
        Assert.Equal(42, FormTheme.ReadLongSetting("tests", "number", 0))
        Assert.Equal("42", FormTheme.ReadSetting("tests", "number", ""))
    End Sub

    <Fact>
    Public Sub TamperedValueOrMissingHashFallsBackToDefaultAndIsRemoved()
        FormTheme.WriteSetting("tests", "changed", "5")
        ' Changing the stored value text from 5 to 6 leaves the hash written for 5 beside it, so
        ' the pair no longer matches.
        File.WriteAllText(SettingsFile, File.ReadAllText(SettingsFile).Replace("changed=5", "changed=6"))
        Assert.Equal(9, FormTheme.ReadLongSetting("tests", "changed", 9))
        Assert.DoesNotContain("changed=", File.ReadAllText(SettingsFile))

        FormTheme.WriteSetting("tests", "unhashed", "text")
        Dim lines As String() = File.ReadAllLines(SettingsFile)
        ' Keeps every line except those that start with unhashed= and are not exactly
        ' unhashed=text, so only the bare value line survives under that key.
        File.WriteAllLines(SettingsFile, lines.Where(Function(line) Not line.StartsWith("unhashed=") Or line = "unhashed=text"))
        Assert.Equal("default", FormTheme.ReadSetting("tests", "unhashed", "default"))
        Assert.DoesNotContain("unhashed=", File.ReadAllText(SettingsFile))
    End Sub

    <Fact>
    Public Sub MissingKeyIsWrittenWithItsDefault()
        Assert.Equal(7, FormTheme.ReadLongSetting("tests", "missing", 7))
        ' The second default differs, so getting 7 again shows that the first read wrote 7 to the
        ' file.
        Assert.Equal(7, FormTheme.ReadLongSetting("tests", "missing", 8))
    End Sub
End Class
