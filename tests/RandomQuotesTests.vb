Imports Xunit
Imports ElnetoInterfaceEngine
Imports ElnetoShared

' RandomQuotes in the engine, on a quotes file of the test's own.
Public Class RandomQuotesTests
    ''' <summary>
    ''' Writes the given lines to a new temp file and returns its path. An empty string becomes a
    ''' blank line, and a blank line separates quotes, so QuotesFile("Alpha one", "", "Beta two")
    ''' holds two one-line quotes. The file is never deleted.
    ''' </summary>
    Private Shared Function QuotesFile(ParamArray lines() As String) As String
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' Three clicks walk a two-quote file: the first inserts Alpha one, the second inserts Beta
    ''' two, and the third wraps back to Alpha one, so the third show has Alpha one twice.
    ''' </summary>
    <Fact>
    Public Sub ButtonInsertsTheNextQuoteAndWrapsToTheFirst()
        Dim host As New HostRun()
        host.SaveSetting("RandomQuotes", "QuotesFile", QuotesFile("Alpha one", "", "Beta two"))
        Dim output As String = host.Run("new mail", "wait 500", "set format text", "set text Hi",
            "click Insert Random Quote", "show", "click Insert Random Quote", "show", "click Insert Random Quote", "show",
            "set to someone@example.com", "send", "open Sent Items 1", "show", "quit")
        ' Splitting on the echoed "> show" makes shown(n) the output after the n-th show command;
        ' shown(0) is everything before the first show.
        Dim shown() As String = output.Split({"> show"}, StringSplitOptions.None)
        Assert.Contains("Alpha one", shown(1))
        Assert.DoesNotContain("Beta two", shown(1))
        Assert.Contains("Beta two", shown(2))
        ' Split's piece count minus one is the number of occurrences: a body holding "Alpha one"
        ' twice splits into three pieces.
        Assert.Equal(2, Split(shown(3), "Alpha one").Length - 1)
        ' ScanningEnabled is off by default: the sent mail gets no quote beyond the three clicked.
        Assert.Equal(2, Split(shown(4), "Alpha one").Length - 1)
        ' YSStartup recorded the module's AddInId.
        Assert.Equal("24", GetAddInId(host))
    End Sub

    ''' <summary>
    ''' Loads the values.xml that holds the RandomQuotes settings under the host's home folder and
    ''' returns the entry named AddInId. First throws if that entry is absent.
    ''' </summary>
    Private Shared Function GetAddInId(host As HostRun) As String
        Dim file As String = Path.Combine(host.HomeFolder, ".mono", "registry", "CurrentUser", "software", "vb and vba program settings", "elnetosoftware - outlook", "randomquotes", "values.xml")
        Return XElement.Load(file).Elements("value").First(Function(v) v.@name = "AddInId").Value
    End Function

    <Fact>
    Public Sub MissingQuotesFileGivesTheModulesMessageAndLogLine()
        Dim host As New HostRun()
        ' This path is never created, so the module must take its file-not-found branch.
        host.SaveSetting("RandomQuotes", "QuotesFile", Path.Combine(host.HomeFolder, "missing.txt"))
        Dim output As String = host.Run("new mail", "wait 500", "click Insert Random Quote", "show", "click OK", "quit")
        ' The expected text embeds the full missing path, including the two spaces after "quote.",
        ' so it must match what the module reports character for character.
        Assert.Contains("message: ""Error: Unable to obtain quote.  Reason: The quotes file (at " & Path.Combine(host.HomeFolder, "missing.txt") & ") cannot be found.""", output)
        Assert.Contains("RandomQuotes.InsertRandomQuote" & vbTab & "Error occurred: Unable to obtain quote.", host.Log)
    End Sub

    <Fact>
    Public Sub SendingANewMailAddsAQuoteInItsFormatButNotToAReply()
        Dim host As New HostRun()
        ' Gives two quotes: "Alpha one", then "Beta {two}" with "C:\three" as one two-line quote.
        ' The braces and backslash force the RTF escaping.
        host.SaveSetting("RandomQuotes", "QuotesFile", QuotesFile("Alpha one", "", "Beta {two}", "C:\three"))
        ' Turns on adding a quote to a new mail when it is sent; the first test relies on this
        ' being off.
        host.SaveSetting("RandomQuotes", "ScanningEnabled", "1")
        ' Sends five mails (HTML, RTF, text, text with an "-----Original Message" line, and a
        ' reply), and Sent Items n is read back as the n-th one sent.
        Dim output As String = host.Run(
            "new mail", "wait 500", "set subject H", "set to a@example.com", "set format html", "set html <html><body>Hi</body></html>", "send",
            "new mail", "wait 500", "set subject R", "set to a@example.com", "set format rtf", "set rtf {\rtf1 Hi}", "send",
            "new mail", "wait 500", "set subject T", "set to a@example.com", "set format text", "set text Hi", "send",
            "new mail", "wait 500", "set subject M", "set to a@example.com", "set format text", "set text Hi\n-----Original Message\nold", "send",
            "deliver Inbox Question", "click Reply", "wait 500", "set text Answer", "send",
            "open Sent Items 1", "show", "close", "open Sent Items 2", "show", "close", "open Sent Items 3", "show", "close",
            "open Sent Items 4", "show", "close", "open Sent Items 5", "show", "close", "quit")
        Dim shown() As String = output.Split({"> show"}, StringSplitOptions.None)
        ' The quotes are taken in turn; in RTF, braces and backslashes are escaped and each line
        ' of the quote is a paragraph.
        Assert.Matches("html: <html><body>Hi<br><br><pre>Alpha one\r?\n</pre></Body></html>", shown(1))
        ' In the regex, \\ matches one backslash and \{ matches a brace. The expected RTF is
        ' therefore Hi\par, Beta \{two\}\par, C:\\three\par, and an extra \par before the closing
        ' brace.
        Assert.Matches("rtf: \{\\rtf1 Hi\\par\r?\nBeta \\\{two\\\}\\par\r?\nC:\\\\three\\par\r?\n\\par\}", shown(2))
        ' The third mail wraps back to the first quote.
        Assert.Matches("text: Hi\r?\n\r?\nAlpha one", shown(3))
        ' With an "-----Original Message" line in the body, the quote goes before that line,
        ' followed by blank lines, instead of at the end.
        Assert.Matches("text: Hi\r?\nBeta \{two\}\r?\nC:\\three\r?\n\r?\n\r?\n-----Original Message", shown(4))
        Assert.Contains("subject: RE: Question", shown(5))
        Assert.DoesNotMatch("Alpha one|Beta", shown(5))
    End Sub

    <Fact>
    Public Sub SettingsPanelAppliesItsSettings()
        ' Loads the panel by reflection from RandomQuotesProp.dll beside the test binaries. That
        ' DLL must be copied to the output folder, and CType throws if UC1 doesn't implement
        ' IModulePropAPI.
        Dim panel As IModulePropAPI = CType(Reflection.Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "RandomQuotesProp.dll")).CreateInstance("RandomQuotesProp.UC1"), IModulePropAPI)
        ' PanelHost only counts OnStatusChange calls, which the panel makes on it late-bound.
        Dim host As New PanelHost()
        panel.SetHost(host)
        panel.LoadValues()
        ' Loading values must not count as a user change.
        Assert.False(panel.Dirty)
        Dim boxes = CType(panel, System.Windows.Forms.Control).Controls
        ' Single throws unless the panel has exactly one check box. The user-name box is taken to
        ' be the last text box in Controls.
        Dim scanning = boxes.OfType(Of System.Windows.Forms.CheckBox)().Single()
        scanning.Checked = Not scanning.Checked
        Dim userName = boxes.OfType(Of System.Windows.Forms.TextBox)().Last()
        ' A fresh GUID makes the name differ from any earlier saved value, so the check after
        ' Apply can't pass on a stale setting.
        userName.Text = "Tester " & Guid.NewGuid().ToString("N")
        Assert.True(panel.Dirty)
        Assert.True(host.StatusChanges > 0)
        panel.Apply()
        Assert.False(panel.Dirty)
        Assert.Equal(userName.Text, GetSetting(CYSUtil.YSUtil_GetAppTitle, "RandomQuotes", "UserName"))
        ' Scanning is stored as "1" or "0" under the application title that CYSUtil returns.
        Assert.Equal(If(scanning.Checked, "1", "0"), GetSetting(CYSUtil.YSUtil_GetAppTitle, "RandomQuotes", "ScanningEnabled"))
    End Sub

    Public Class PanelHost
        ''' <summary>
        ''' Incremented on each late-bound call from the panel; the test only needs it above zero.
        ''' </summary>
        Public StatusChanges As Integer
        Public Sub OnStatusChange()
            StatusChanges += 1
        End Sub
    End Class
