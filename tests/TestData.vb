''' <summary>
''' Folders and files the tests make, and the main window started as the program starts it,
''' behind the trial check: Startup, then the form.
''' </summary>
Public Module TestData
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "AppPropertiesTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Makes a folder under root holding the given name, content pairs.</summary>
    Public Function Plant(ByVal root As String, ByVal name As String, ByVal files As String()) As String
        Dim folder As String = Path.Combine(root, name)
        Directory.CreateDirectory(folder)
        For index As Integer = 0 To files.Length - 1 Step 2
            File.WriteAllText(Path.Combine(folder, files(index)), files(index + 1))
        Next
        Return folder
    End Function

    Public Function StartMainWindow(ByVal dataRoot As String) As FileSearchForm
        Environment.SetEnvironmentVariable("APPDATA", dataRoot)
        Dim form As New FileSearchForm
        FormTheme.Startup(form)
        form.Show()
        Return form
    End Function

    Public Sub Scan(ByVal form As FileSearchForm)
        form.ScanButton.PerformClick()
        Do While form.ScanPanel.Visible
            Application.DoEvents()
        Loop
    End Sub
End Module
