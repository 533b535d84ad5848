Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoShared

    ''' <summary>
    ''' The helpers shared by the engine, its windows and its modules: the per-profile settings
    ''' title, the folders, the log message box, paths and file names, language strings, themes
    ''' and hotkeys.
    ''' </summary>
    Public Module CYSUtil

        Private m_appTitle As String = ""
        Private m_section As String = "ElnetoSoftware"

        ' The language strings file of the add-in folder is "<appName>Strings.txt".
        Private Const m_languageFileSuffix As String = "Strings.txt"
        Private Const m_logFileName As String = "ElnetoSoftwareLog.txt"
        Private Const m_defaultTheme As String = "ElnetoOffice2013Gray"

        Private m_themes As Dictionary(Of String, Color())

#Region "Application title and folders"

        ''' <summary>
        ''' Sets the settings title of this profile (for example "ElnetoSoftware - Work") and the
        ''' section under which the engine keeps its own values.
        ''' </summary>
        Public Sub YSUtil_Initialize(ByVal appTitle As String, ByVal section As String)
            m_appTitle = appTitle
            m_section = section
        End Sub

        ''' <summary>
        ''' The settings title of the current profile. Before the engine has called
        ''' YSUtil_Initialize, the profile the engine saved last (CurrentProfile) is used.
        ''' </summary>
        Public Function YSUtil_GetAppTitle() As String
            If m_appTitle <> "" Then Return m_appTitle
            Return GetSetting(m_section, m_section, "CurrentProfile", m_section)
        End Function

        ''' <summary>The section under which the engine keeps its own values.</summary>
        Friend ReadOnly Property Section() As String
            Get
                Return m_section
            End Get
        End Property

        ''' <summary>The default log file, in the application data folder.</summary>
        Friend ReadOnly Property DefaultLogFileName() As String
            Get
                Return m_logFileName
            End Get
        End Property

        ''' <summary>
        ''' The application data folder, ending in the separator: the AppDataFolder setting, or
        ''' the default one. With createIt it is created when missing.
        ''' </summary>
        Public Function YSUtil_GetAppDataFolder(Optional ByVal createIt As Boolean = False) As String
            Dim folder As String = GetSetting(YSUtil_GetAppTitle(), m_section, "AppDataFolder", "")
            If folder = "" Then folder = YSUtil_GetDefaultAppDataFolder()
            folder = WithSeparator(folder)
            If createIt Then YSUtil_MakeFullPath(folder)
            Return folder
        End Function

        ''' <summary>The default application data folder of this user, ending in the separator.</summary>
        Public Function YSUtil_GetDefaultAppDataFolder() As String
            Return WithSeparator(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), m_section))
        End Function

        ''' <summary>
        ''' This user's own data folder, ending in the separator: the default application data
        ''' folder, where the log is kept while no other folder is chosen.
        ''' </summary>
        Public Function YSUtil_GetUserDefaultFolder() As String
            Return YSUtil_GetDefaultAppDataFolder()
        End Function

        ''' <summary>
        ''' This user's temporary folder for the add-in, ending in the separator. With createIt it
        ''' is created when missing.
        ''' </summary>
        Public Function YSUtil_GetUserTempFolder(Optional ByVal createIt As Boolean = False) As String
            Dim folder As String = WithSeparator(Path.Combine(Path.GetTempPath(), m_section))
            If createIt Then YSUtil_MakeFullPath(folder)
            Return folder
        End Function

        ''' <summary>Creates the folder and every missing parent. False when it cannot.</summary>
        Public Function YSUtil_MakeFullPath(ByVal folderPath As String) As Boolean
            Try
                If folderPath = "" Then Return False
                Directory.CreateDirectory(folderPath)
                Return Directory.Exists(folderPath)
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Deletes the folder's files and subfolders, and with keepFolder False the folder too.
        ''' A file that cannot be deleted is left, and the answer is then False.
        ''' </summary>
        Public Function YSUtil_RecursiveDeleteFolder(ByVal folderPath As String, Optional ByVal keepFolder As Boolean = False) As Boolean
            Dim allDeleted As Boolean = True
            If Not Directory.Exists(folderPath) Then Return True
            For Each fileName As String In Directory.GetFiles(folderPath)
                Try
                    File.SetAttributes(fileName, FileAttributes.Normal)
                    File.Delete(fileName)
                Catch
                    allDeleted = False
                End Try
            Next
            For Each subFolder As String In Directory.GetDirectories(folderPath)
                If Not YSUtil_RecursiveDeleteFolder(subFolder, False) Then allDeleted = False
            Next
            If Not keepFolder AndAlso allDeleted Then
                Try
                    Directory.Delete(folderPath)
                Catch
                    allDeleted = False
                End Try
            End If
            Return allDeleted
        End Function

        ''' <summary>
        ''' Makes sure that the add-in folder is one of Outlook's trusted locations for the given
        ''' Office major version (for example "16"), and adds it when it is not.
        ''' </summary>
        Public Sub YSUtil_CheckAndSetTrustFolders(ByVal officeVersion As String)
            Dim locationsKey As RegistryKey = Nothing
            Try
                Dim theFolder As String = WithSeparator(AddInFolder())
                Dim keyName As String = "Software\Microsoft\Office\" & officeVersion.Trim() & ".0\Outlook\Security\Trusted Locations"
                locationsKey = Registry.CurrentUser.CreateSubKey(keyName)
                Dim nextNumber As Integer = 1
                For Each locationName As String In locationsKey.GetSubKeyNames()
                    Using locationKey As RegistryKey = locationsKey.OpenSubKey(locationName)
                        Dim trustedPath As String = CStr(locationKey.GetValue("Path", ""))
                        If String.Compare(WithSeparator(trustedPath), theFolder, StringComparison.OrdinalIgnoreCase) = 0 Then Exit Sub
                    End Using
                    If locationName.StartsWith("Location", StringComparison.OrdinalIgnoreCase) AndAlso IsNumeric(locationName.Substring(8)) Then
                        nextNumber = Math.Max(nextNumber, CInt(locationName.Substring(8)) + 1)
                    End If
                Next
                Using newKey As RegistryKey = locationsKey.CreateSubKey("Location" & nextNumber)
                    newKey.SetValue("Path", theFolder)
                    newKey.SetValue("AllowSubfolders", 1, RegistryValueKind.DWord)
                    newKey.SetValue("Description", "Elneto Software Add-Ins")
                    newKey.SetValue("Date", Now.ToString())
                End Using
            Catch ex As Exception
                YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxStyle.OkOnly, "ElnetoShared.CheckAndSetTrustFolders")
            Finally
                If locationsKey IsNot Nothing Then locationsKey.Close()
            End Try
        End Sub

        ''' <summary>The add-in folder: the folder of these libraries, beside the engine.</summary>
        Friend Function AddInFolder() As String
            Return Path.GetDirectoryName(GetType(CLog).Assembly.Location)
        End Function

        Private Function WithSeparator(ByVal folderPath As String) As String
            If folderPath.EndsWith(Path.DirectorySeparatorChar) OrElse folderPath.EndsWith("\") OrElse folderPath.EndsWith("/") Then
                Return folderPath
            End If
            Return folderPath & Path.DirectorySeparatorChar
        End Function

#End Region

#Region "Messages and objects"

        ''' <summary>
        ''' The logged message: writes the text to the engine's log with its title. It shows no
        ''' box; callers that want one call MsgBox beside it.
        ''' </summary>
        Public Sub YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As Integer = 0, Optional ByVal title As String = "")
            Try
                Dim theLog As New CLog
                theLog.SaveMessage("Message", title, prompt, False)
            Catch
                ' A log that cannot be written loses the message; the caller goes on.
            End Try
        End Sub

        ''' <summary>Releases an Outlook COM object; a managed object needs no release.</summary>
        Public Sub YSUtil_DestroyComObject(ByVal theObject As Object)
            Try
                If theObject IsNot Nothing AndAlso Marshal.IsComObject(theObject) Then
                    Marshal.ReleaseComObject(theObject)
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The Outlook type name of an object, such as "MailItem", "NoteItem" or "Explorer". For
        ''' a COM object TypeName may answer a generic name, so its Class is read instead.
        ''' </summary>
        Public Function OutlookTypeName(ByVal theObject As Object) As String
            If theObject Is Nothing Then Return "Nothing"
            If Not Marshal.IsComObject(theObject) Then Return TypeName(theObject)
            Try
                Select Case CType(theObject.Class, Outlook.OlObjectClass)
                    Case Outlook.OlObjectClass.olApplication : Return "Application"
                    Case Outlook.OlObjectClass.olNamespace : Return "NameSpace"
                    Case Outlook.OlObjectClass.olFolder : Return "MAPIFolder"
                    Case Outlook.OlObjectClass.olExplorer : Return "Explorer"
                    Case Outlook.OlObjectClass.olInspector : Return "Inspector"
                    Case Outlook.OlObjectClass.olAppointment : Return "AppointmentItem"
                    Case Outlook.OlObjectClass.olContact : Return "ContactItem"
                    Case Outlook.OlObjectClass.olDistributionList : Return "DistListItem"
                    Case Outlook.OlObjectClass.olDocument : Return "DocumentItem"
                    Case Outlook.OlObjectClass.olJournal : Return "JournalItem"
                    Case Outlook.OlObjectClass.olMail : Return "MailItem"
                    Case Outlook.OlObjectClass.olNote : Return "NoteItem"
                    Case Outlook.OlObjectClass.olPost : Return "PostItem"
                    Case Outlook.OlObjectClass.olReport : Return "ReportItem"
                    Case Outlook.OlObjectClass.olRemote : Return "RemoteItem"
                    Case Outlook.OlObjectClass.olTask : Return "TaskItem"
                    Case Outlook.OlObjectClass.olTaskRequest : Return "TaskRequestItem"
                    Case Outlook.OlObjectClass.olTaskRequestUpdate : Return "TaskRequestUpdateItem"
                    Case Outlook.OlObjectClass.olTaskRequestAccept : Return "TaskRequestAcceptItem"
                    Case Outlook.OlObjectClass.olTaskRequestDecline : Return "TaskRequestDeclineItem"
                    Case Outlook.OlObjectClass.olMeetingRequest, Outlook.OlObjectClass.olMeetingCancellation,
                         Outlook.OlObjectClass.olMeetingResponseNegative, Outlook.OlObjectClass.olMeetingResponsePositive,
                         Outlook.OlObjectClass.olMeetingResponseTentative : Return "MeetingItem"
                    Case Outlook.OlObjectClass.olSharing : Return "SharingItem"
                    Case Outlook.OlObjectClass.olStorageItem : Return "StorageItem"
                End Select
            Catch
                ' An object without a Class property keeps the name TypeName gives it.
            End Try
            Return TypeName(theObject)
        End Function

#End Region

#Region "Strings, paths and files"

        ''' <summary>
        ''' A GUID made of the MD5 hash of the text, so the same text always gives the same GUID.
        ''' </summary>
        Public Function YSUtil_GetMD5FromStringConvertToGUID(ByVal theText As String) As Guid
            Using md5Hash As MD5 = MD5.Create()
                Return New Guid(md5Hash.ComputeHash(Encoding.UTF8.GetBytes(If(theText, ""))))
            End Using
        End Function

        ''' <summary>
        ''' Creates an empty file with a new name "&lt;prefix&gt;&lt;hex&gt;.tmp" in the user temp folder and
        ''' answers its full path.
        ''' </summary>
        Public Function YSUtil_GetTempFileName(ByVal prefix As String) As String
            Dim folder As String = YSUtil_GetUserTempFolder(True)
            Dim random As New Random()
            Do
                Dim candidate As String = folder & prefix & random.Next(&H10000).ToString("X4") & ".tmp"
                Try
                    Using New FileStream(candidate, FileMode.CreateNew)
                    End Using
                    Return candidate
                Catch ex As IOException When File.Exists(candidate)
                    ' Taken already: try another number.
                End Try
            Loop
        End Function

        ''' <summary>
        ''' The name with every character that a file or folder name cannot hold (folder
        ''' delimiters included) replaced by replacement.
        ''' </summary>
        Public Function YSUtil_NormalizePath(ByVal theName As String, ByVal replacement As String) As String
            Dim result As New StringBuilder()
            For Each c As Char In If(theName, "")
                If AscW(c) < 32 OrElse "\/:*?""<>|".IndexOf(c) >= 0 Then
                    result.Append(replacement)
                Else
                    result.Append(c)
                End If
            Next
            Return result.ToString()
        End Function

        ''' <summary>A file name with the characters a file name cannot hold replaced by "_".</summary>
        Public Function YSUtil_MakeValidFileName(ByVal fileName As String) As String
            Return YSUtil_NormalizePath(fileName, "_")
        End Function

#End Region

#Region "Windows"

        ''' <summary>Puts the form in the middle of the screen it is on.</summary>
        Public Sub YSUtil_CenterForm(ByVal theForm As Object)
            Dim form As Form = TryCast(theForm, Form)
            If form Is Nothing Then Exit Sub
            Dim area As Rectangle = Screen.FromControl(form).WorkingArea
            form.StartPosition = FormStartPosition.Manual
            form.Location = New Point(area.Left + Math.Max(0, (area.Width - form.Width) \ 2),
                                      area.Top + Math.Max(0, (area.Height - form.Height) \ 2))
        End Sub

        ''' <summary>
        ''' Lets the user choose a folder and answers its path, or "" when the dialog is
        ''' cancelled. helpText is the dialog's description, startFolder its first folder.
        ''' </summary>
        Public Function YSUtil_ChooseFolder_Display(ByVal parentHandle As Integer, ByVal helpText As String, ByVal okForFileCabinetFolder As Boolean, ByVal startFolder As String) As String
            Using dialog As New FolderBrowserDialog()
                dialog.Description = helpText
                dialog.ShowNewFolderButton = True
                If startFolder <> "" AndAlso Directory.Exists(startFolder) Then dialog.SelectedPath = startFolder
                Dim owner As Control = Control.FromHandle(New IntPtr(parentHandle))
                Dim answer As DialogResult
                If owner IsNot Nothing Then
                    answer = dialog.ShowDialog(owner)
                Else
                    answer = dialog.ShowDialog()
                End If
                If answer <> DialogResult.OK Then Return ""
                Return dialog.SelectedPath
            End Using
        End Function

        ''' <summary>
        ''' Loads the maker's themes, the colors of a window's background and text, and registers
        ''' them with the theme controller, whose list the Preferences window offers.
        ''' </summary>
        Public Sub YSUtil_InitThemes()
            m_themes = New Dictionary(Of String, Color())(StringComparer.OrdinalIgnoreCase)
            m_themes.Add("ElnetoOffice2013Gray", {Color.FromArgb(225, 225, 225), Color.FromArgb(38, 38, 38)})
            m_themes.Add("Office2013Gray", {Color.FromArgb(240, 240, 240), Color.FromArgb(68, 68, 68)})
            m_themes.Add("Office2013White", {Color.White, Color.FromArgb(38, 38, 38)})
            m_themes.Add("Office2010Blue", {Color.FromArgb(207, 221, 238), Color.FromArgb(21, 66, 139)})
            For Each themeName As String In m_themes.Keys
                C1.Win.C1Themes.C1ThemeController.RegisterTheme(themeName)
            Next
        End Sub

        ''' <summary>
        ''' Gives the window and its controls the colors of the chosen theme (ThemeName). "(No
        ''' Theme)", or a theme that is not loaded, leaves the window's own colors. Input fields
        ''' keep their background and take the theme's text color.
        ''' </summary>
        Public Sub YSUtil_SetTheme(ByVal theForm As Object)
            Dim window As Control = TryCast(theForm, Control)
            If window Is Nothing Then Exit Sub
            If m_themes Is Nothing Then YSUtil_InitThemes()
            Dim colors As Color() = Nothing
            If Not m_themes.TryGetValue(GetSetting(m_section, m_section, "ThemeName", m_defaultTheme), colors) Then Exit Sub
            ApplyTheme(window, colors(0), colors(1))
        End Sub

        Private Sub ApplyTheme(ByVal theControl As Control, ByVal backColor As Color, ByVal foreColor As Color)
            If TypeOf theControl Is DataGridView Then Exit Sub
            If TypeOf theControl Is TextBoxBase OrElse TypeOf theControl Is ListControl OrElse TypeOf theControl Is UpDownBase Then
                theControl.ForeColor = foreColor
                Exit Sub
            End If
            theControl.BackColor = backColor
            theControl.ForeColor = foreColor
            For Each child As Control In theControl.Controls
                ApplyTheme(child, backColor, foreColor)
            Next
        End Sub

#End Region

#Region "Language strings"

        ''' <summary>The language string ids of the About window's controls.</summary>
        Public Enum ControlType
            EditMainAboutForm = 3
            LabelMainTitle = 4
            LabelMainVersions = 5
            GroupMainPriceUpdates = 6
            ButtonMainCheckForUpdates = 7
            LabelMainLastUpdateCheck = 8
            LabelMainLastUpdateCheckValue = 9
            CheckboxMainAutomaticallyCheckForUpdates = 10
            LabelMainAutomaticallyCheckDays = 11
            GroupMainSupport = 12
            LabelMainEmailAddress = 13
            GroupMainReadMe = 14
            ButtonMainViewReadMe = 15
            ButtonMainPrivacyPolicy = 22
            GroupMainVersions = 23
            ButtonMainOK = 24
        End Enum


        ''' <summary>
        ''' Reads the language strings file of the add-in folder, "&lt;appName&gt;Strings.txt": one
        ''' entry a line, "id=text" (id 1 is the language's name). langStrings gets a new list
        ''' keyed by id; a missing file gives an empty list and a logged message.
        ''' </summary>
        Public Sub YSUtil_LoadLanguageStrings(ByRef langStrings As Dictionary(Of String, String), ByVal appName As String)
            langStrings = New Dictionary(Of String, String)
            Dim fileName As String = Path.Combine(AddInFolder(), appName & m_languageFileSuffix)
            If Not File.Exists(fileName) Then
                YSUtil_MsgBox("Error occurred.  Reason: The language strings file (" & fileName & ") cannot be found.", MsgBoxStyle.OkOnly, "ElnetoShared.LoadLanguageStrings")
                Exit Sub
            End If
            For Each line As String In File.ReadAllLines(fileName, Encoding.UTF8)
                Dim equalsAt As Integer = line.IndexOf("="c)
                If equalsAt <= 0 Then Continue For
                langStrings(line.Substring(0, equalsAt).Trim()) = line.Substring(equalsAt + 1)
            Next
        End Sub

        ''' <summary>The text of the id in the loaded strings, or "" when it has none.</summary>
        Public Function YSUtil_GetHelpForControl(ByVal langStrings As Dictionary(Of String, String), ByVal id As Integer) As String
            Return YSUtil_GetHelpForControl(langStrings, CStr(id))
        End Function

        ''' <summary>The text under the key (an id or a control's name), or "" when it has none.</summary>
        Public Function YSUtil_GetHelpForControl(ByVal langStrings As Dictionary(Of String, String), ByVal key As String) As String
            Dim text As String = Nothing
            If langStrings Is Nothing OrElse key Is Nothing Then Return ""
            If langStrings.TryGetValue(key, text) Then Return text
            Return ""
        End Function

#End Region

#Region "Hotkeys"

        ''' <summary>
        ''' The hotkey as the user reads it, modifiers first: "Ctrl+Alt+Q", "Shift+F7", "Ctrl+1".
        ''' No hotkey, or one without key or modifier, reads "None".
        ''' </summary>
        Public Function YSUtil_GetHotkeyDisplayText(ByVal hotkey As HookLibrary.KeyStroke) As String
            If hotkey Is Nothing Then Return "None"
            Dim parts As New List(Of String)
            If hotkey.Ctrl Then parts.Add("Ctrl")
            If hotkey.Alt Then parts.Add("Alt")
            If hotkey.Shift Then parts.Add("Shift")
            Select Case hotkey.KeyCode
                Case Keys.None
                Case Keys.D0 To Keys.D9
                    parts.Add(ChrW(AscW("0"c) + (hotkey.KeyCode - Keys.D0)))
                Case Else
                    parts.Add(hotkey.KeyCode.ToString())
            End Select
            If parts.Count = 0 Then Return "None"
            Return String.Join("+", parts)
        End Function

        ''' <summary>
        ''' The hotkey that a stroke text names, in the form the keyboard hook saves it
        ''' ("Ctrl+Alt+Q").
        ''' </summary>
        Public Function YSUtil_ConvertToHotkey(ByVal stroke As String) As HookLibrary.KeyStroke
            Return HookLibrary.Keys.KeyStrokeText.Parse(stroke)
        End Function

#End Region

    End Module

End Namespace
