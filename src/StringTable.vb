' The program's strings, one member each. Working values (paths, keys, switches, colours) hold
' what their callers need; a text only shown to a person or logged returns its own member name.
Namespace Global.Strings
    ''' <summary>
    ''' Every member is a shared function with no parameters, so a caller writes StringTable.TextN()
    ''' without an instance. The numbers have gaps, and several members return the same text, so two
    ''' members with different numbers do not always hold different values.
    ''' </summary>
    Public Class StringTable
        ''' <summary>
        ''' Text2, Text7 and Text8 are lower-case words with no spaces, like the other working keys
        ''' below. An exact lookup finds them only if the stored key is spelled the same. Under the
        ''' default Option Compare Binary, a plain = also needs the same case, so "ZeroSize" would
        ''' not equal "zerosize".
        ''' </summary>
        Public Shared Function Text2() As String
            Return "zerosize"
        End Function
        ''' <summary>
        ''' Text3 and Text5 hold digits as text, not numbers. Compared as strings, "1" equals only
        ''' "1", so "01" or " 1" would not match. CInt or Integer.Parse turns them into 1 and 0.
        ''' </summary>
        Public Shared Function Text3() As String
            Return "1"
        End Function
        Public Shared Function Text5() As String
            Return "0"
        End Function
        Public Shared Function Text7() As String
            Return "maxsize"
        End Function
        Public Shared Function Text8() As String
            Return "minsize"
        End Function
        Public Shared Function Text16() As String
            Return ""
        End Function
        ''' <summary>
        ''' The leading dot matches what Path.GetExtension returns: Path.GetExtension("a.txt") gives
        ''' ".txt", so the two can be compared directly. Under Option Compare Binary, "A.TXT" gives
        ''' ".TXT", which does not equal this value with a plain =.
        ''' </summary>
        Public Shared Function Text31() As String
            Return ".txt"
        End Function
        Public Shared Function Text62() As String
            Return "Text62"
        End Function
        ''' <summary>
        ''' The percent signs let Environment.ExpandEnvironmentVariables replace this token with the
        ''' current user's roaming application data folder. If it is passed to a file API without
        ''' expansion, it is read as a relative folder literally named "%APPDATA%".
        ''' </summary>
        Public Shared Function Text63() As String
            Return "%APPDATA%"
        End Function
        ''' <summary>
        ''' VB string literals have no escape sequences, so "\" is one backslash character. For
        ''' example, "C:\data" &amp; Text64() &amp; "x" gives "C:\data\x". Text437 returns the same
        ''' character.
        ''' </summary>
        Public Shared Function Text64() As String
            Return "\"
        End Function
        Public Shared Function Text65() As String
            Return ""
        End Function
        Public Shared Function Text66() As String
            Return "Text66"
        End Function
        ''' <summary>
        ''' Text67 through Text74 are single lower-case words with no separators. Changing any of
        ''' them changes the name a stored value is looked up by, so values written under the old
        ''' spelling would no longer be found.
        ''' </summary>
        Public Shared Function Text67() As String
            Return "server"
        End Function
        Public Shared Function Text68() As String
            Return "reminderdays"
        End Function
        Public Shared Function Text69() As String
            Return "registered"
        End Function
        Public Shared Function Text70() As String
            Return "subscribed"
        End Function
        Public Shared Function Text71() As String
            Return "substart"
        End Function
        Public Shared Function Text72() As String
            Return "subperiod"
        End Function
        Public Shared Function Text73() As String
            Return "subkey"
        End Function
        Public Shared Function Text74() As String
            Return "subname"
        End Function
        Public Shared Function Text75() As String
            Return "Text75"
        End Function
        Public Shared Function Text76() As String
            Return "renew"
        End Function
        ''' <summary>
        ''' Text77 and Text123 return the same text, as do Text78 and Text125, and editing one
        ''' member of a pair leaves the other unchanged. Each starts with a backslash so it can be
        ''' joined to a folder with &amp;, e.g. "C:\app" &amp; Text78() gives "C:\app\language.txt".
        ''' Path.Combine("C:\app", Text78()) would instead return "\language.txt" alone, because a
        ''' second argument that starts with a backslash counts as rooted.
        ''' </summary>
        Public Shared Function Text77() As String
            Return "\language.subscribed.txt"
        End Function
        Public Shared Function Text78() As String
            Return "\language.txt"
        End Function
        Public Shared Function Text79() As String
            Return "lastwrite"
        End Function
        Public Shared Function Text80() As String
            Return "Text80"
        End Function
        Public Shared Function Text81() As String
            Return "Text81"
        End Function
        Public Shared Function Text82() As String
            Return "reviewstamp"
        End Function
        Public Shared Function Text83() As String
            Return "remindstamp"
        End Function
        ''' <summary>
        ''' Text84 and Text86 both return "feature", so comparing one with the other is always True.
        ''' </summary>
        Public Shared Function Text84() As String
            Return "feature"
        End Function
        ''' <summary>
        ''' This path begins with the hive name, the form that Microsoft.Win32.Registry.GetValue and
        ''' SetValue require. Its last part, AppProperties, is also the folder name under which the
        ''' tests find results.txt.
        ''' </summary>
        Public Shared Function Text85() As String
            Return "HKEY_CURRENT_USER\Software\AppProperties"
        End Function
        Public Shared Function Text86() As String
            Return "feature"
        End Function
        ''' <summary>
        ''' As a Directory.GetFiles search pattern, "*" stands for any run of characters. So "a.tmp"
        ''' and "b.c.tmp" both match this pattern, while "a.txt" does not.
        ''' </summary>
        Public Shared Function Text87() As String
            Return "*.tmp"
        End Function
        Public Shared Function Text88() As String
            Return "Text88"
        End Function
        ''' <summary>
        ''' Program.Main tests index 1 of Environment.GetCommandLineArgs, since index 0 is the
        ''' program's own path. If HandleCommandLine returned False and that argument starts with
        ''' this slash, Main returns before RunStartupChecks, and the window is never run. Every
        ''' switch from Text90 to Text104 starts with it, so "/cleanup" and even an unknown "/xyz"
        ''' take that early return. An argument like "C:\list.txt" goes on to the start checks.
        ''' </summary>
        Public Shared Function Text89() As String
            Return "/"
        End Function
        ''' <summary>
        ''' Text90 to Text104 keep the slash inside the text, so a caller compares the whole
        ''' argument, such as "/reset". Under Option Compare Binary, a plain = is case-sensitive, so
        ''' "/Reset" would not equal this value.
        ''' </summary>
        Public Shared Function Text90() As String
            Return "/setup"
        End Function
        Public Shared Function Text91() As String
            Return "/repair"
        End Function
        Public Shared Function Text92() As String
            Return "/cleanup"
        End Function
        Public Shared Function Text93() As String
            Return "/reset"
        End Function
        Public Shared Function Text94() As String
            Return "/register"
        End Function
        Public Shared Function Text95() As String
            Return "/unregister"
        End Function
        Public Shared Function Text96() As String
            Return "/show"
        End Function
        Public Shared Function Text97() As String
            Return "/options"
        End Function
        Public Shared Function Text98() As String
            Return "/about"
        End Function
        Public Shared Function Text99() As String
            Return "/help"
        End Function
        Public Shared Function Text100() As String
            Return "/welcome"
        End Function
        Public Shared Function Text101() As String
            Return "/review"
        End Function
        Public Shared Function Text102() As String
            Return "/remind"
        End Function
        Public Shared Function Text103() As String
            Return "/exit"
        End Function
        Public Shared Function Text104() As String
            Return "/quit"
        End Function
        ''' <summary>
        ''' This token follows the same rule as Text63. ExpandEnvironmentVariables turns it into the
        ''' user's temporary folder; without that step it is only a literal folder name.
        ''' </summary>
        Public Shared Function Text105() As String
            Return "%TEMP%"
        End Function
        Public Shared Function Text106() As String
            Return "Text106"
        End Function
        ''' <summary>
        ''' VB literals have no escapes, so this is two backslash characters, the start of a UNC
        ''' path such as \\host\share. path.StartsWith(Text107()) is True for that form and False
        ''' for a drive path like "C:\x".
        ''' </summary>
        Public Shared Function Text107() As String
            Return "\\"
        End Function
        Public Shared Function Text108() As String
            Return "Text108"
        End Function
        Public Shared Function Text109() As String
            Return "Text109"
        End Function
        Public Shared Function Text110() As String
            Return "message"
        End Function
        Public Shared Function Text111() As String
            Return "link"
        End Function
        Public Shared Function Text112() As String
            Return "showreminder"
        End Function
        Public Shared Function Text113() As String
            Return "exit"
        End Function
        Public Shared Function Text114() As String
            Return "versionstamp"
        End Function
        Public Shared Function Text115() As String
            Return "firststart"
        End Function
        ''' <summary>
        ''' Programs named by values under this Run key start each time the current user logs on to
        ''' Windows. The path names the same key as Text133, but with the hive leading, as
        ''' Registry.GetValue and SetValue need.
        ''' </summary>
        Public Shared Function Text116() As String
            Return "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run"
        End Function
        Public Shared Function Text117() As String
            Return ""
        End Function
        Public Shared Function Text118() As String
            Return "Text118"
        End Function
        Public Shared Function Text119() As String
            Return "Text119"
        End Function
        Public Shared Function Text120() As String
            Return "signed"
        End Function
        Public Shared Function Text121() As String
            Return "subscription"
        End Function
        Public Shared Function Text122() As String
            Return "filecheck"
        End Function
        Public Shared Function Text123() As String
            Return "\language.subscribed.txt"
        End Function
        Public Shared Function Text124() As String
            Return "Text124"
        End Function
        Public Shared Function Text125() As String
            Return "\language.txt"
        End Function
        Public Shared Function Text126() As String
            Return "Text126"
        End Function
        Public Shared Function Text127() As String
            Return "Text127"
        End Function
        Public Shared Function Text128() As String
            Return "version"
        End Function
        ''' <summary>
        ''' Text129 and Text130 each hold one double-quote character, because VB writes a quote
        ''' inside a literal by doubling it, so """" has length 1. Text129() &amp; "C:\My App\a.exe"
        ''' &amp; Text130() keeps a path with a space as one argument when a command line is split
        ''' on spaces.
        ''' </summary>
        Public Shared Function Text129() As String
            Return """"
        End Function
        Public Shared Function Text130() As String
            Return """"
        End Function
        Public Shared Function Text131() As String
            Return "Text131"
        End Function
        Public Shared Function Text132() As String
            Return "Text132"
        End Function
        ''' <summary>
        ''' With no hive name, this path suits Registry.CurrentUser.OpenSubKey, which opens the same
        ''' key that Text116 names. Passing Text116 there instead would look for a subkey literally
        ''' called "HKEY_CURRENT_USER" and return Nothing.
        ''' </summary>
        Public Shared Function Text133() As String
            Return "Software\Microsoft\Windows\CurrentVersion\Run"
        End Function
        Public Shared Function Text134() As String
            Return "Text134"
        End Function
        Public Shared Function Text135() As String
            Return "Text135"
        End Function
        Public Shared Function Text136() As String
            Return "installtime"
        End Function
        Public Shared Function Text137() As String
            Return "trial"
        End Function
        Public Shared Function Text138() As String
            Return "Text138"
        End Function
        Public Shared Function Text139() As String
            Return "remindlog"
        End Function
        Public Shared Function Text140() As String
            Return "remindmessage"
        End Function
        Public Shared Function Text141() As String
            Return "reminddelete"
        End Function
        Public Shared Function Text142() As String
            Return "trialcheck"
        End Function
        Public Shared Function Text143() As String
            Return "Text143"
        End Function
        Public Shared Function Text144() As String
            Return "Text144"
        End Function
        Public Shared Function Text145() As String
            Return "Text145"
        End Function
        Public Shared Function Text146() As String
            Return "Text146"
        End Function
        Public Shared Function Text147() As String
            Return "expired"
        End Function
        Public Shared Function Text148() As String
            Return "n"
        End Function
        Public Shared Function Text149() As String
            Return "Text149"
        End Function
        Public Shared Function Text150() As String
            Return "Text150"
        End Function
        Public Shared Function Text151() As String
            Return "Text151"
        End Function
        Public Shared Function Text152() As String
            Return "Text152"
        End Function
        Public Shared Function Text153() As String
            Return "Text153"
        End Function
        ''' <summary>
        ''' Text155 and Text415 both return "Arial", so changing the font in one place leaves the
        ''' other unchanged.
        ''' </summary>
        Public Shared Function Text154() As String
            Return "IconBox"
        End Function
        Public Shared Function Text155() As String
            Return "Arial"
        End Function
        Public Shared Function Text156() As String
            Return "Text156"
        End Function
        Public Shared Function Text157() As String
            Return "Text157"
        End Function
        Public Shared Function Text158() As String
            Return "Text158"
        End Function
        Public Shared Function Text159() As String
            Return "Text159"
        End Function
        Public Shared Function Text160() As String
            Return "settings"
        End Function
        Public Shared Function Text161() As String
            Return "value"
        End Function
        ''' <summary>
        ''' Like Text31, this value keeps its leading dot, so Text160() &amp; Text162() gives
        ''' "settings.ini" with no extra separator.
        ''' </summary>
        Public Shared Function Text162() As String
            Return ".ini"
        End Function
        ''' <summary>
        ''' The angle brackets are characters Windows does not allow in file names, so this text
        ''' cannot equal the name of any real file.
        ''' </summary>
        Public Shared Function Text163() As String
            Return "<missing>"
        End Function
        Public Shared Function Text164() As String
            Return "hash"
        End Function
        ''' <summary>
        ''' This value is a single space of length 1: "a" &amp; Text165() &amp; "b" gives "a b".
        ''' </summary>
        Public Shared Function Text165() As String
            Return " "
        End Function
        Public Shared Function Text166() As String
            Return "Text166"
        End Function
        ''' <summary>
        ''' Text221 and Text224 end in an underscore, so name.StartsWith(Text221()) is True for
        ''' "lbl_title" but False for "lblx" or "label1".
        ''' </summary>
        Public Shared Function Text221() As String
            Return "lbl_"
        End Function
        Public Shared Function Text224() As String
            Return "btn_"
        End Function
        ''' <summary>
        ''' From Text396 to Text414, names ending in Back or Fore are mixed with colours in the
        ''' #RRGGBB form. Only some names are followed by a colour: greenFore, redFore and each
        ''' later Fore name have none after them. The order alone therefore does not pair every name
        ''' with a colour.
        ''' </summary>
        Public Shared Function Text396() As String
            Return "blueBack"
        End Function
        ''' <summary>
        ''' Each pair of hex digits is one channel, read by ColorTranslator.FromHtml as red, green,
        ''' blue. Here 1E is 30, 5A is 90 and A8 is 168.
        ''' </summary>
        Public Shared Function Text397() As String
            Return "#1E5AA8"
        End Function
        Public Shared Function Text398() As String
            Return "blueFore"
        End Function
        ''' <summary>
        ''' FF is 255 in all three channels here; Text423 "#000000" has 0 in all three.
        ''' </summary>
        Public Shared Function Text399() As String
            Return "#FFFFFF"
        End Function
        Public Shared Function Text400() As String
            Return "greenBack"
        End Function
        Public Shared Function Text401() As String
            Return "#2E7D32"
        End Function
        Public Shared Function Text402() As String
            Return "greenFore"
        End Function
        Public Shared Function Text403() As String
            Return "redBack"
        End Function
        Public Shared Function Text404() As String
            Return "#B71C1C"
        End Function
        Public Shared Function Text405() As String
            Return "redFore"
        End Function
        Public Shared Function Text406() As String
            Return "purpleBack"
        End Function
        Public Shared Function Text407() As String
            Return "#6A1B9A"
        End Function
        Public Shared Function Text408() As String
            Return "purpleFore"
        End Function
        Public Shared Function Text409() As String
            Return "orangeBack"
        End Function
        Public Shared Function Text410() As String
            Return "#E65100"
        End Function
        Public Shared Function Text411() As String
            Return "orangeFore"
        End Function
        Public Shared Function Text412() As String
            Return "grayBack"
        End Function
        Public Shared Function Text413() As String
            Return "#455A64"
        End Function
        Public Shared Function Text414() As String
            Return "grayFore"
        End Function
        Public Shared Function Text415() As String
            Return "Arial"
        End Function
        ''' <summary>
        ''' Text416 and Text425 start with a backslash, as Text78 does. They must be joined with
        ''' &amp; rather than Path.Combine, e.g. "C:\app" &amp; Text416() gives "C:\app\dark".
        ''' </summary>
        Public Shared Function Text416() As String
            Return "\dark"
        End Function
        Public Shared Function Text417() As String
            Return "#C8D6E5"
        End Function
        ''' <summary>
        ''' Text418 and Text430 return the same colour, so editing one leaves the other as it was.
        ''' </summary>
        Public Shared Function Text418() As String
            Return "#202020"
        End Function
        Public Shared Function Text419() As String
            Return "#505050"
        End Function
        Public Shared Function Text420() As String
            Return "#2B2B2B"
        End Function
        Public Shared Function Text421() As String
            Return "#1E1E1E"
        End Function
        Public Shared Function Text422() As String
            Return "#F4F4F4"
        End Function
        Public Shared Function Text423() As String
            Return "#000000"
        End Function
        Public Shared Function Text424() As String
            Return "#3A6EA5"
        End Function
        Public Shared Function Text425() As String
            Return "\light"
        End Function
        ''' <summary>
        ''' Text426 and Text427 match the endings of the names above: "blue" &amp; Text426() gives
        ''' "blueBack" exactly. "grayFore".EndsWith(Text427()) is True, but the default EndsWith is
        ''' case-sensitive, so "grayfore" would fail.
        ''' </summary>
        Public Shared Function Text426() As String
            Return "Back"
        End Function
        Public Shared Function Text427() As String
            Return "Fore"
        End Function
        Public Shared Function Text428() As String
            Return "#A0A0A0"
        End Function
        Public Shared Function Text429() As String
            Return "#CCE4F7"
        End Function
        Public Shared Function Text430() As String
            Return "#202020"
        End Function
        Public Shared Function Text431() As String
            Return "Text431"
        End Function
        ''' <summary>
        ''' Text432 to Text435 follow the leading-backslash rule of Text78, so Path.Combine(folder,
        ''' Text432()) would lose the folder and return "\minimize.png" alone.
        ''' </summary>
        Public Shared Function Text432() As String
            Return "\minimize.png"
        End Function
        Public Shared Function Text433() As String
            Return "\maximize.png"
        End Function
        Public Shared Function Text434() As String
            Return "\close.png"
        End Function
        Public Shared Function Text435() As String
            Return "\restore.png"
        End Function
        Public Shared Function Text436() As String
            Return "Text436"
        End Function
        Public Shared Function Text437() As String
            Return "\"
        End Function
        Public Shared Function Text438() As String
            Return "x"
        End Function
        Public Shared Function Text439() As String
            Return "Text439"
        End Function
        ''' <summary>
        ''' Text440 to Text442, Text447, Text449 and Text154 are in PascalCase, unlike the
        ''' lower-case keys. A case-sensitive comparison with "titlebar" therefore does not match
        ''' Text440.
        ''' </summary>
        Public Shared Function Text440() As String
            Return "TitleBar"
        End Function
        Public Shared Function Text441() As String
            Return "TitleBlock"
        End Function
        Public Shared Function Text442() As String
            Return "TitleCaption"
        End Function
        Public Shared Function Text443() As String
            Return "Text443"
        End Function
        Public Shared Function Text444() As String
            Return "Text444"
        End Function
        Public Shared Function Text445() As String
            Return "Text445"
        End Function
        Public Shared Function Text446() As String
            Return "Text446"
        End Function
        Public Shared Function Text447() As String
            Return "CloseButton"
        End Function
        Public Shared Function Text448() As String
            Return "Text448"
        End Function
        Public Shared Function Text449() As String
            Return "MinimizeButton"
        End Function
        Public Shared Function Text450() As String
            Return "Text450"
        End Function
        Public Shared Function Text451() As String
            Return "Text451"
        End Function
        Public Shared Function Text454() As String
            Return "Text454"
        End Function
        Public Shared Function Text455() As String
            Return "Text455"
        End Function
        Public Shared Function Text456() As String
            Return "Text456"
        End Function
        Public Shared Function Text457() As String
            Return "Text457"
        End Function
        Public Shared Function Text458() As String
            Return "Text458"
        End Function
        Public Shared Function Text459() As String
            Return "Text459"
        End Function
        ''' <summary>
        ''' The tests read a file of this name, without the backslash, under the AppProperties
        ''' folder of their root folder.
        ''' </summary>
        Public Shared Function Text864() As String
            Return "\results.txt"
        End Function
        ''' <summary>
        ''' "a|b".Split("|"c) gives "a" and "b". A value that itself contains this character splits
        ''' into more parts than were joined.
        ''' </summary>
        Public Shared Function Text934() As String
            Return "|"
        End Function
        Public Shared Function Text950() As String
            Return "Text950"
        End Function
        Public Shared Function Text951() As String
            Return "Text951"
        End Function
        Public Shared Function Text952() As String
            Return "Text952"
        End Function
        ''' <summary>
        ''' The tests pass this same text as the first argument to FormTheme.ReadLongSetting when
        ''' they check a folder's stored count.
        ''' </summary>
        Public Shared Function Text953() As String
            Return "counts"
        End Function
        Public Shared Function Text954() As String
            Return "Text954"
        End Function
        Public Shared Function Text955() As String
            Return "Text955"
        End Function
        Public Shared Function Text956() As String
            Return "Text956"
        End Function
        ''' <summary>
        ''' As a search pattern, "*" alone matches every file name, so no extension or name filter
        ''' applies.
        ''' </summary>
        Public Shared Function Text957() As String
            Return "*"
        End Function
        Public Shared Function Text958() As String
            Return "Text958"
        End Function
        Public Shared Function Text959() As String
            Return "Text959"
        End Function
        Public Shared Function Text960() As String
            Return "Text960"
        End Function
        Public Shared Function Text961() As String
            Return "Text961"
        End Function
    End Class
End Namespace