End Class

' FetchQuote's rules, as its own comment gives them.
Public Class FetchQuoteTests
    ''' <summary>
    ''' xUnit creates a new class instance per test, so each test gets its own module, used without
    ''' YSStartup.
    ''' </summary>
    Private ReadOnly m_module As New RandomQuotes.CRandomQuotes()

    Private Function Fetch(file As String) As String
        Return m_module.FetchQuote(file)
    End Function

    ''' <summary>
    ''' QuotesIndex is the 1-based line where the next quote starts, as the assertions trace. It
    ''' persists between runs, so each test sets it first.
    ''' </summary>
    Private Shared Function Index() As String
        Return GetSetting(CYSUtil.YSUtil_GetAppTitle, "RandomQuotes", "QuotesIndex")
    End Function

    <Fact>
    Public Sub CommentExampleThenTheLastOneLineQuoteThenTheFirstAgain()
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllLines(file, {"A", "B", "", "C"})
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "RandomQuotes", "QuotesIndex", "1")
        Assert.Equal("A" & vbCrLf & "B" & vbCrLf, Fetch(file))
        Assert.Equal("4", Index())
        ' C is the last quote in the file, so after it the index returns to 1.
        Assert.Equal("C" & vbCrLf, Fetch(file))
        Assert.Equal("1", Index())
        Assert.Equal("A" & vbCrLf & "B" & vbCrLf, Fetch(file))
    End Sub

    <Fact>
    Public Sub ARunOfBlankLinesSeparatesOneQuote()
        Dim file As String = Path.GetTempFileName()
        ' A run of blank lines, including the whitespace-only "  ", separates only one quote, with
        ' no empty quotes between.
        System.IO.File.WriteAllLines(file, {"A", "", "  ", "", "B", "", "C"})
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, "RandomQuotes", "QuotesIndex", "1")
        Assert.Equal("A" & vbCrLf, Fetch(file))
        Assert.Equal("B" & vbCrLf, Fetch(file))
        Assert.Equal("C" & vbCrLf, Fetch(file))
    End Sub

    <Fact>
    Public Sub MissingFileGivesNotFound()
        ' A random name that can't exist yields the literal "Not Found" instead of an exception.
        Assert.Equal("Not Found", Fetch(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")))
    End Sub
End Class
