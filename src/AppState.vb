Imports Strings

Public Module AppState
    ''' <summary>
    ''' AppDir is the executable's folder. Startup creates DataRoot, then DataDir below it, and each
    ''' settings section is an INI file in DataDir. AppKey and MachineId are SHA-256 hex strings of
    ''' AppDir and of the machine name.
    ''' </summary>
    Public AppDir, DataRoot, DataDir, AppKey, MachineId As String
    Public IsSigned As Integer
    Public InstallStamp As Long
    Public ReminderDays As Long
    Public IsRegistered, SubscriptionActive As Boolean
End Module

Public Module SettingsKeys
    Public ReadOnly AppName As String = My.Application.Info.AssemblyName
    Public ReadOnly AppTitle As String = My.Application.Info.Title
    ''' <summary>
    ''' This is part of every setting's hash input, so a new assembly name makes each stored setting
    ''' fail verification and revert to its default.
    ''' </summary>
    Public ReadOnly DataFolder As String = AppName
    Public ColorKeyPrefix As String = "blue"
    ''' <summary>
    ''' BuildLink appends the page name directly after this address, which is why the default ends
    ''' in a slash.
    ''' </summary>
    Public ServerAddress As String

    ''' <summary>
    ''' Reads the user's theme choices and the server's base address, writing the defaults on
    ''' first use so they can be changed in the settings file.
    ''' </summary>
    Public Sub Initialize()
        ColorKeyPrefix = ReadSetting(StringTable.Text16(), "colors", ColorKeyPrefix)
        FormTheme.Colors.DarkMode = ReadSetting(StringTable.Text16(), "darkmode", StringTable.Text5()) = StringTable.Text3()
        ServerAddress = ReadSetting(StringTable.Text16(), "server", "http://localhost:8765/")
    End Sub
End Module

Public Module LicenseState
    Public FeatureEnabled As Boolean
End Module

Public Structure AppPaths
    Public DataFolder, ThemesFolder, WindowStateFolder As String
    Public ShowTitleSuffix As Boolean
End Structure

Public Structure ThemeColors
    Public FontName As String
    Public FontSize As Single
    Public DarkMode As Boolean
    Public TitleBack, TitleFore, ControlBack, HighlightBack, HighlightFore, ControlFore, ListBack As Color
    Public FormBack, PageBack, BorderColor, TextColor, SelectionColor, ListFore As Color
End Structure
