' Gives Windows Forms windows a drawn title bar, a theme palette and translated captions.
' ShowThemedForm drives the flow. It stores the form's panels, tab controls and list views in
' module fields and calls LoadThemeColors, which picks the palette and the icon folder. It then
' loads the title-bar icons, sizes and places the form, and builds the title bar. AddWindowButtons
' must run afterwards, because it finds that title bar by name and uses the loaded icons.
' TranslateControls, ApplyThemeColors and SelectMenuItem act on the arrays stored by the latest
' ShowThemedForm call, so a call for another form replaces what they work on.
Imports System.Drawing
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports Strings

Partial Module FormTheme


    ''' <summary>
    ''' Unicode Declare passes the strings as UTF-16 to the W entry points of the kernel32 INI-file
    ''' functions, which write and read one key of one section.
    ''' </summary>
    Private Declare Unicode Function WritePrivateProfileStringW Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String) As Integer
    ''' <summary>
    ''' The caller supplies the result buffer and its size in characters; the return value is the
    ''' number of characters copied.
    ''' </summary>
    Private Declare Unicode Function GetPrivateProfileStringW Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal result As String, ByVal size As Integer, ByVal fileName As String) As Integer

    ''' <summary>
    ''' Supplies the themes folder, the window-state folder and the title-suffix flag read by
    ''' ShowThemedForm and LoadThemeColors.
    ''' </summary>
    Public Paths As AppPaths
    ''' <summary>
    ''' Pixel height of the title bar; ShowThemedForm adds it to the form height and SelectMenuItem
    ''' places panels just below it.
    ''' </summary>
    Private TitleBarHeight As Integer
    ''' <summary>
    ''' Pixel width of each title-bar button; AddWindowButtons steps leftwards by this amount per
    ''' button.
    ''' </summary>
    Private ButtonWidth As Integer

    ''' <summary>
    ''' ANSI user32 declarations for walking windows, reading their captions, finding a window by
    ''' class or title, and posting it a message.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hWnd As Long, ByVal command As Long) As Long
    Private Declare Function GetWindowTextLengthA Lib "user32" Alias "GetWindowTextLengthA" (ByVal hWnd As Long) As Long
    Private Declare Function GetWindowTextA Lib "user32" Alias "GetWindowTextA" (ByVal hWnd As Long, ByVal text As String, ByVal maxCount As Long) As Long
    Private Declare Function FindWindowA Lib "user32" Alias "FindWindowA" (ByVal className As String, ByVal windowName As String) As Long
    Private Declare Function PostMessageA Lib "user32" Alias "PostMessageA" (ByVal hWnd As Long, ByVal msg As Long, ByVal wParam As Long, ByVal lParam As Long) As Long

    ''' <summary>
    ''' Shell change notification; the item arguments are passed as plain integers.
    ''' </summary>
    Private Declare Function SHChangeNotify Lib "Shell32.dll" Alias "SHChangeNotify" (ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As Integer, ByVal dwItem2 As Integer) As Integer

    ''' <summary>
    ''' DllImport supplies the body, so the empty function below forwards straight to user32
    ''' SendMessage with integer wParam and lParam.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wp As Integer, ByVal lp As Integer) As Integer
    End Function


    ''' <summary>
    ''' Set by ShowThemedForm; a later call for another form replaces these three arrays.
    ''' </summary>
    Private ThemedPanels() As Panel
    Private ThemedTabs() As TabControl
    Private ThemedListViews() As ListView

    ''' <summary>
    ''' Holds the coloured caption block of the most recently built title bar.
    ''' </summary>
    Public TitleBarPanel As Panel
    ''' <summary>
    ''' Chosen by LoadThemeColors from the dark-mode flag; ShowThemedForm loads the window icons
    ''' from it, so colors must load before icons.
    ''' </summary>
    Private ThemeFolder As String
    Private MinimizeIcon As Image
    Private MaximizeIcon As Image
    Private CloseIcon As Image
    Private RestoreIcon As Image
    Public Colors As ThemeColors

    ''' <summary>
    ''' Fills Colors from fixed palettes. Dark mode takes every color straight from the string
    ''' table. Light mode reads some colors from colorTable by the prefixed key, and the rest from
    ''' the string table.
    ''' </summary>
    Public Sub LoadThemeColors()

        Try
            ' Hashtable.Add throws on a repeated key, which would jump to the Catch before any
            ' color or ThemeFolder is set.
            Dim colorTable As New Hashtable
            colorTable.Add(StringTable.Text396(), StringTable.Text397())
            colorTable.Add(StringTable.Text398(), StringTable.Text399())
            colorTable.Add(StringTable.Text400(), StringTable.Text401())
            colorTable.Add(StringTable.Text402(), StringTable.Text399())
            colorTable.Add(StringTable.Text403(), StringTable.Text404())
            colorTable.Add(StringTable.Text405(), StringTable.Text399())
            colorTable.Add(StringTable.Text406(), StringTable.Text407())
            colorTable.Add(StringTable.Text408(), StringTable.Text399())
            colorTable.Add(StringTable.Text409(), StringTable.Text410())
            colorTable.Add(StringTable.Text411(), StringTable.Text399())
            colorTable.Add(StringTable.Text412(), StringTable.Text413())
            colorTable.Add(StringTable.Text414(), StringTable.Text399())


            ' Font settings are written before the mode check, so both palettes share them.
            Colors.FontName = StringTable.Text415()
            Colors.FontSize = 10
            ' DarkMode is only read here; whichever value Colors already holds picks the branch.
            If Colors.DarkMode Then

                ThemeFolder = Paths.ThemesFolder & StringTable.Text416()
                Colors.TitleBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text417())
                Colors.TitleFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text418())
                Colors.ControlBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text399())
                Colors.HighlightBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text419())
                Colors.HighlightFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text399())
                Colors.ControlFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text399())
                Colors.ListBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text420())
                Colors.FormBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text421())
                Colors.PageBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text422())
                Colors.BorderColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text423())
                Colors.TextColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text399())
                Colors.SelectionColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text424())
                Colors.ListFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text399())
            Else
                ThemeFolder = Paths.ThemesFolder & StringTable.Text425()
                ' ColorTranslator.FromHtml throws on text it can't parse. Because fields are
                ' assigned in order, a failure leaves the earlier fields updated and the later
                ' ones at their old values.
                Colors.TitleBack = System.Drawing.ColorTranslator.FromHtml(CStr(colorTable(SettingsKeys.ColorKeyPrefix & StringTable.Text426())))
                Colors.TitleFore = System.Drawing.ColorTranslator.FromHtml(CStr(colorTable(SettingsKeys.ColorKeyPrefix & StringTable.Text427())))
                Colors.ControlBack = System.Drawing.ColorTranslator.FromHtml(CStr(colorTable(SettingsKeys.ColorKeyPrefix & StringTable.Text426())))
                Colors.HighlightBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text417())
                Colors.HighlightFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text418())
                Colors.ControlFore = System.Drawing.ColorTranslator.FromHtml(CStr(colorTable(SettingsKeys.ColorKeyPrefix & StringTable.Text427())))
                Colors.ListBack = System.Drawing.ColorTranslator.FromHtml(CStr(colorTable(SettingsKeys.ColorKeyPrefix & StringTable.Text426())))
                Colors.FormBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text422())
                Colors.PageBack = System.Drawing.ColorTranslator.FromHtml(StringTable.Text422())
                Colors.BorderColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text428())
                Colors.TextColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text418())
                Colors.SelectionColor = System.Drawing.ColorTranslator.FromHtml(StringTable.Text429())
                Colors.ListFore = System.Drawing.ColorTranslator.FromHtml(StringTable.Text430())
            End If

        Catch ex As Exception

            ' Errors are only logged, so callers continue with whatever palette and folder were
            ' set before the failure.
            LogError(StringTable.Text431(), ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Themes one form and remembers its panel, tab and list-view arrays for the other routines.
    ''' Each call makes its own FormState, which receives the title-bar mouse and paint events, so
    ''' forms don't share drag state.
    ''' </summary>
    Public Sub ShowThemedForm(ByVal form As Form, ByVal centered As Boolean, ByVal contentPanel As Panel, ByVal panels() As Panel, ByVal tabs() As TabControl, ByVal listViews() As ListView)
        Dim state As FormState

        state = New FormState
        state.TargetForm = form
        ThemedPanels = panels
        ThemedTabs = tabs
        ThemedListViews = listViews
        LoadThemeColors()

        ' LoadImage returns Nothing for a missing or unreadable file, so a button may end up with
        ' no picture instead of failing.
        MinimizeIcon = LoadImage(ThemeFolder & StringTable.Text432())
        MaximizeIcon = LoadImage(ThemeFolder & StringTable.Text433())
        CloseIcon = LoadImage(ThemeFolder & StringTable.Text434())
        RestoreIcon = LoadImage(ThemeFolder & StringTable.Text435())


        Try
            ' The icon comes from the running executable; failure is logged and the form keeps its
            ' default icon.
            state.TargetForm.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch ex As Exception
            LogError(StringTable.Text436(), ex.Message)
        End Try
        ' The extra 2 pixels leave a one-pixel border on each side of the content and title bar,
        ' which sit at Left = 1.
        state.TargetForm.Width = contentPanel.Width + 2
        state.TargetForm.Height = contentPanel.Height + TitleBarHeight + 2

        If centered Then

            ' Centres on the working area, then lifts the form 50 pixels. For example, a 400-high
            ' form on a 1080-high area gets Int(540 - 200) - 50 = 290.
            state.TargetForm.Top = (Int(My.Computer.Screen.WorkingArea.Height / 2 - state.TargetForm.Height / 2) - 50)
            state.TargetForm.Left = (Int(My.Computer.Screen.WorkingArea.Width / 2 - state.TargetForm.Width / 2))
        Else
            Dim posX As Long
            Dim posY As Long
            ' -1 marks "no usable saved position" and fails the range check below on purpose.
            posX = -1
            posY = -1
            Try
                Dim content As String
                ' The saved position is a per-form text file whose name is built from the form's
                ' Name, read as ASCII.
                content = System.IO.File.ReadAllText(Paths.WindowStateFolder & StringTable.Text437() & state.TargetForm.Name & StringTable.Text31(), System.Text.Encoding.ASCII)

                If content.Contains(StringTable.Text438()) Then
                    ' Text like "120x80" gives X = 120 and Y = 80. Implicit conversion of a
                    ' non-numeric part throws and lands in the Catch, as does a missing file.
                    posX = content.Split("x"c)(0)
                    posY = content.Split("x"c)(1)
                End If

            Catch ex As Exception
                posX = -1
                posY = -1
            End Try


            ' The saved position is discarded unless the whole form fits in the primary working
            ' area. For example, X = 1900 for a 400-wide form on a 1920-wide area fails, since
            ' 1900 > 1520, and the form is centred instead.
            If posX < 0 Or posX > Screen.PrimaryScreen.WorkingArea.Width - state.TargetForm.Width Or posY > Screen.PrimaryScreen.WorkingArea.Height - state.TargetForm.Height Or posY < 0 Then
                posX = Int(My.Computer.Screen.WorkingArea.Width / 2 - state.TargetForm.Width / 2)
                posY = Int(My.Computer.Screen.WorkingArea.Height / 2 - state.TargetForm.Height / 2) - 50

            End If

            state.TargetForm.Left = posX
            state.TargetForm.Top = posY

        End If



        ' The 50-pixel lift can push a tall form above the screen; for example, a 600-high form on
        ' a 600-high area gets 0 - 50 = -50, clamped here to 0.
        If state.TargetForm.Top < 0 Then
            state.TargetForm.Top = 0
        End If
        state.TargetForm.BackColor = Colors.FormBack

        Dim panel As Panel
        ' Every themed panel is parked just above the form's top edge, so none is visible until
        ' SelectMenuItem moves one below the title bar.
        For Each panel In panels
            With panel
                .Top = .Height * -1 - 1
                .Left = 1
            End With
        Next

        Try

            Dim title As String = SettingsKeys.AppTitle
            If Paths.ShowTitleSuffix Then
                title = title & StringTable.Text439()
            End If
            state.TargetForm.Text = title

            Dim titleBar As Panel = New Panel

            ' AddWindowButtons finds the title bar by this name among the form's top-level
            ' controls, so the two names must stay the same.
            titleBar.Name = StringTable.Text440()
            titleBar.Top = 1
            titleBar.BackColor = Colors.FormBack
            titleBar.Left = 1
            titleBar.Width = state.TargetForm.Width - 2
            titleBar.Height = TitleBarHeight
            titleBar.Visible = True
            state.TargetForm.Controls.Add(titleBar)
            titleBar.BackColor = Colors.FormBack

            Dim textSize As Size
            textSize = TextRenderer.MeasureText(title, New Font(Colors.FontName, 11, FontStyle.Regular))
            TitleBarPanel = New Panel
            TitleBarPanel.Name = StringTable.Text441()
            TitleBarPanel.Top = 0
            TitleBarPanel.Left = 0
            ' The caption block is the text width plus 100, but at least 40% (1/2.5) of the bar.
            ' For example, on a 798-wide bar a 150-pixel title gives 250, which is below 319.2, so
            ' the width becomes Int(319.2) = 319.
            TitleBarPanel.Width = textSize.Width + 100
            If TitleBarPanel.Width < titleBar.Width / 2.5 Then
                TitleBarPanel.Width = Int(titleBar.Width / 2.5)
            End If
            TitleBarPanel.Height = TitleBarHeight
            TitleBarPanel.BackColor = Colors.TitleBack
            TitleBarPanel.Visible = True
            ' MouseDown is wired on the outer bar, the caption block and the label, so a press on
            ' any of the three layers reaches the same FormState.
            AddHandler TitleBarPanel.MouseDown, AddressOf state.TitlePanel_MouseDown
            titleBar.Controls.Add(TitleBarPanel)

            Dim caption As Label = New Label

            caption.Name = StringTable.Text442()
            caption.AutoSize = True
            caption.Top = 7
            caption.Left = 13
            caption.Visible = True
            caption.BackColor = Color.Transparent
            caption.ForeColor = Colors.TitleFore
            caption.Font = New Font(Colors.FontName, 11, FontStyle.Regular)
            caption.Text = title
            AddHandler caption.MouseDown, AddressOf state.TitleLabel_MouseDown
            TitleBarPanel.Controls.Add(caption)

            AddHandler titleBar.MouseDown, AddressOf state.TitleBar_MouseDown

            ' The form's Paint event also goes to this FormState, which keeps the state object
            ' alive for as long as the form holds the handler.
            AddHandler state.TargetForm.Paint, AddressOf state.Form_Paint


        Catch ex As Exception
            ' One Try covers the whole title-bar build, so a failure part way through can leave a
            ' partial title bar attached to the form.
            LogError(StringTable.Text443(), ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Adds close and minimize picture boxes at the right end of the title bar, packed right to
    ''' left, so an omitted close button lets minimize take the rightmost slot. Both handler objects
    ''' share one ButtonContext that holds the form.
    ''' </summary>
    Public Sub AddWindowButtons(ByVal form As Form, ByVal showClose As Boolean, ByVal showMinimize As Boolean)
        Dim context As ButtonContext
        context = New ButtonContext

        context.TargetForm = form
        Dim titleBar As Panel

        Try
            ' If this lookup throws, for example because the named control isn't a Panel, the
            ' error is logged and shown, and End stops the whole program.
            titleBar = context.TargetForm.Controls(StringTable.Text440())
        Catch ex As Exception
            LogError(StringTable.Text444(), ex.Message)
            MsgBox(StringTable.Text445() & ex.Message, MsgBoxStyle.Critical)
            End
        End Try

        Dim buttonLeft As Integer = 0
        Try
            ' If no control has that name the lookup gives Nothing; reading Width then fails, is
            ' logged, and buttons are placed from 0.
            buttonLeft = titleBar.Width
        Catch ex As Exception
            LogError(StringTable.Text446(), ex.Message)
        End Try


        If showClose Then

            Try


                Dim handlers As ButtonContext.CloseButtonHandlers
                handlers = New ButtonContext.CloseButtonHandlers
                handlers.Context = context


                ' Each button takes ButtonWidth from the current position. For example, with a
                ' 798-wide bar and ButtonWidth 46, close sits at 752 and minimize at 706.
                buttonLeft = buttonLeft - ButtonWidth

                handlers.Button = New PictureBox

                handlers.Button.Name = StringTable.Text447()
                handlers.Button.Width = ButtonWidth
                handlers.Button.Height = TitleBarHeight
                handlers.Button.Top = 0
                handlers.Button.Left = buttonLeft

                handlers.Button.Image = CloseIcon

                handlers.Button.Visible = True
                AddHandler handlers.Button.MouseEnter, AddressOf handlers.Button_MouseEnter
                AddHandler handlers.Button.MouseLeave, AddressOf handlers.Button_MouseLeave
                AddHandler handlers.Button.Click, AddressOf handlers.Button_Click

                titleBar.Controls.Add(handlers.Button)
                ' KeyPreview lets the form see key presses before the focused control, so the
                ' close handler's KeyDown fires wherever focus is.
                context.TargetForm.KeyPreview = True
                AddHandler context.TargetForm.KeyDown, AddressOf handlers.Form_KeyDown

            Catch ex As Exception
                LogError(StringTable.Text448(), ex.Message)
            End Try
        End If

        If showMinimize Then
            Try
                Dim handlers As ButtonContext.MinimizeButtonHandlers
                handlers = New ButtonContext.MinimizeButtonHandlers
                handlers.Context = context

                buttonLeft = buttonLeft - ButtonWidth
                handlers.Button = New PictureBox

                handlers.Button.Name = StringTable.Text449()
                handlers.Button.Width = ButtonWidth
                handlers.Button.Height = TitleBarHeight
                handlers.Button.Top = 0
                handlers.Button.Left = buttonLeft

                handlers.Button.Image = MinimizeIcon

                handlers.Button.Visible = True
                AddHandler handlers.Button.MouseEnter, AddressOf handlers.Button_MouseEnter
                AddHandler handlers.Button.MouseLeave, AddressOf handlers.Button_MouseLeave
                AddHandler handlers.Button.Click, AddressOf handlers.Button_Click

                titleBar.Controls.Add(handlers.Button)

            Catch ex As Exception
                LogError(StringTable.Text450(), ex.Message)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Translates captions that start with either marker prefix. For themed panels and tab pages
    ''' only direct children are visited, not controls nested inside containers. The form argument
    ''' is not used for the walk.
    ''' </summary>
    Public Sub TranslateControls(ByVal form As Form)

        Dim panel As Panel


        Try
            ' One Try wraps the whole loop, so an exception here skips the remaining panels;
            ' errors inside TranslateControl are caught there and don't stop the loop.
            For Each panel In ThemedPanels
                Dim child As Control
                For Each child In panel.Controls
                    TranslateControl(child)
                Next
            Next
        Catch ex As Exception
            LogError(StringTable.Text451(), ex.Message)
        End Try

        Try
            For Each listView As ListView In ThemedListViews
                ' The loop variable has no type, so Text on a column is resolved at run time.
                Dim column
                For Each column In listView.Columns
                    If column.Text.StartsWith(StringTable.Text221()) Or column.Text.StartsWith(StringTable.Text224()) Then
                        column.Text = Translate(column.Text)
                    End If
                Next
            Next
        Catch ex As Exception
            LogError(StringTable.Text454(), ex.Message)
        End Try


        Try
            For Each tabControl As TabControl In ThemedTabs
                For Each page As TabPage In tabControl.TabPages
                    ' The tab caption is translated before the page's own child controls.
                    If page.Text.StartsWith(StringTable.Text221()) Or page.Text.StartsWith(StringTable.Text224()) Then
                        page.Text = Translate(page.Text)
                    End If
                    For Each child As Control In page.Controls
                        TranslateControl(child)
                    Next

                Next
            Next

        Catch ex As Exception
            LogError(StringTable.Text455(), ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Each type is tested on its own rather than with ElseIf. A LinkLabel is also a Label, so it
    ''' passes two tests; the second sees the already-translated text and translates again only if
    ''' that text still starts with a marker.
    ''' </summary>
    Public Sub TranslateControl(ByVal target As Control)
        Try
            If TypeOf target Is RadioButton Then
                If target.Text.StartsWith(StringTable.Text221()) Or target.Text.StartsWith(StringTable.Text224()) Then
                    target.Text = Translate(target.Text)
                End If
            End If
            If TypeOf target Is Label Then
                If target.Text.StartsWith(StringTable.Text221()) Or target.Text.StartsWith(StringTable.Text224()) Then
                    target.Text = Translate(target.Text)
                End If
            End If
            If TypeOf target Is CheckBox Then
                If target.Text.StartsWith(StringTable.Text221()) Or target.Text.StartsWith(StringTable.Text224()) Then
                    target.Text = Translate(target.Text)
                End If
            End If
            If TypeOf target Is Button Then
                If target.Text.StartsWith(StringTable.Text221()) Or target.Text.StartsWith(StringTable.Text224()) Then
                    target.Text = Translate(target.Text)
                End If
            End If
            If TypeOf target Is LinkLabel Then
                If target.Text.StartsWith(StringTable.Text221()) Or target.Text.StartsWith(StringTable.Text224()) Then
                    target.Text = Translate(target.Text)
                End If
            End If

        Catch ex As Exception
            LogError(StringTable.Text456(), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Colors themed panels, tab pages and their direct children, then styles the given buttons
    ''' like the title bar.
    ''' </summary>
    Public Sub ApplyThemeColors(ByVal form As Form, ByVal buttons() As Button)
        Dim panel As Panel

        For Each panel In ThemedPanels
            Try
                ' Only the BackColor set sits inside the Try; the child loop below is outside it,
                ' so an exception from ThemeControl propagates to the caller.
                panel.BackColor = Colors.FormBack
            Catch ex As Exception
                LogError(StringTable.Text457(), ex.Message)
            End Try
            Dim child As Control
            For Each child In panel.Controls
                ThemeControl(child)
            Next
        Next

        Dim tabControl As TabControl

        For Each tabControl In ThemedTabs
            Try
                ' The tab control itself is transparent while each page gets PageBack, so the page
                ' color is what shows.
                tabControl.BackColor = Color.Transparent

                Dim page As TabPage
                For Each page In tabControl.TabPages
                    page.BackColor = Colors.PageBack
                    Dim pageChild As Control
                    For Each pageChild In page.Controls
                        ThemeControl(pageChild)
                    Next
                Next
            Catch ex As Exception
                LogError(StringTable.Text458(), ex.Message)
            End Try

        Next

        For Each themedButton As Button In buttons
            Try
                themedButton.ForeColor = Colors.TitleFore
                themedButton.BackColor = Colors.TitleBack
                ' UseVisualStyleBackColor = False and a flat style with zero border make BackColor
                ' show as a plain fill.
                themedButton.FlatStyle = FlatStyle.Flat
                themedButton.Font = New Font(Colors.FontName, Colors.FontSize, FontStyle.Regular)
                themedButton.FlatAppearance.BorderSize = 0
                themedButton.UseVisualStyleBackColor = False
            Catch ex As Exception
                LogError(StringTable.Text459(), ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The main window's status line, handed over by the window when it loads.
    ''' </summary>
    Public StatusLine As Label

    ''' <summary>
    ''' The file is read fully into memory and the image is copied into a new Bitmap. The result
    ''' then depends on neither the stream, which is disposed on return, nor the file. Failures are
    ''' logged and give Nothing.
    ''' </summary>
    Private Function LoadImage(ByVal imagePath As String) As Image
        Try
            Using stream As New MemoryStream(File.ReadAllBytes(imagePath))
                Return New Bitmap(Image.FromStream(stream))
            End Using
        Catch ex As Exception
            LogError("LoadImage", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Scales to exactly width by height without keeping the aspect ratio; the caller owns the new
    ''' bitmap.
    ''' </summary>
    Private Function ResizeImage(ByVal source As Bitmap, ByVal width As Integer, ByVal height As Integer) As Bitmap
        Return New Bitmap(source, width, height)
    End Function

    ''' <summary>
    ''' Input-like controls (list box, list view, any TextBoxBase, NumericUpDown) get the list
    ''' colors, and buttons get the control colors. Everything else gets only a foreground color, so
    ''' the parent's background shows through. All get the theme font.
    ''' </summary>
    Public Sub ThemeControl(ByVal target As Control)
        If TypeOf target Is ListBox Or TypeOf target Is ListView Or TypeOf target Is TextBoxBase Or TypeOf target Is NumericUpDown Then
            target.BackColor = Colors.ListBack
            target.ForeColor = Colors.ListFore
        ElseIf TypeOf target Is Button Then
            target.BackColor = Colors.ControlBack
            target.ForeColor = Colors.ControlFore
        Else
            target.ForeColor = Colors.TextColor
        End If
        target.Font = New Font(Colors.FontName, Colors.FontSize, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Only owner, text and title reach the standard message box.
    ''' </summary>
    Public Sub ShowMessage(ByVal owner As Form, ByVal icon As Image, ByVal picture As Image, ByVal title As String, ByVal text As String, ByVal firstButton As String, ByVal secondButton As String, ByVal modal As Boolean)
        MessageBox.Show(owner, text, title)
    End Sub

    ''' <summary>
    ''' A menu item carries its panel in Tag. The chosen item is highlighted and its panel comes
    ''' just under the title bar; the other items and themed panels go back as ShowThemedForm left
    ''' them.
    ''' </summary>
    Public Sub SelectMenuItem(ByVal item As Control, ByVal form As Form)
        ' Every themed panel is parked above the form first, so at most one ends up visible after
        ' the call.
        For Each panel As Panel In ThemedPanels
            panel.Top = panel.Height * -1 - 1
        Next
        For Each menuItem As Control In form.Controls
            ' Only top-level form controls whose Tag is a Panel count as menu items; others keep
            ' their colors.
            If TypeOf menuItem.Tag Is Panel Then
                menuItem.BackColor = Colors.FormBack
                menuItem.ForeColor = Colors.TextColor
            End If
        Next
        item.BackColor = Colors.HighlightBack
        item.ForeColor = Colors.HighlightFore
        ' CType throws if item.Tag is not a Panel, and nothing here catches it; the highlight has
        ' already been applied by then.
        CType(item.Tag, Panel).Top = TitleBarHeight + 1
    End Sub

    ''' <summary>
    ''' StatusLine must already be set, because this assigns to it directly.
    ''' </summary>
    Public Sub ClearStatus()
        StatusLine.Text = StringTable.Text16()
    End Sub

    ''' <summary>
    ''' Every option is looked up through ReadSetting in the same section, with the same default
    ''' returned when the name is absent.
    ''' </summary>
    Public Function GetOption(ByVal name As String) As String
        Return ReadSetting(StringTable.Text16(), name, StringTable.Text5())
    End Function

End Module
