' Runs the application's start-up sequence: it installs exception logging, prepares the data
' folders, reads licence and subscription state, and decides which copies of itself to relaunch or
' which server pages to open. Settings live in per-section INI files under the data folder, where
' each value is paired with a SHA-256 hash of data folder, root, section, key and value, and a
' read whose hash is absent or disagrees yields the default instead. Startup must run before the
' other public members because it fills AppState.DataRoot and DataDir, which every settings path
' and hash input is built from. ShowSplash blocks on a message-pump loop until StartRequest's
' completion clears IsWaiting, and that request can store server-supplied settings through
' WriteSetting. HandleCommandLine routes a prefixed first argument to maintenance tasks or
' FileSearchForm, and the executable relaunches itself with those arguments through LaunchProcess.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Timers
Imports Microsoft.Win32
Imports Strings

Partial Module FormTheme
    ''' <summary>
    ''' Fills AppState in a fixed order: AppDir before the key and install stamp that derive from
    ''' it, and DataRoot and DataDir before InitializeState and the first ReadLongSetting, whose
    ''' file paths and hashes are built from them. A failure to set TLS or to create either folder
    ''' shows a message and ends the process.
    ''' </summary>
    Public Sub Startup(ByVal frm As Form)

        ' Both handlers only write the exception text to the log file.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException
        AddHandler Application.ThreadException, AddressOf HandleThreadException

        'Force TLS1.2
        Try
            ' This replaces the process-wide protocol set, so every later WebClient call in
            ' StartRequest and InstallMissingFiles uses TLS 1.2 only.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        Catch ex As Exception
            MsgBox(ex.Message & StringTable.Text62(), MsgBoxStyle.Critical)
            End
        End Try

        'Set main program dir name and create file dir 
        AppState.AppDir = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
        Try
            ' DataDir is built from the same expanded root followed by StringTable.Text64,
            ' SettingsKeys.DataFolder and Text65, so it is created after DataRoot.
            AppState.DataRoot = Environment.ExpandEnvironmentVariables(StringTable.Text63())
            If Not FolderExists(AppState.DataRoot) Then
                MkDir(AppState.DataRoot)
            End If
            AppState.DataDir = Environment.ExpandEnvironmentVariables(StringTable.Text63()) & StringTable.Text64() & SettingsKeys.DataFolder & StringTable.Text65()
            If Not FolderExists(AppState.DataDir) Then
                MkDir(AppState.DataDir)
            End If
        Catch ex As Exception
            MsgBox(StringTable.Text66() & ex.Message, MsgBoxStyle.Critical, SettingsKeys.AppName)
            End
        End Try

        ' AppKey is the SHA-256 of the program folder path, so moving the installation changes the
        ' key sent in every BuildLink URL.
        AppState.AppKey = ComputeAppKey()

        ' When the executable carries no signature, CreateFromSignedFile throws and the empty
        ' Catch leaves IsSigned at 0; only a non-empty certificate subject sets it to 1.
        ' RunStartupChecks later adds this value to the request info.
        AppState.IsSigned = 0
        Try
            Dim certificate As X509Certificate = X509Certificate.CreateFromSignedFile(Application.ExecutablePath)
            Dim certificate2 As New X509Certificate2(certificate)
            If certificate2.Subject.ToString.Length > 0 Then AppState.IsSigned = 1

        Catch ex As Exception
        End Try

        ' The install stamp is the creation time of the program folder in Unix seconds.
        AppState.InstallStamp = GetInstallStamp(AppState.AppDir)
        AppState.MachineId = ReadMachineId()
        InitializeState()

        ' A missing setting is written with its default by ReadLongSetting, so the reminder
        ' interval of 21 days is stored on first run.
        AppState.ReminderDays = ReadLongSetting(StringTable.Text67(), StringTable.Text68(), 21)
        If ReadLongSetting(StringTable.Text67(), StringTable.Text69(), 0) = 0 Then
            AppState.IsRegistered = False
        Else
            AppState.IsRegistered = True
        End If

        ' A subscription stays active only while the current time is at most start plus period.
        ' For example, a start of 1,700,000,000 and a period of 2,592,000 give an end of
        ' 1,702,592,000; a later launch overwrites the flag with Text5 and the four related values
        ' with Text16, shows a notice and opens a server page.
        If ReadLongSetting(StringTable.Text67(), StringTable.Text70(), 0) = 0 Then
            AppState.SubscriptionActive = False
        Else
            Dim startTime As Long = ReadLongSetting(StringTable.Text67(), StringTable.Text71(), 0)
            Dim period As Long = ReadLongSetting(StringTable.Text67(), StringTable.Text72(), 0)
            Dim endTime As Long = startTime + period
            If UnixNow() > endTime Then
                WriteSetting(StringTable.Text67(), StringTable.Text70(), StringTable.Text5())
                WriteSetting(StringTable.Text67(), StringTable.Text73(), StringTable.Text16())
                WriteSetting(StringTable.Text67(), StringTable.Text74(), StringTable.Text16())
                WriteSetting(StringTable.Text67(), StringTable.Text71(), StringTable.Text16())
                WriteSetting(StringTable.Text67(), StringTable.Text72(), StringTable.Text16())
                MsgBox(FormatNotice(StringTable.Text75()), MsgBoxStyle.Exclamation, SettingsKeys.AppName)
                OpenLink(BuildLink(StringTable.Text76(), StringTable.Text16()))
                AppState.SubscriptionActive = False
            Else
                AppState.SubscriptionActive = True
            End If
        End If

        If AppState.SubscriptionActive Then
            ' The resource table chosen here backs Translate, so notices appear in the variant
            ' that matches the subscription state.
            ActiveResources = LoadResourceFile(AppState.AppDir & StringTable.Text77())
        Else
            ActiveResources = LoadResourceFile(AppState.AppDir & StringTable.Text78())

        End If

        SettingsKeys.Initialize()
        Dim currenttime As Long = UnixNow()

        ' The timestamp is written with its hash and read straight back; any difference means
        ' settings cannot be stored or verified, which is logged and shown to the user.
        WriteSetting(StringTable.Text16(), StringTable.Text79(), currenttime.ToString)

        If ReadLongSetting(StringTable.Text16(), StringTable.Text79(), 0) <> currenttime Then
            WriteLog(StringTable.Text80(), StringTable.Text16())
            MsgBox(StringTable.Text81(), MsgBoxStyle.Exclamation, SettingsKeys.AppName)

        End If

        ' Seeding the stamp at now minus 120 days plus 3 days makes the 120-day relaunch in
        ' RunStartupChecks fire three days after first run: a first run at T stores T minus 117
        ' days, and T minus 117 days plus 120 days is T plus 3 days.
        If ReadLongSetting(StringTable.Text16(), StringTable.Text82(), 0) = 0 Then
            WriteSetting(StringTable.Text16(), StringTable.Text82(), Int((UnixNow() - (120 * 86400)) + (3 * 86400)))
        End If

        If ReadLongSetting(StringTable.Text16(), StringTable.Text83(), 0) = 0 Then
            ' The same seeding for the reminder: with the default of 21 days the stored value is T
            ' minus 19 days, so the first reminder fires two days after first run.
            WriteSetting(StringTable.Text16(), StringTable.Text83(), Int((UnixNow() - (AppState.ReminderDays * 86400)) + (2 * 86400)))
        End If

        LicenseState.FeatureEnabled = False

        ' Mode 2 enables the feature; mode 3 enables it only when the registry value equals Text5.
        ' Mode 1, the default 0 and any other number leave it off, as does a registry read that
        ' throws.
        Select Case ReadLongSetting(StringTable.Text16(), StringTable.Text84(), 0)
            Case 1
                LicenseState.FeatureEnabled = False
            Case 2
                LicenseState.FeatureEnabled = True
            Case 3
                LicenseState.FeatureEnabled = False
                Try
                    If Registry.GetValue(StringTable.Text85(), StringTable.Text86(), StringTable.Text16()) = StringTable.Text5() Then LicenseState.FeatureEnabled = True
                Catch ex As Exception

                End Try
        End Select

        'Check and delete aged temp files
        Try
            ' Temp file names whose part before the first underscore is a number are treated as
            ' Unix seconds, and files more than an hour old are deleted. For example,
            ' "1700000000_x" is removed once the current time passes 1,700,003,600; names without
            ' a numeric prefix are kept.
            Dim files As String() = Directory.GetFiles(AppState.DataDir, StringTable.Text87(), SearchOption.TopDirectoryOnly)
            For Each filePath As String In files
                Dim fileName As String = Path.GetFileNameWithoutExtension(filePath)
                Dim parts As String() = fileName.Split({"_"c})
                If parts.Length > 0 Then
                    If IsNumeric(parts(0)) Then
                        Dim stamp As Long = CLng(parts(0))
                        If stamp < UnixNow() - 3600 Then
                            RemoveTempFile(filePath)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            WriteLog(StringTable.Text88(), ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Only the first argument is inspected, and only when it starts with Text89. The function
    ''' returns True only when it has shown FileSearchForm, so the caller knows a window is open;
    ''' the maintenance tasks run and fall through to False, and Text103 and Text104 end the
    ''' process.
    ''' </summary>
    Public Function HandleCommandLine(ByVal frm As Form) As Boolean
        Dim arguments As String() = Environment.GetCommandLineArgs()

        If arguments.Length > 1 Then
            If arguments(1).StartsWith(StringTable.Text89()) Then
                If arguments(1) = StringTable.Text90() Then RunSetupTask(frm)
                If arguments(1) = StringTable.Text91() Then InstallMissingFiles()
                If arguments(1) = StringTable.Text92() Then RunCleanupTask()
                If arguments(1) = StringTable.Text93() Then RunResetTask()
                If arguments(1) = StringTable.Text94() Then RunRegisterTask(frm)
                If arguments(1) = StringTable.Text95() Then RunUnregisterTask()
                If arguments(1) = StringTable.Text96() Then
                    ' The Tag passes the requested mode to the default FileSearchForm instance,
                    ' which is shown modelessly.
                    My.Forms.FileSearchForm.Tag = StringTable.Text96()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text97() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text97()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text98() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text98()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text99() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text99()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text100() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text100()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text101() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text101()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text102() Then
                    My.Forms.FileSearchForm.Tag = StringTable.Text102()
                    My.Forms.FileSearchForm.Show()
                    Return True
                End If
                If arguments(1) = StringTable.Text103() Then End
                If arguments(1) = StringTable.Text104() Then End
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The checks run in order: hang monitor, Run registration, refusal of three install locations,
    ''' server-set message and link, reminder and exit flags, weekly version check, trial period,
    ''' first-run relaunch, then at most one periodic relaunch. Several branches end the process, so
    ''' later steps are skipped.
    ''' </summary>
    Public Sub RunStartupChecks()
        LastResponsive = Now
        ' The System.Timers timer raises Elapsed on a thread-pool thread every 5 seconds, so
        ' OnHangCheck runs off the UI thread.
        HangTimer = New Timers.Timer(5000)
        HangTimer.AutoReset = True
        AddHandler HangTimer.Elapsed, AddressOf OnHangCheck
        HangTimer.Enabled = True
        ' The Run value is rewritten on every start.
        SetStartupRegistration(True)

        ' The first location is compared case-insensitively after expanding environment variables;
        ' the next two are plain case-sensitive prefix tests.
        If LCase(System.Windows.Forms.Application.StartupPath).StartsWith(LCase(Environment.ExpandEnvironmentVariables(StringTable.Text105()))) Then
            MsgBox(StringTable.Text106(), MsgBoxStyle.Critical, SettingsKeys.AppName)
            End
        End If

        If System.Windows.Forms.Application.StartupPath.StartsWith(StringTable.Text107()) Then
            MsgBox(StringTable.Text108(), MsgBoxStyle.Critical, SettingsKeys.AppName)
            End
        End If

        If System.Windows.Forms.Application.StartupPath.StartsWith(StringTable.Text64()) Then
            MsgBox(StringTable.Text109(), MsgBoxStyle.Critical, SettingsKeys.AppName)
            End
        End If

        ' These values can arrive from the server, since StartRequest stores each
        ' "section,key,value" response line; while set, the message is shown and the link opened
        ' on every start.
        Dim message As String = ReadSetting(StringTable.Text67(), StringTable.Text110(), StringTable.Text16())
        If message.Length() > 0 Then
            MsgBox(message, MsgBoxStyle.Exclamation, SettingsKeys.AppName)

        End If

        Dim link As String = ReadSetting(StringTable.Text67(), StringTable.Text111(), StringTable.Text16())
        If link.Length() > 0 Then
            OpenLink(link)

        End If

        Dim showReminder As Long = ReadLongSetting(StringTable.Text67(), StringTable.Text112(), 0)
        If showReminder = 1 Then
            ' The relaunch is neither waited for nor minimised.
            LaunchProcess(System.Windows.Forms.Application.ExecutablePath, StringTable.Text102(), False, False)

        End If

        Dim exitFlag As Long = ReadLongSetting(StringTable.Text67(), StringTable.Text113(), 0)
        If exitFlag = 1 Then
            End
        End If

        ' 604,800 seconds is seven days, so an absent Text114 stamp, read as 0, makes the version
        ' check run. Only a stored major version that differs from the running one opens the
        ' download page and ends this instance.
        If UnixNow() > (ReadLongSetting(StringTable.Text16(), StringTable.Text114(), 0) + 604800) Then

            If IsVersionOutdated() Then
                StartUpdate()
                End
            End If

        End If

        ' This call may block on a server request through ShowSplash or end the process.
        CheckTrialPeriod()


        ' A start with no arguments and no Text115 stamp records the stamp, relaunches with
        ' Text100, which opens FileSearchForm, and ends this instance.
        If ReadLongSetting(StringTable.Text16(), StringTable.Text115(), 0) = 0 And Environment.GetCommandLineArgs.Length = 1 Then
            WriteSetting(StringTable.Text16(), StringTable.Text115(), UnixNow())
            LaunchProcess(System.Windows.Forms.Application.ExecutablePath, StringTable.Text100(), False, False)
            End
        End If

        ' The flag lets at most one of the two minimised relaunches below happen per start, the
        ' 120-day one taking precedence.
        Dim launched As Boolean = False

        If launched = False Then
            Dim days As Integer = 120
            If UnixNow() > (ReadLongSetting(StringTable.Text16(), StringTable.Text82(), 0) + (86400 * days)) Then
                WriteSetting(StringTable.Text16(), StringTable.Text82(), UnixNow())
                launched = True
                LaunchProcess(System.Windows.Forms.Application.ExecutablePath, StringTable.Text101(), False, True)
            End If
        End If

        If AppState.IsRegistered = False And AppState.SubscriptionActive = False And launched = False Then
            ' Only unregistered users without a subscription get this reminder; with ReminderDays
            ' 21 it fires once 21 days have passed since the stored stamp, which is then reset to
            ' now.
            If UnixNow() > (ReadLongSetting(StringTable.Text16(), StringTable.Text83(), 0) + (86400 * AppState.ReminderDays)) Then
                WriteSetting(StringTable.Text16(), StringTable.Text83(), UnixNow())
                launched = True
                LaunchProcess(System.Windows.Forms.Application.ExecutablePath, StringTable.Text102(), False, True)
            End If
        End If

        Try
            ' Registry.GetValue returns Nothing when the key is missing, and calling ToString on
            ' that throws, so a missing key is logged through the Catch and an empty value through
            ' the If.
            If Registry.GetValue(StringTable.Text116(), SettingsKeys.AppName & StringTable.Text117(), StringTable.Text16()).ToString.Length = 0 Then

                WriteLog(StringTable.Text118(), StringTable.Text16())
            End If
        Catch ex As Exception

            WriteLog(StringTable.Text119(), ex.Message)
        End Try

        ' Info values are appended to every later StartRequest URL.
        SetInfoValue(StringTable.Text120(), AppState.IsSigned.ToString)
        ' Int of a Boolean gives -1 for True in Visual Basic, so this reports "-1" or "0".
        SetInfoValue(StringTable.Text121(), Int(AppState.SubscriptionActive).ToString)


    End Sub

    ''' <summary>
    ''' Maintenance invocations, whose first argument starts with Text89, skip the check. Otherwise
    ''' it runs at most once a day and relaunches with Text91, which runs InstallMissingFiles; that
    ''' task stamps Text122 and so restarts the one-day wait.
    ''' </summary>
    Public Sub CheckMissingFiles()

        Dim checkFiles As Boolean = True
        Dim arguments As String() = Environment.GetCommandLineArgs()

        If arguments.Length > 1 Then
            If arguments(1).StartsWith(StringTable.Text89()) Then
                checkFiles = False
            End If
        End If

        If checkFiles Then

            Try
                Dim lastCheck As Integer = ReadLongSetting(StringTable.Text16(), StringTable.Text122(), 0)
                If UnixNow() > (lastCheck + (86400 * 1)) Then


                    If Not FileExists(AppState.AppDir & StringTable.Text123()) Then
                        ' FilesMissing is a module field that this sub only sets, so a True from
                        ' an earlier call also triggers the relaunch.
                        FilesMissing = True
                        WriteLog(StringTable.Text124(), StringTable.Text16())
                    End If

                    If Not FileExists(AppState.AppDir & StringTable.Text125()) Then

                        FilesMissing = True
                        WriteLog(StringTable.Text126(), StringTable.Text16())
                    End If

                End If

            Catch ex As Exception
                WriteLog(StringTable.Text127(), ex.Message)

            End Try

            If FilesMissing Then

                Try
                    LaunchProcess(System.Windows.Forms.Application.ExecutablePath, StringTable.Text91(), False, False)

                Catch ex As Exception
                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the major version is compared, as text; an unset saved version counts as current. For
    ''' example, a saved "3" with version 4.1 running gives True.
    ''' </summary>
    Private Function IsVersionOutdated() As Boolean

        Dim savedVersion As String = ReadSetting(StringTable.Text67(), StringTable.Text128(), StringTable.Text16())
        Dim currentVersion As String = My.Application.Info.Version.Major.ToString()

        If savedVersion.Length = 0 Then
            Return False
        ElseIf savedVersion = currentVersion Then
            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Enabling writes the command line, built from Text129, the executable path and Text130, as a
    ''' named value under the Text116 key; disabling opens the Text133 subkey of the current user
    ''' and deletes that value. Each failure is logged and never raised.
    ''' </summary>
    Private Sub SetStartupRegistration(ByVal enable As Boolean)
        Dim RunKey As String = SettingsKeys.AppName & StringTable.Text117()
        Dim RunValue As String = StringTable.Text129() & System.Windows.Forms.Application.ExecutablePath & StringTable.Text130()

        If enable Then
            Dim ErrorBool As Boolean = False

            Try
                Registry.SetValue(StringTable.Text116(), RunKey, RunValue)
            Catch ex As Exception
                WriteLog(StringTable.Text131(), ex.Message)
                ErrorBool = True
            End Try

            If ErrorBool Then
                WriteLog(StringTable.Text132(), StringTable.Text16())
            End If

        Else

            Dim key As RegistryKey = Nothing
            Dim openFailed As Boolean = False

            Try
                ' OpenSubKey returns Nothing for a missing key, and the DeleteValue call below
                ' then throws, which its Catch logs.
                key = Registry.CurrentUser.OpenSubKey(StringTable.Text133(), True)
            Catch ex As Exception
                WriteLog(StringTable.Text134(), ex.Message)

                openFailed = True
            End Try

            If Not openFailed Then
                Try
                    key.DeleteValue(RunKey)


                Catch ex As Exception
                    WriteLog(StringTable.Text135(), ex.Message)

                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' The install time comes from settings, and the code relies on the ShowSplash request to store
    ''' it, because server response lines are written through WriteSetting. If it is still 0 after
    ''' the first request, the process ends. Past the log threshold the server is asked again: a
    ''' changed install time ends the check, an unchanged one is logged and then compared with the
    ''' nag and final thresholds. For example, with the defaults 20, 40 and 60, a launch 45 days
    ''' after install logs, shows the notice and continues; after 61 days it also opens a page and
    ''' ends.
    ''' </summary>
    Private Sub CheckTrialPeriod()

        Dim installTime As Long = ReadLongSetting(StringTable.Text16(), StringTable.Text136(), 0)

        If installTime = 0 Then
            ShowSplash(StringTable.Text137())
            installTime = ReadLongSetting(StringTable.Text16(), StringTable.Text136(), 0)
            If installTime = 0 Then
                MsgBox(FormatNotice(StringTable.Text138()), MsgBoxStyle.Exclamation, SettingsKeys.AppName)
                End
            Else
                Exit Sub
            End If
        End If

        Dim remindDaysLog As Integer = ReadLongSetting(StringTable.Text67(), StringTable.Text139(), 20)
        Dim remindDaysNagMsg As Integer = ReadLongSetting(StringTable.Text67(), StringTable.Text140(), 40)
        Dim remindDaysDeleteAll As Integer = ReadLongSetting(StringTable.Text67(), StringTable.Text141(), 60)

        If UnixNow() - installTime > (86400 * remindDaysLog) Then
            Dim previousInstallTime As Long = ReadLongSetting(StringTable.Text16(), StringTable.Text136(), 0)
            ShowSplash(StringTable.Text142())
            installTime = ReadLongSetting(StringTable.Text16(), StringTable.Text136(), 0)
            If installTime = previousInstallTime Then
                WriteLog(StringTable.Text143(), StringTable.Text16())
            Else
                Exit Sub
            End If


            If UnixNow() - installTime > 86400 * remindDaysNagMsg Then
                WriteLog(StringTable.Text144(), StringTable.Text16())
                MsgBox(FormatNotice(StringTable.Text145()), MsgBoxStyle.Exclamation, SettingsKeys.AppName)

                If UnixNow() - installTime > 86400 * remindDaysDeleteAll Then
                    WriteLog(StringTable.Text146(), StringTable.Text16())
                    OpenLink(BuildLink(StringTable.Text147(), StringTable.Text16()))
                    End
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Process.Responding reflects whether the main window answers messages. While it does not,
    ''' each 5-second tick logs every threshold reached so far, so a hang of 35 minutes writes three
    ''' entries per tick; one responsive tick resets the reference time.
    ''' </summary>
    Private Sub OnHangCheck(ByVal source As Object, ByVal e As ElapsedEventArgs)

        Try


            Dim current As Process = Process.GetCurrentProcess()
            If Not current.Responding Then
                ' LastResponsive is written from this timer thread and read against Now; the
                ' interval text comes from Text148.
                Dim minutes As Long = DateDiff(StringTable.Text148(), LastResponsive, Now)

                If minutes >= 0 Then
                    WriteLog(StringTable.Text149(), StringTable.Text16())
                End If
                If minutes >= 10 Then
                    WriteLog(StringTable.Text150(), StringTable.Text16())
                End If

                If minutes >= 30 Then
                    WriteLog(StringTable.Text151(), StringTable.Text16())
                End If

                If minutes >= 60 Then
                    WriteLog(StringTable.Text152(), StringTable.Text16())

                End If
            Else
                LastResponsive = Now
            End If
        Catch ex As Exception
            WriteLog(StringTable.Text153(), ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' The splash is built in code and kept painted by DoEvents while the request runs, so this
    ''' call blocks its caller until the request completes. Errors while building the window are
    ''' logged and the request still runs.
    ''' </summary>
    Private Sub ShowSplash(ByVal target As String)
        Dim splash As New Form
        Try
            splash.Left = 100
            splash.Top = 100
            splash.Width = 400
            splash.Height = 120
            splash.ShowInTaskbar = True
            splash.ControlBox = False
            splash.FormBorderStyle = FormBorderStyle.FixedSingle
            splash.StartPosition = FormStartPosition.CenterScreen
            splash.BackColor = Color.White
            splash.Visible = True
            splash.TopMost = True
            splash.Show()
            Dim exeIcon As Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
            splash.Icon = exeIcon
            Dim iconBox As New PictureBox
            iconBox.Name = StringTable.Text154()
            iconBox.Width = 40
            iconBox.Height = 40
            iconBox.Top = 40
            iconBox.Left = 50
            iconBox.Image = ResizeImage(exeIcon.ToBitmap, 40, 40)
            iconBox.Visible = True
            splash.Controls.Add(iconBox)
            Dim label As New Label()
            label.ForeColor = Color.Black
            label.Font = New Font(StringTable.Text155(), 10, FontStyle.Regular)
            label.Text = StringTable.Text156() & SettingsKeys.AppName & StringTable.Text157()
            label.Top = 36
            label.Left = 100
            ' The label fills the space between its left edge and a 50-unit right margin: 400
            ' minus 100 minus 50 gives 250.
            label.Width = splash.Width - label.Left - 50
            label.Height = 46
            label.TextAlign = ContentAlignment.MiddleLeft
            label.AutoSize = False
            label.Visible = True
            splash.Controls.Add(label)
            Application.DoEvents()
        Catch ex As Exception
            WriteLog(StringTable.Text158(), ex.Message)

        End Try
        ' The callbacks are module fields shared by all requests, so one request at a time can be
        ' awaited; a second call would replace DoneCallback.
        IsWaiting = True
        ProgressCallback = Nothing
        DoneCallback = AddressOf OnSplashDone
        ' WebClient raises its completion event on the synchronisation context captured when the
        ' request starts, so on the UI thread OnSplashDone runs inside one of the DoEvents calls
        ' below.
        StartRequest(target, StringTable.Text16())

        ' The loop ends on success or failure, since StartRequest calls DoneCallback on both paths
        ' and OnSplashDone clears the flag regardless of its arguments.
        Do While IsWaiting
            Application.DoEvents()
        Loop

        Try
            splash.Dispose()
            splash.Close()
        Catch ex As Exception
            WriteLog(StringTable.Text159(), ex.Message)

        End Try
    End Sub


    Private Sub OnSplashDone(ByVal success As Boolean, ByVal message As String, ByVal detail As String)

        IsWaiting = False

    End Sub

    ''' <summary>
    ''' Values live in section Text161 and their hashes in section Text164 of the file DataDir,
    ''' Text64, Sect, Text162. A value equal to the Text163 sentinel counts as absent: the default
    ''' is written with a valid hash and returned. Otherwise the hash over SettingsKeys.DataFolder,
    ''' DataRoot, section, key and value is recomputed; when it differs or is missing, both entries
    ''' are deleted and the default is used, so the next read stores the default again. For example,
    ''' a stored "5" edited by hand to "9" reads as the default.
    ''' </summary>
    Public Function ReadLongSetting(ByVal Sect As String,
                      ByVal Key As String,
                      ByVal DefaultVal As Long) As Long

        Dim storedHash As String, storedValue As String, parsed As Long

        If Sect.Length = 0 Then Sect = StringTable.Text160()
        storedValue = ReadIniValue(StringTable.Text161(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162(), StringTable.Text163())

        If storedValue = StringTable.Text163() Then

            WriteSetting(Sect, Key, DefaultVal)
            Return DefaultVal

        Else

            storedHash = ReadIniValue(StringTable.Text164(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162(), StringTable.Text16())
            Dim hashInput As String = SettingsKeys.DataFolder & AppState.DataRoot & Sect & Key & storedValue
            Dim valueHash As String = ComputeHash(hashInput)

            ' And binds tighter than Or, so this is true when the stored hash is missing or
            ' differs from the recomputed one.
            Dim valueAltered As Boolean = storedHash.Length > 0 And storedHash <> valueHash Or storedHash.Length = 0
            If valueAltered Then

                storedValue = DefaultVal
                DeleteIniValue(StringTable.Text161(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())
                DeleteIniValue(StringTable.Text164(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())

            End If


            Try
                ' Text165 is removed before parsing; text that still fails Long.TryParse gives the
                ' default.
                storedValue = storedValue.Replace(StringTable.Text165(), StringTable.Text16())
                If Long.TryParse(storedValue, parsed) Then
                    Return parsed
                Else
                    Return DefaultVal
                End If
            Catch ex As Exception
                WriteLog(StringTable.Text166(), ex.Message)
                Return DefaultVal

            End Try

        End If


    End Function
    ''' <summary>
    ''' Follows the same absent-value, hash and deletion rules as ReadLongSetting but returns the
    ''' text unparsed.
    ''' </summary>
    Public Function ReadSetting(ByVal Sect As String,
                      ByVal Key As String,
                      ByVal DefaultVal As String) As String

        Dim storedHash As String, storedValue As String


        If Sect.Length = 0 Then Sect = StringTable.Text160()
        storedValue = ReadIniValue(StringTable.Text161(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162(), StringTable.Text163())


        If storedValue = StringTable.Text163() Then

            WriteSetting(Sect, Key, DefaultVal)
            Return DefaultVal

        Else

            storedHash = ReadIniValue(StringTable.Text164(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162(), StringTable.Text16())
            Dim hashInput As String = SettingsKeys.DataFolder & AppState.DataRoot & Sect & Key & storedValue
            Dim valueHash As String = ComputeHash(hashInput)

            Dim valueAltered As Boolean = storedHash.Length > 0 And storedHash <> valueHash Or storedHash.Length = 0
            If valueAltered Then
                storedValue = DefaultVal
                DeleteIniValue(StringTable.Text161(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())
                DeleteIniValue(StringTable.Text164(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())

            End If

            Return storedValue
        End If

    End Function

    ''' <summary>
    ''' A zero-length setting deletes both the value and its hash instead of storing them. Because
    ''' DataRoot is part of the hash input, setting files copied under a different data root read
    ''' back as defaults. Each WriteIniValue call reads and rewrites the whole file, so one setting
    ''' costs two full rewrites.
    ''' </summary>
    Public Sub WriteSetting(ByVal Sect As String,
                 ByVal Key As String,
                 ByVal Setting As String)

        If Sect.Length = 0 Then Sect = StringTable.Text160()
        Dim hashInput As String = SettingsKeys.DataFolder & AppState.DataRoot & Sect & Key & Setting
        Dim valueHash As String = ComputeHash(hashInput)

        If Setting.Length = 0 Then
            DeleteIniValue(StringTable.Text161(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())
            DeleteIniValue(StringTable.Text164(), Key, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())
        Else
            WriteIniValue(StringTable.Text161(), Key, Setting, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())
            WriteIniValue(StringTable.Text164(), Key, valueHash, AppState.DataDir & StringTable.Text64() & Sect & StringTable.Text162())

        End If

    End Sub

    Public Delegate Sub RequestProgressHandler(ByVal percent As Integer)
    Public Delegate Sub RequestDoneHandler(ByVal success As Boolean, ByVal message As String, ByVal detail As String)

    ''' <summary>
    ''' The resource table chosen in Startup; Translate returns the key itself when the table is
    ''' missing or lacks the key.
    ''' </summary>
    Public ActiveResources As Hashtable
    ''' <summary>
    ''' ShowSplash sets this flag before its request and loops until OnSplashDone clears it.
    ''' </summary>
    Public IsWaiting As Boolean
    Public ProgressCallback As RequestProgressHandler
    Public DoneCallback As RequestDoneHandler
    ''' <summary>
    ''' Shared between the timer thread in OnHangCheck and RunStartupChecks, which sets it before
    ''' starting the timer.
    ''' </summary>
    Public LastResponsive As Date
    Public HangTimer As Timers.Timer
    Public FilesMissing As Boolean
    ''' <summary>
    ''' Name and value pairs that StartRequest appends as query parameters to every request.
    ''' </summary>
    Private InfoValues As New Hashtable

    ''' <summary>
    ''' Directory.CreateDirectory creates any missing parent folders and does nothing when the
    ''' folder exists.
    ''' </summary>
    Private Sub InitializeState()
        Paths.DataFolder = AppState.DataDir
        Paths.ThemesFolder = AppState.AppDir & StringTable.Text64() & "Themes"
        Paths.WindowStateFolder = AppState.DataDir & StringTable.Text64() & "Windows"
        Directory.CreateDirectory(Paths.WindowStateFolder)
        TitleBarHeight = 30
        ButtonWidth = 45
    End Sub

    ''' <summary>
    ''' Settings files are INI files: "[section]" lines, each followed by its "key=value" lines.
    ''' Returns the index of the key's line, or -1; sectionEnd gets the line after the section's
    ''' last line, or -1 when the section is missing.
    ''' </summary>
    Private Function FindIniKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        ' Section and key names match case-insensitively, and a key matches only as "key=" at the
        ' start of a trimmed line, so key "a" does not find "ab=1". The section end moves past the
        ' last non-blank line, so with lines "[A]", "x=1", "" and "[B]" the end for A is 2 and new
        ' keys go before the blank line. When a section appears twice, the first matching key
        ' wins, but the end comes from the last occurrence.
        For index As Integer = 0 To lines.Count - 1
            Dim line As String = lines(index).Trim()
            If line.StartsWith("[") Then
                inSection = String.Equals(line, "[" & section & "]", StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = index + 1
            ElseIf inSection And line.Length > 0 Then
                sectionEnd = index + 1
                If line.StartsWith(key & "=", StringComparison.OrdinalIgnoreCase) Then Return index
            End If
        Next
        Return -1
    End Function

    Private Function ReadIniLines(ByVal fileName As String) As List(Of String)
        ' A missing file gives an empty list, so reads return their default and the first write
        ' creates the file.
        If Not FileExists(fileName) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(fileName))
    End Function

    Public Function ReadIniValue(ByVal section As String, ByVal key As String, ByVal fileName As String, ByVal defaultValue As String) As String
        Dim lines As List(Of String) = ReadIniLines(fileName)
        ' The literal 0 is passed as a temporary copy, so the section end is discarded here.
        Dim index As Integer = FindIniKey(lines, section, key, 0)
        If index < 0 Then Return defaultValue
        ' The value is everything after "key=" on the trimmed line; the prefix matched
        ' case-insensitively at the key's own length, so the offset is key length plus one.
        Return lines(index).Trim().Substring(key.Length + 1)
    End Function

    Public Sub WriteIniValue(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String)
        Dim lines As List(Of String) = ReadIniLines(fileName)
        Dim sectionEnd As Integer
        Dim index As Integer = FindIniKey(lines, section, key, sectionEnd)
        ' Three cases: an existing line is replaced; a present section gets the line inserted
        ' after its last non-blank line; otherwise a new section header and line are appended at
        ' the end of the file.
        If index >= 0 Then
            lines(index) = key & "=" & value
        ElseIf sectionEnd >= 0 Then
            lines.Insert(sectionEnd, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
        File.WriteAllLines(fileName, lines)
    End Sub

    Public Sub DeleteIniValue(ByVal section As String, ByVal key As String, ByVal fileName As String)
        Dim lines As List(Of String) = ReadIniLines(fileName)
        ' Only the first matching line is removed, and the file is rewritten only when a line was
        ' found.
        Dim index As Integer = FindIniKey(lines, section, key, 0)
        If index >= 0 Then
            lines.RemoveAt(index)
            File.WriteAllLines(fileName, lines)
        End If
    End Sub

    Public Function ComputeHash(ByVal text As String) As String
        Using hasher As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            ' Gives 64 uppercase hex characters: 32 hash bytes, with BitConverter's dashes
            ' stripped.
            Return BitConverter.ToString(hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Each entry is one line: a local timestamp, the entry and the detail separated by spaces. Any
    ''' failure is swallowed, so logging never throws to its caller.
    ''' </summary>
    Public Sub WriteLog(ByVal entry As String, ByVal detail As String)
        Try
            File.AppendAllText(AppState.DataDir & StringTable.Text64() & "log.txt", Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & entry & " " & detail & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LogError(ByVal entry As String, ByVal detail As String)
        WriteLog(entry, detail)
    End Sub

    Private Sub HandleUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        WriteLog("UnhandledException", e.ExceptionObject.ToString())
    End Sub

    Private Sub HandleThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        WriteLog("ThreadException", e.Exception.ToString())
    End Sub

    Public Function FolderExists(ByVal folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    Public Function FileExists(ByVal filePath As String) As Boolean
        Return File.Exists(filePath)
    End Function

    Public Function UnixNow() As Long
        Return DateTimeOffset.UtcNow.ToUnixTimeSeconds()
    End Function

    Private Sub RemoveTempFile(ByVal filePath As String)
        Try
            File.Delete(filePath)
        Catch ex As Exception
            WriteLog("RemoveTempFile", ex.Message)
        End Try
    End Sub

    Private Function GetInstallStamp(ByVal folderPath As String) As Long
        Return New DateTimeOffset(Directory.GetCreationTimeUtc(folderPath)).ToUnixTimeSeconds()
    End Function

    Private Function ReadMachineId() As String
        ' Only the hash of the machine name is sent in URLs, not the name itself.
        Return ComputeHash(Environment.MachineName)
    End Function

    Private Function ComputeAppKey() As String
        Return ComputeHash(AppState.AppDir)
    End Function

    ''' <summary>
    ''' Reads "key=value" lines. A missing file gives an empty table, so every key shows as it is.
    ''' </summary>
    Friend Function LoadResourceFile(ByVal filePath As String) As Hashtable
        ' Lines split at the first "=", so values may contain "="; lines without one, or starting
        ' with one, are skipped, and a later duplicate key overwrites an earlier one. ReadAllLines
        ' reads the whole file before the loop, so a read failure yields an empty table.
        Dim resources As New Hashtable
        Try
            For Each line As String In File.ReadAllLines(filePath)
                Dim separator As Integer = line.IndexOf("="c)
                If separator > 0 Then resources(line.Substring(0, separator)) = line.Substring(separator + 1)
            Next
        Catch ex As Exception
            WriteLog("LoadResourceFile", ex.Message)
        End Try
        Return resources
    End Function

    Public Function Translate(ByVal key As String) As String
        If ActiveResources IsNot Nothing AndAlso ActiveResources.ContainsKey(key) Then Return ActiveResources(key)
        Return key
    End Function

    Private Function FormatNotice(ByVal text As String) As String
        Return Translate(text)
    End Function

    Private Function BuildLink(ByVal page As String, ByVal extra As String) As String
        ' For example, page "download" gives the server address, then "download?key=", the escaped
        ' AppKey and MachineId, the major version and the escaped extra value. The version is not
        ' escaped because it is a number.
        Return SettingsKeys.ServerAddress & page & "?key=" & Uri.EscapeDataString(AppState.AppKey) & "&machine=" & Uri.EscapeDataString(AppState.MachineId) &
            "&version=" & My.Application.Info.Version.Major & "&extra=" & Uri.EscapeDataString(extra)
    End Function

    Private Sub OpenLink(ByVal url As String)
        Try
            ' Failures to start the handler for the URL are logged, not raised.
            Process.Start(url)
        Catch ex As Exception
            WriteLog("OpenLink", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the request with the stored info values. Each line of a successful answer is a
    ''' setting the server hands back, "section,key,value", stored with WriteSetting.
    ''' </summary>
    Private Sub StartRequest(ByVal target As String, ByVal data As String)
        ' Each response line is split into at most three parts, so a value may contain commas:
        ' "S,K,a,b" stores "a,b" under key K in section S. Lines with fewer than two commas are
        ' ignored.
        Dim url As String = BuildLink(target, data)
        For Each name As String In InfoValues.Keys
            url = url & "&" & Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(InfoValues(name))
        Next
        Dim client As New Net.WebClient
        AddHandler client.DownloadProgressChanged,
            Sub(sender As Object, e As Net.DownloadProgressChangedEventArgs)
                If ProgressCallback IsNot Nothing Then ProgressCallback(e.ProgressPercentage)
            End Sub
        AddHandler client.DownloadStringCompleted,
            Sub(sender As Object, e As Net.DownloadStringCompletedEventArgs)
                ' The client is disposed from its own completion handler, since the request
                ' outlives this sub.
                client.Dispose()
                If e.Error IsNot Nothing Then
                    WriteLog(target, e.Error.Message)
                    ' DoneCallback is invoked without a null check on both paths, so callers must
                    ' set it before starting a request.
                    DoneCallback(False, e.Error.Message, url)
                    Return
                End If
                For Each line As String In e.Result.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim parts As String() = line.Split({","c}, 3)
                    If parts.Length = 3 Then WriteSetting(parts(0), parts(1), parts(2))
                Next
                DoneCallback(True, e.Result, url)
            End Sub
        client.DownloadStringAsync(New Uri(url))
    End Sub

    ''' <summary>
    ''' Every caller in this module passes waitForExit as False, so the new instance runs alongside
    ''' the current one until that one ends.
    ''' </summary>
    Private Sub LaunchProcess(ByVal fileName As String, ByVal arguments As String, ByVal waitForExit As Boolean, ByVal minimized As Boolean)
        Dim info As New ProcessStartInfo(fileName, arguments)
        info.UseShellExecute = False
        If minimized Then info.WindowStyle = ProcessWindowStyle.Minimized
        Dim started As Process = Process.Start(info)
        If waitForExit Then started.WaitForExit()
    End Sub

    Private Sub StartUpdate()
        ' Callers end the process right after this, leaving the update to the opened page.
        OpenLink(BuildLink("download", StringTable.Text16()))
    End Sub

    Private Sub SetInfoValue(ByVal name As String, ByVal value As String)
        InfoValues(name) = value
    End Sub

    ''' <summary>
    ''' Runs the same server request as the first-run branch of CheckTrialPeriod, so the response
    ''' can store the install time.
    ''' </summary>
    Private Sub RunSetupTask(ByVal frm As Form)
        ShowSplash(StringTable.Text137())
    End Sub

    Private Sub InstallMissingFiles()
        Using client As New Net.WebClient
            ' Each file name, with Text64 removed, becomes the server page, and the download is
            ' saved under the program folder. A failed download is logged and the loop moves on to
            ' the next file.
            For Each fileName As String In {StringTable.Text123(), StringTable.Text125()}
                Try
                    client.DownloadFile(BuildLink(fileName.Replace(StringTable.Text64(), StringTable.Text16()), StringTable.Text16()), AppState.AppDir & fileName)
                Catch ex As Exception
                    WriteLog("InstallMissingFiles", ex.Message)
                End Try
            Next
        End Using
        ' The check stamp is written even when downloads fail, so CheckMissingFiles waits another
        ' day before checking again.
        WriteSetting(StringTable.Text16(), StringTable.Text122(), UnixNow())
    End Sub

    Private Sub RunCleanupTask()
        ' Unlike the hourly rule in Startup, every matching temp file is deleted regardless of
        ' age.
        For Each filePath As String In Directory.GetFiles(AppState.DataDir, StringTable.Text87(), SearchOption.TopDirectoryOnly)
            RemoveTempFile(filePath)
        Next
    End Sub

    Private Sub RunResetTask()
        ' Deletes every settings file in the data folder, so all later reads fall back to their
        ' defaults. File.Delete errors are not caught here, unlike in RemoveTempFile.
        For Each filePath As String In Directory.GetFiles(AppState.DataDir, "*" & StringTable.Text162(), SearchOption.TopDirectoryOnly)
            File.Delete(filePath)
        Next
    End Sub

    Private Sub RunRegisterTask(ByVal frm As Form)
        SetStartupRegistration(True)
    End Sub

    Private Sub RunUnregisterTask()
        SetStartupRegistration(False)
    End Sub

End Module
