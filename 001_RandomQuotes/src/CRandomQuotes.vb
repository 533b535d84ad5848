' Adds quotes from a text file to Outlook messages, as a module driven by a host engine through
' IModuleAPI callbacks. The engine passes itself to YSStartup, which keeps it in m_engine; the
' other callbacks that use m_engine depend on that having happened, and YSShutdown clears it.
' Opening an explorer subscribes the module to message-creation events, which YSItemEvent handles
' by inserting a quote into the body by editor format. Opening an inspector adds a button and an
' Actions menu entry whose actions call InsertRandomQuote. Both paths get text from FetchQuote,
' which keeps its place in the file in the registry, so successive calls walk through the quotes
' in order.
Imports System.Runtime.InteropServices
Imports ElnetoInterfaceEngine
Imports HookLibrary
Imports System.IO
Imports Redemption
Imports Microsoft.Office.Interop
Imports ElnetoShared

''' <summary>
''' The ProgId fixes the COM name under which this class is registered and can be created by name.
''' </summary>
<ProgId("CRandomQuotes_NET.CRandomQuotes")> _
Public Class CRandomQuotes
    Implements IModuleAPI

    ' Register the addin ID with the Engine
    Private Const m_addInId = 24
    ''' <summary>
    ''' Registry section for every setting read or written here (UserName, AddInId, ScanningEnabled,
    ''' QuotesFile, QuotesIndex), and the section name given to the shutdown log entry.
    ''' </summary>
    Private Const m_section As String = "RandomQuotes"
    ''' <summary>
    ''' Returned as FriendlyName and used as the title of the message boxes that report a missing
    ''' quotes file.
    ''' </summary>
    Private Const m_friendlyName As String = "Random Quotes"
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ' The interaction with the Engine is exposed with the variable "m_engine"
    Public m_engine As IEngineAPI

    ''' <summary>
    ''' Drops the engine reference, as YSShutdown also does.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        ' Release our reference to the Engine
        m_engine = Nothing
    End Sub

    Private ReadOnly Property [Key]() As String Implements IModuleAPI.Key
        Get
            ' The Integer constant is implicitly converted, so the key reads "24".
            Key = m_addInId
        End Get
    End Property

    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            RegistryName = m_section
        End Get
    End Property

    Private ReadOnly Property [FriendlyName]() As String Implements IModuleAPI.FriendlyName
        Get
            FriendlyName = m_friendlyName
        End Get
    End Property

    Private ReadOnly Property [User]() As String Implements IModuleAPI.User
        Get
            ' Define the current users name to help identify the success and failure users have with each add-ins.
            User = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserName", "")
        End Get
    End Property


    'Please update this version number whenever a change is made. 
    Private ReadOnly Property [Version]() As String Implements IModuleAPI.Version
        Get
            ' Taken from the assembly's version.
            Version = My.Application.Info.Version.ToString
        End Get
    End Property

    ' Initialize the Object
    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup
        On Error GoTo ErrorHandler

        ' Give ourself a reference to the Engine Module
        If m_engine Is Nothing Then
            ' Only the first engine passed in is kept; later startup calls leave the existing
            ' reference in place.
            m_engine = CType(Engine, IEngineAPI)
        End If

        'Save to the registry that this addinid is installed
        Call SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "AddInId", m_addInId)

        YSStartup = 0
        Exit Function

ErrorHandler:
        Dim theError As String = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(theError, MsgBoxStyle.OkOnly, "RandomQuotes.Startup")
        ' A startup error is logged, then cleared, and the function returns the Integer default 0.
        Err.Clear()
    End Function

    ' Close down this module
    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        ' Do any required cleanup here, but do not try to save settings to the registry!
        On Error GoTo ErrorHandler

        Dim theLog As CLog

        Dim theMAPIUtil As MAPIUtils
        ' A helper object is created by ProgID only to run its Cleanup. If creating it or cleaning
        ' up fails, control jumps to the handler, so the shutdown log entry and the engine release
        ' below are skipped.
        theMAPIUtil = CType(CreateObject("SSOutlook.SSMAPIUtils"), MAPIUtils)
        theMAPIUtil.Cleanup()

        theMAPIUtil = Nothing

        theLog = New CLog
        Call theLog.SaveMessage(m_section, "Shutdown", "RandomQuotes is stopping", False)
        theLog = Nothing

        ' Release our reference to the Engine
        m_engine = Nothing

        Exit Function

ErrorHandler:
        Dim theError As String = "Error ocurred during shutdown.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(theError, MsgBoxResult.Ok, "RandomQuotes.YSShutdown")
        Exit Function
    End Function

    'Recieve messages from other parts of the system, this will probably be modified for your purposes and
    ' to send and receive other messages.
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage

        ' Every message gets the fixed reply "noerror"; its text is not inspected.
        On Error GoTo ErrorHandler
        'Process message here using string "theMessage"
        'Return a response such as No Error
        Return "noerror"

ErrorHandler:
        Dim theError As String = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(theError, MsgBoxResult.Ok, "RandomQuotes.SendMessage")
        Exit Function
    End Function

    Private Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerOpen
        ' Each explorer opening makes a subscription call for eCreateMessage, which is what routes
        ' new messages to YSItemEvent.
        m_engine.YSSubscribeToItemEvent(Me, EventSelectors.EventSelectorType.eCreateMessage, "", "")
    End Function

    Private Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerClose

    End Function

    Private Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerActivate

    End Function

    Private Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate

    End Function

    ''' <summary>
    ''' This method has no Implements clause; the interface's deactivate callback is bound to
    ''' IModuleAPI_YSInspectorDeactivate below.
    ''' </summary>
    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer

    End Function

    Private Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorOpen
        Dim sTitle As String = "Insert Random Quote"
        ' Button and menu entry both use id 1. YSButtonAction and YSMenuAction ignore the id and
        ' both call InsertRandomQuote, so either control does the same thing.
        m_engine.YSAddButtonInspector(Me, 1, 2056, sTitle, False, inspector, "", "")
        m_engine.YSAddMenuInspector(Me, 1, 2056, sTitle, "&Actions", inspector, "", "", "")
    End Function

    Private Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorClose

    End Function

    Private Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorActivate

    End Function

    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate

    End Function

    ''' <summary>
    ''' buttonId and CancelDefault are left untouched; the Integer result is the default 0.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
        InsertRandomQuote()
    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
        InsertRandomQuote()
    End Function

    Private Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction

    End Function

    ''' <summary>
    ''' Inserts a quote into a newly created mail item. It does so only when automatic scanning is
    ''' switched on in the registry and the message is not a reply or forward. The placement rule is
    ''' the same for every format: before an "-----Original Message" marker if one exists, otherwise
    ''' at the end of the body.
    ''' </summary>
    Private Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef Item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent
        On Error GoTo ErrorHandler

        Dim lineNumber As Integer
        Dim body As String
        Dim bodyBefore As String
        Dim bodyAfter As String
        Dim quoteFile As String
        Dim quote As String
        Dim compareSubject As String
        Dim theError As String

        ' The event is never cancelled; a quote is only added.
        Cancel = False
        ' lineNumber records progress and appears in the handler's message, so a failure can be
        ' placed by step.
        lineNumber = 2
        Dim theExtendedMapi As CExtendedMAPIProperties
        Dim editorFormat As CEditorFormat
        Dim theMail As Object
        Dim formatName As String
        Dim position As Integer


        ' With no explorer windows open, nothing is done.
        If (m_engine.olApp.Explorers.Count = 0) Then
            WriteToLog("Connect.ItemSend", "No active explorer present on send")
            Exit Function
        End If

        'Careful with disabling logs in PRODUCTION
        Dim scanningEnabled As Integer = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ScanningEnabled", 0)
        ' ScanningEnabled defaults to 0, so automatic insertion stays off until the setting is
        ' made nonzero.
        If (scanningEnabled = 0) Then
            Exit Function
        End If

        ' Only mail items are handled; other item types fall through to Exit Function.
        If (CYSUtil.OutlookTypeName(Item) = "MailItem") Then
            lineNumber = 8

            theMail = CreateObject("SSOutlook.SSSafeMailItem")
            On Error Resume Next 'this is ok, because the code will still be safe
            ' A failed save is ignored, and normal error handling is restored before the wrapper
            ' is used.
            Call Item.Save()
            Call Err.Clear()
            On Error GoTo ErrorHandler

            theMail.item = Item
            theExtendedMapi = New CExtendedMAPIProperties
            compareSubject = theExtendedMapi.GetNormalizedSubject(theMail)
            theExtendedMapi = Nothing


            Dim subjectPreForw As String = theMail.Subject 'is safe
            ' When the normalized subject differs from the full subject, for example because the
            ' subject carries a prefix the normalized form lacks, the message is treated as a
            ' reply or forward and left unchanged.
            If (compareSubject <> subjectPreForw) Then
                WriteToLog("ItemSend", "This email is a forward or a reply: " & subjectPreForw)
                theMail = Nothing
                Exit Function
            End If

            lineNumber = 12
            quoteFile = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesFile", "Not Found")
            lineNumber = 14
            ' With no QuotesFile setting, quotes.txt in the application directory is used.
            If (quoteFile = "Not Found") Then
                quoteFile = My.Application.Info.DirectoryPath & "\quotes.txt"
            End If

            If (quoteFile <> "Not Found") Then
                lineNumber = 16
                ' FetchQuote advances the stored position as a side effect, so each handled
                ' message uses up one quote.
                quote = FetchQuote(quoteFile)
                lineNumber = 18
                If ((quote <> "Not Found")) Then
                    editorFormat = New CEditorFormat
                    ' The editor format picks the branch: "HTML", "RTF", or any other value, which
                    ' is handled as plain text.
                    formatName = editorFormat.GetEditorFormat(theMail)
                    editorFormat = Nothing

                    If (formatName = "HTML") Then
                        Dim markerPosition As Integer

                        Dim htmlBody As String
                        Dim htmlQuote As String
                        Dim newHtmlBody As String

                        ' The <pre> element keeps the quote's line breaks and spacing when the
                        ' HTML is rendered.
                        htmlQuote = "<pre>" & quote & "</pre>"
                        htmlBody = Item.HTMLBody
                        WriteToLog("ItemSend", "Item.HTMLBody: " & htmlBody)


                        ' InStr is 1-based and returns 0 when the marker is absent.
                        markerPosition = InStr(1, htmlBody, "-----Original Message")

                        If (markerPosition <> 0) Then
                            ' The marker stays at the front of bodyAfter. For a 30-character body
                            ' with the marker at 11, bodyBefore is characters 1 to 10, and
                            ' bodyAfter is the last 30 - 11 + 1 = 20 characters, that is 11 to 30.
                            bodyBefore = Left(htmlBody, markerPosition - 1)
                            bodyAfter = Right(htmlBody, Len(htmlBody) - markerPosition + 1)
                            htmlBody = bodyBefore & htmlQuote & "<br><br>" & bodyAfter
                            WriteToLog("ItemSend", "existing html: " & htmlBody)
                        Else
                            'need position the quote below the original email but above the user's signature
                            lineNumber = 18
                            newHtmlBody = "<br><br>" & htmlQuote & "</Body>"

                            ' CompareMethod.Text makes the match case-insensitive, and a count of
                            ' -1 replaces every occurrence. If no closing body tag exists, the
                            ' body is written back unchanged.
                            htmlBody = Replace(htmlBody, "</Body>", newHtmlBody, 1, -1, CompareMethod.Text)
                            WriteToLog("ItemSend", "new html: " & htmlBody)
                        End If

                        ' The body is read from Item but written through the wrapper.
                        theMail.HTMLBody = htmlBody
                    Else
                        Dim rtfBody As String
                        lineNumber = 30
                        Dim rtfQuote As String

                        ' RTF reads "\", "{" and "}" as markup and a plain line break as nothing, so
                        ' they are escaped and each line of the quote ends its paragraph.
                        rtfQuote = Replace(Replace(Replace(Replace(quote, "\", "\\"), "{", "\{"), "}", "\}"), vbCrLf, "\par" & vbCrLf)
                        If (formatName = "RTF") Then
                            lineNumber = 34
                            ' The text is read once for the marker search, but the slices below
                            ' read RTFBody from the wrapper again.
                            rtfBody = theMail.RTFBody
                            WriteToLog("ItemSend", "Original Body: " & rtfBody)

                            Dim markerPosition As Integer

                            markerPosition = InStr(1, rtfBody, "-----Original Message")

                            If (markerPosition <> 0) Then
                                bodyBefore = Left(theMail.RTFBody, markerPosition - 1)
                                bodyAfter = Right(theMail.RTFBody, Len(theMail.RTFBody) - markerPosition + 1)
                                lineNumber = 36
                                theMail.RTFBody = bodyBefore & "\par" & vbCrLf & rtfQuote & "\par" & bodyAfter
                            Else
                                'need position the quote below the original email but above the user's signature
                                lineNumber = 38
                                ' The last "}" closes the RTF document group, so the quote goes
                                ' just inside it and the brace is added back after "\par". For
                                ' example, "{\rtf1 Hi}" has its last brace at 10, giving "{\rtf1
                                ' Hi\par" & vbCrLf & quote & "\par}".
                                position = InStrRev(theMail.RTFBody, "}")
                                If (position <> 0) Then

                                    bodyBefore = Left(theMail.RTFBody, position - 1)
                                    lineNumber = 40
                                    theMail.RTFBody = bodyBefore & "\par" & vbCrLf & rtfQuote & "\par}"
                                Else

                                    ' With no closing brace, the quote and a closing brace are
                                    ' appended to the whole body.
                                    bodyBefore = theMail.RTFBody
                                    lineNumber = 42
                                    theMail.RTFBody = bodyBefore & "\par" & vbCrLf & rtfQuote & "\par}"
                                End If
                            End If
                            ' Only the RTF branch saves the item explicitly.
                            theMail.Save()
                        Else

                            Dim plainTextBody As String
                            lineNumber = 44
                            Dim markerPosition As Integer

                            ' Plain text is read from Item.Body and written to the wrapper's Body,
                            ' with the same marker slicing as in the HTML branch.
                            markerPosition = InStr(1, Item.Body, "-----Original Message")

                            If (markerPosition <> 0) Then
                                bodyBefore = Left(Item.Body, markerPosition - 1)
                                bodyAfter = Right(Item.Body, Len(Item.Body) - markerPosition + 1)
                                lineNumber = 46
                                theMail.Body = bodyBefore & quote & vbCrLf & vbCrLf & bodyAfter
                                WriteToLog("ItemSend", "existing text: " & bodyBefore & quote & vbCrLf & vbCrLf & bodyAfter)
                            Else
                                lineNumber = 48
                                'need position the quote below the original email but above the user's signature
                                lineNumber = 50
                                plainTextBody = Item.Body & vbCrLf & vbCrLf & quote 'only enter two line breaks, to play with the signature line (now with out lines)
                                theMail.Body = plainTextBody
                                WriteToLog("ItemSend", "new text: " & plainTextBody)
                            End If
                        End If
                        lineNumber = 52
                    End If
                End If
            End If

            ' Releases the wrapper on every path that reaches the end of the mail branch.
            theMail = Nothing
        End If

        Exit Function

ErrorHandler:
        ' The error is shown with the last recorded progress marker, and the function returns 0.
        theError = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(theError, MsgBoxStyle.OkOnly, "RandomQuotes.YSItemEvent")

    End Function

    ''' <summary>
    ''' Forwards to the engine with this module as the source, so it needs m_engine to be set.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub


    ''' <summary>
    ''' Returns the next quote from the file. A quote is a block of non-blank lines ended by a blank
    ''' line or by the end of the file. QuotesIndex holds the 1-based line where the next read
    ''' starts. "Not Found" is assigned before the error handler is armed, so any failure returns
    ''' it.
    ''' </summary>
    Public Function FetchQuote(ByRef quotesFile As String) As String
        FetchQuote = "Not Found"
        On Error GoTo ErrorHandler

        Dim lineNumber As Integer
        Dim bookmarkIndex As Integer
        lineNumber = 2

        ' The stored text, "1" by default, is converted implicitly to Integer.
        bookmarkIndex = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesIndex", "1")

        lineNumber = 4
        Dim textStream As StreamReader

        textStream = New StreamReader(quotesFile)

        lineNumber = 6
        ' Skip the lines of quotes already used. If the file ends before the saved index is
        ' reached, the index goes back to 1 and reading starts again from the top.
        If (bookmarkIndex > 1) Then
            For i As Integer = 1 To bookmarkIndex - 1
                textStream.ReadLine()
                If (textStream.EndOfStream) Then
                    bookmarkIndex = 1
                    textStream.BaseStream.Position = 0
                    textStream.DiscardBufferedData()
                    Exit For
                End If
            Next
        End If

        lineNumber = 8
        Dim reading As Boolean = True
        Dim line As String
        Dim quote As String = ""
        Do While reading
            lineNumber = 10
            line = textStream.ReadLine
            lineNumber = 12
            ' A blank line ends the quote. Following blank lines are counted so the saved index
            ' lands on the next non-blank line. That line is read here but not kept, so the next
            ' call skips to it and reads it again.
            If (Trim(line) = "") Then
                While (Trim(line) = "")
                    bookmarkIndex = bookmarkIndex + 1
                    line = textStream.ReadLine
                    ' ReadLine returns Nothing past the end, and Trim(Nothing) gives "", so a file
                    ' ending in blank lines resets the index to 1.
                    If (textStream.EndOfStream) AndAlso (Trim(line) = "") Then
                        lineNumber = 14
                        reading = False
                        bookmarkIndex = 1
                        Exit While
                    End If
                End While

                reading = False
            Else
                ' Worked case for the lines "A", "B", "", "C" starting at index 1: "A" and "B" are
                ' kept and the blank line moves the index to 4. The next call skips three lines,
                ' reads "C", hits the end of the stream and resets the index to 1.
                quote = quote & line & vbCrLf
                bookmarkIndex = bookmarkIndex + 1
                lineNumber = 16
                If (textStream.EndOfStream) Then
                    lineNumber = 18
                    reading = False
                    bookmarkIndex = 1
                End If
            End If
        Loop

        ' If reading began on blank lines, quote stays empty and "Not Found" is returned, while
        ' the index still moves past the blanks.
        If (Trim(quote) <> "") Then
            FetchQuote = quote
        End If

        lineNumber = 18
        ' The index is saved whether or not a quote was found.
        Call SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesIndex", bookmarkIndex)

        lineNumber = 20
        textStream.Close()

        Exit Function
ErrorHandler:
        Dim theError As String = "Error occurred at line " & lineNumber & "; Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(theError, MsgBoxStyle.OkOnly, "RandomQuotes.FetchQuote")
        Err.Clear()
    End Function


    ''' <summary>
    ''' Manual insertion started by the button or menu. It puts the next quote into the active
    ''' inspector at the point CInspectorText chooses, showing a wait cursor while it works.
    ''' </summary>
    Private Sub InsertRandomQuote()
        On Error GoTo ErrorHandler

        Dim lineNumber As Integer
        lineNumber = 2

        WriteToLog("InsertRandomQuote", "Entering InsertRandomQuote")

        ' The cursor is reset both on the normal exit and in the handler.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim quote As String
        Dim quoteFile As String
        Dim theText As CInspectorText
        Dim result As Boolean

        lineNumber = 4

        lineNumber = 6
        quoteFile = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesFile", "Not Found")
        If (quoteFile = "Not Found") Then
            quoteFile = My.Application.Info.DirectoryPath & "\quotes.txt"
        End If

        If (quoteFile <> "Not Found") Then
            lineNumber = 8
            quote = FetchQuote(quoteFile)
            lineNumber = 9
            ' FetchQuote's sentinel "Not Found" separates success from failure.
            If Not (quote = "Not Found") Then
                lineNumber = 50
                WriteToLog("InsertRandomQuote", "Inserting text: " & quote)

                theText = New CInspectorText
                ' The Boolean reports whether the insertion succeeded; it is only logged.
                result = theText.InsertTextBeforeNextEmailHeader(m_engine.olApp.ActiveInspector(), quote)
                theText = Nothing
                WriteToLog("InsertRandomQuote", "Inserted text: " + result.ToString())
            Else
                ' The plain MsgBox appears only when the file does not exist. The YSUtil message
                ' below is shown whenever no quote was returned.
                If Not (System.IO.File.Exists(quoteFile)) Then
                    MsgBox("Error: Unable to obtain quote.  Reason: The quotes file (at " & quoteFile & ") cannot be found.", vbOKOnly, m_friendlyName)
                End If
                Call CYSUtil.YSUtil_MsgBox("Error occurred: Unable to obtain quote.  Reason: The quotes file (at " & quoteFile & ") cannot be found.", MsgBoxStyle.OkOnly, "RandomQuotes.InsertRandomQuote")
            End If
        Else
            MsgBox("Error: Unable to find quote file.  Reason: The quotes file (at " & quoteFile & ") cannot be found.", vbOKOnly, m_friendlyName)
            Call CYSUtil.YSUtil_MsgBox("Error occurred: Unable to find quote file.  Reason: The quotes file (at " & quoteFile & ") cannot be found.", MsgBoxStyle.OkOnly, "RandomQuotes.InsertRandomQuote")
        End If


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        WriteToLog("InsertRandomQuote", "Leaving InsertRandomQuote")
        Exit Sub
ErrorHandler:
        ' The message includes the quote, which is empty if the failure came before FetchQuote
        ' returned.
        Call CYSUtil.YSUtil_MsgBox("Error occurred on line: " & lineNumber & "; Reason: " & Err.Description & vbCrLf & "Quote: " & quote, MsgBoxStyle.OkOnly, "RandomQuotes.InsertRandomQuote")
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Err.Clear()
    End Sub


End Class
