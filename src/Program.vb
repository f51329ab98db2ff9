Imports Strings

Module Program
    ''' <summary>
    ''' A task switch does its job and ends here, before the start checks; a plain start or a
    ''' window switch goes on through the start checks to the main window.
    ''' </summary>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim frm As Form = My.Forms.FileSearchForm
        Startup(frm)
        CheckMissingFiles()
        Dim arguments As String() = Environment.GetCommandLineArgs()
        If Not HandleCommandLine(frm) AndAlso arguments.Length > 1 AndAlso arguments(1).StartsWith(StringTable.Text89()) Then Return
        RunStartupChecks()
        Application.Run(frm)
    End Sub
End Module
