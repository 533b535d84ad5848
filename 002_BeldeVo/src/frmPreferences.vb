' Lets the user view and change preferences kept by the VB registry functions: the data folder,
' the log file location and logging flag, the shared mailbox polling interval, several check-box
' options and a UI theme. frmPreferences_Load fills the theme list and loads the localized strings
' into m_langStrings. Only then does it label the controls and read each stored value; the browse
' buttons also take their help text from that dictionary. cmdOK_Click checks and normalizes the
' folder and log path, writes the settings and closes, while Cancel or Escape closes without
' saving. The theme is saved separately by cmdApply_Click and applied at once to this form and to
' the window in MeParent.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports ElnetoShared.CYSUtil
Imports C1.Win.C1Themes
Imports ElnetoShared
Imports ElnetoInterfaceEngine

Friend Class frmPreferences
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True only while frmPreferences_Load copies stored settings into the controls, so those
    ''' assignments can be told apart from user edits.
    ''' </summary>
    Private m_initializing As Boolean
    Private m_engine As IEngineAPI
    ''' <summary>
    ''' Window passed to YSUtil_SetTheme by cmdApply_Click, so the caller must set it before the
    ''' theme is applied.
    ''' </summary>
    Dim m_MeParent As Object
    ''' <summary>
    ''' Localized text filled in frmPreferences_Load and read by number through
    ''' YSUtil_GetHelpForControl; cleared when the form closes.
    ''' </summary>
    Private m_langStrings As Dictionary(Of String, String)


    Public Property Engine() As IEngineAPI
        Get
            Return m_engine
        End Get
        Set(ByVal Value As IEngineAPI)
            m_engine = Value
        End Set
    End Property
    Public Property MeParent() As Object
        Get
            Return m_MeParent
        End Get
        Set(ByVal Value As Object)
            m_MeParent = Value
        End Set
    End Property
Private Sub cmdAppDataFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAppDataFolder.Click
	Dim sFolder As String
	Dim sHelpString As String
	Dim lParent As Integer
	Dim bOKForFileCabinetFolder As Boolean
	' The window handle lets the folder dialog be owned by this form, and key 92 selects that
	' dialog's help text.
	lParent = Me.Handle.ToInt32
	sHelpString = YSUtil_GetHelpForControl(m_langStrings, 92)
	bOKForFileCabinetFolder = True
    sFolder = YSUtil_ChooseFolder_Display(lParent, sHelpString, bOKForFileCabinetFolder, "")
	' An empty result means no folder was chosen, so the text box keeps its value. Otherwise a
	' trailing backslash is added so the folder can be joined to file names directly, turning
	' "D:\Data" into "D:\Data\".
	If sFolder = "" Then Exit Sub
	If Microsoft.VisualBasic.Right(sFolder, 1) <> "\" Then
		txtAppDataFolder.Text = sFolder & "\"
	Else
		txtAppDataFolder.Text = sFolder
	End If
End Sub

Private Sub cmdChooseLogFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChooseLogFile.Click
	Dim sFolder As String
	Dim sHelpString As String
	Dim lParent As Integer
	Dim bOKForFileCabinetFolder As Boolean
	lParent = Me.Handle.ToInt32
	sHelpString = YSUtil_GetHelpForControl(m_langStrings, 93)
	bOKForFileCabinetFolder = True
    sFolder = YSUtil_ChooseFolder_Display(lParent, sHelpString, bOKForFileCabinetFolder, "")
	' Only a folder is chosen, and the default log file name is always appended, so "D:\Logs"
	' becomes "D:\Logs\" plus that name.
	If sFolder = "" Then Exit Sub
	txtLogFilePathName.Text = sFolder & "\" & "ElnetoSoftwareLog.txt"
End Sub

Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
	Me.Close()
End Sub


'----------------------------------------------------------------------------
Private Function FindLastSlash(ByRef inString As String) As Integer
	On Error GoTo ErrHandler
	Dim lastSlash, startPosition As Integer
	lastSlash = 0
	startPosition = 0
	Do
        ' InStr is 1-based, so the search starts one character past the last match. For
        ' "C:\Logs\x" the result is 8. It returns 0 when there is no path separator or an error occurs.
        startPosition = InStr(startPosition + 1, inString, IO.Path.DirectorySeparatorChar, CompareMethod.Binary)
        If startPosition = 0 Then
            FindLastSlash = lastSlash
            Exit Function
        Else
            lastSlash = startPosition
        End If
	Loop
	
ErrHandler: 
	FindLastSlash = 0
End Function


Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
	On Error GoTo ErrHandler
    Dim sAppDataFolder, sLogFileName, sFilePath As String
    Dim lLastSlashIndex As Integer
    Dim yesNoResult As MsgBoxResult

    ' Values from 1 to 9 ask for confirmation, and No abandons the whole save; 0 and values of 10
    ' or more pass without a prompt.
    If nudSharedMailboxInterval.Value >= 1 And nudSharedMailboxInterval.Value < 10 Then
        yesNoResult = MsgBox("The interval for checking shared mailboxes should be at least 10 seconds.  Are you sure you want this value?", MsgBoxStyle.YesNo, "Warning")
        If yesNoResult = MsgBoxResult.No Then
            Exit Sub
        End If
    End If

    ' An empty box falls back to YSUtil_GetAppDataFolder. For a folder that does not exist, Cancel
    ' abandons the save with nothing written, Yes creates it, and No keeps the path and saves it
    ' anyway.
    If txtAppDataFolder.Text = "" Then
        sAppDataFolder = YSUtil_GetAppDataFolder
    Else
        sAppDataFolder = txtAppDataFolder.Text
        If Not System.IO.Directory.Exists(sAppDataFolder) Then
            yesNoResult = MsgBox("The Application Data Folder path (" & sAppDataFolder & "') cannot be found.  " & _
                "Would you like to create it?", MsgBoxStyle.YesNoCancel, "Path Not Found")
            If yesNoResult = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf yesNoResult = MsgBoxResult.Yes Then
                System.IO.Directory.CreateDirectory(sAppDataFolder)
            End If
        End If
    End If
    ' Settings are written under YSUtil_GetAppTitle with the same key names frmPreferences_Load
    ' reads, so renaming a key on one side loses the stored value.
    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AppDataFolder", sAppDataFolder)

    ' The default log name is stripped from the typed path below, and it is kept as the name
    ' whenever no other name is found.
    sLogFileName = "ElnetoSoftwareLog.txt"
    ' Check states are stored as their numeric value, 0 for unchecked and 1 for checked, and
    ' converted back on load because Option Strict is off.
    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "ShowToolbarTitles", chkShowToolbarTitles.CheckState)

    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AllowBackPropagation", chkAllowBackPropagation.CheckState)
    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "SharedMailboxInterval", nudSharedMailboxInterval.Value)

    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "UseNativeOutlookPickFolders", chkUseNativeOutlookPickFolders.CheckState)

    sFilePath = ""
    ' An empty box sends the log to YSUtil_GetDefaultAppDataFolder with the default name.
    If txtLogFilePathName.Text = "" Then
        sFilePath = YSUtil_GetDefaultAppDataFolder()
    Else
        ' Worked example of the log path rules below. "C:\Logs\ElnetoSoftwareLog.txt" loses the
        ' default name in this case-insensitive Replace, ends in "\", and keeps the default name.
        ' "C:\Logs\my.log" gives slash index 8, folder "C:\Logs\" and name "my.log". "C:\Logs"
        ' gives the name "Logs", which has no dot, so the folder becomes "C:\Logs\" with the
        ' default name. "my.log" has no slash, so the default folder is used.
        sFilePath = Replace(txtLogFilePathName.Text, sLogFileName, "", 1, -1, CompareMethod.Text)
        ' if path does not end in the path separator
        If Microsoft.VisualBasic.Right(sFilePath, 1) <> IO.Path.DirectorySeparatorChar Then
            ' we will discard what the user entered except for the part after the last separator
            lLastSlashIndex = FindLastSlash(sFilePath)
            If lLastSlashIndex = 0 Then
                sFilePath = YSUtil_GetDefaultAppDataFolder()
            Else
                sLogFileName = Mid(sFilePath, lLastSlashIndex + 1)
                ' if there is no "." in LogFileName.  Then they typed just the folder path.
                If InStr(1, sLogFileName, ".", CompareMethod.Binary) = 0 Then
                    sFilePath = sFilePath & IO.Path.DirectorySeparatorChar
                    sLogFileName = "ElnetoSoftwareLog.txt"
                Else
                    sFilePath = Mid(sFilePath, 1, lLastSlashIndex)
                    sLogFileName = YSUtil_MakeValidFileName(sLogFileName)
                End If
            End If
        End If
    End If
    ' When YSUtil_MakeFullPath returns False for the chosen folder, the log folder falls back to
    ' YSUtil_GetAppDataFolder and keeps the file name already worked out; the second call's result
    ' is not checked.
    If Not YSUtil_MakeFullPath(sFilePath) Then
        sFilePath = YSUtil_GetAppDataFolder()
        YSUtil_MakeFullPath(sFilePath)
    End If
    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFileWanted", chkLogFileWanted.CheckState)
    ' Folder and name are joined with no separator added, relying on sFilePath already ending in
    ' one.
    SaveSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName", sFilePath & sLogFileName)
	Me.Close()
	Exit Sub
	
' Any error shows its description and leaves the form open, and settings written before the error
' stay saved.
ErrHandler: 
	YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.frmPreferences.cmdOK")
End Sub

Public Function GetLoginName() As String
    ' When My.User.Name comes back empty, the USERNAME environment variable is used instead.
    GetLoginName = My.User.Name
    If GetLoginName = "" Then GetLoginName = Environ("USERNAME")
End Function
Private Sub cmdSendToSupport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSendToSupport.Click
    ' With On Error Resume Next, a failing step is skipped and the rest of the message is still
    ' built.
    On Error Resume Next
    Dim objMsg As Outlook.MailItem
    Dim sFilePathName As String
    Dim sBitNess As String

    Dim sOutlookBitness As String
    MachineInformation.LogMachineInformation(m_engine.olApp)
    objMsg = m_engine.olApp.CreateItem(Outlook.OlItemType.olMailItem)

    ' The path is taken from the text box as currently typed, not from the saved setting, and the
    ' file is attached only if it exists.
    sFilePathName = txtLogFilePathName.Text

    If My.Computer.FileSystem.FileExists(sFilePathName) Then
        objMsg.Attachments.Add(sFilePathName)
    End If

    objMsg.Recipients.Add("TechSupport@helpdesk.example")
    
    ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one.
    If System.IntPtr.Size = 8 Then
        sBitNess = " (64-bit)"
    Else
        sBitNess = " (32-bit)"
    End If
    
    
    If System.Environment.Is64BitProcess Then
        sOutlookBitness = " (64-bit)"
    Else
        sOutlookBitness = " (32-bit)"
    End If
    
    objMsg.Body = "Windows Version: " & My.Computer.Info.OSFullName & sBitNess & _
         vbCrLf & "Outlook Version: " & m_engine.olApp.Version & sOutlookBitness & _
         vbCrLf & "Engine Version: " & My.Application.Info.Version.ToString & sOutlookBitness & _
         vbCrLf & "Language: " & YSUtil_GetHelpForControl(m_langStrings, 1) & vbCrLf & vbCrLf & YSUtil_GetHelpForControl(m_langStrings, 130) & vbCrLf & vbCrLf & YSUtil_GetHelpForControl(m_langStrings, 131)
    objMsg.Subject = "Log File for " & GetLoginName()
    
    ' The message is shown for the user to review and send rather than sent directly.
    objMsg.Display()
    objMsg = Nothing
End Sub

Private Sub frmPreferences_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Dim appDataFolder As String
    Dim themeController As New C1ThemeController()
    Dim themeName As String
    cmbThemePicker.Items.Clear()
    ' Index 0 is always the "(No Theme)" entry, followed by each theme the C1 controller reports.
    Dim themeNames() As String = C1.Win.C1Themes.C1ThemeController.GetThemes()
    cmbThemePicker.Items.Add("(No Theme)")
    For Each themeName In themeNames
        cmbThemePicker.Items.Add(themeName)
    Next
    ' The theme is read and written under the fixed name "ElnetoSoftware", not
    ' YSUtil_GetAppTitle, so this and cmdApply_Click must use the same keys.
    Dim currentTheme As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "ThemeName", "ElnetoOffice2013Gray")
    YSUtil_SetTheme(Me)
    cmbThemePicker.SelectedText = currentTheme

	' The strings must be loaded before SetControlsWithLocalStrings runs and before a browse
	' button asks for help text.
	YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
	Call SetControlsWithLocalStrings()

    m_initializing = True
    ' Each GetSetting default applies only when the key was never saved: toolbar titles on, an
    ' interval of 10 seconds, and the other options off.
    chkShowToolbarTitles.CheckState = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "ShowToolbarTitles", 1)
    chkShowToolbarTitles.Enabled = False

    chkAllowBackPropagation.CheckState = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AllowBackPropagation", 0)
    nudSharedMailboxInterval.Value = CInt(GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "SharedMailboxInterval", 10))

    chkLogFileWanted.CheckState = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFileWanted", 0)

    chkUseNativeOutlookPickFolders.CheckState = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "UseNativeOutlookPickFolders", 0)

    appDataFolder = YSUtil_GetAppDataFolder
	If Microsoft.VisualBasic.Left(appDataFolder, 1) <> "C" Then appDataFolder = YSUtil_GetUserDefaultFolder
    ' The log path and data folder defaults both use the folder picked just above, so a first run
    ' suggests the same place for both.
    txtLogFilePathName.Text = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "LogFilePathName", appDataFolder & "ElnetoSoftwareLog.txt")
    txtAppDataFolder.Text = GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", "AppDataFolder", appDataFolder)
    YSUtil_CenterForm(Me)

    m_initializing = False
End Sub

Private Sub SetControlsWithLocalStrings()
    ' Each number is a key into m_langStrings and must match the language data loaded in
    ' frmPreferences_Load.
    Me.Text = YSUtil_GetHelpForControl(m_langStrings, 125)
    Frame3.Text = YSUtil_GetHelpForControl(m_langStrings, 37)
    chkShowToolbarTitles.Text = YSUtil_GetHelpForControl(m_langStrings, 38)
    chkAllowBackPropagation.Text = YSUtil_GetHelpForControl(m_langStrings, 126)
    chkUseNativeOutlookPickFolders.Text = YSUtil_GetHelpForControl(m_langStrings, 128)
    Frame2.Text = YSUtil_GetHelpForControl(m_langStrings, 40)
    Label2.Text = YSUtil_GetHelpForControl(m_langStrings, 41)
    cmdAppDataFolder.Text = YSUtil_GetHelpForControl(m_langStrings, 42)
    Frame1.Text = YSUtil_GetHelpForControl(m_langStrings, 43)
    chkLogFileWanted.Text = YSUtil_GetHelpForControl(m_langStrings, 44)
    Label1.Text = YSUtil_GetHelpForControl(m_langStrings, 45)
    cmdChooseLogFile.Text = YSUtil_GetHelpForControl(m_langStrings, 46)
    cmdSendToSupport.Text = YSUtil_GetHelpForControl(m_langStrings, 129)
    cmdOK.Text = YSUtil_GetHelpForControl(m_langStrings, 47)
    cmdCancel.Text = YSUtil_GetHelpForControl(m_langStrings, 48)

    ' This replaces the text set from key 126 above, so key 246 is what the user sees.
    chkAllowBackPropagation.Text = YSUtil_GetHelpForControl(m_langStrings, 246)
End Sub

Private Sub frmPreferences_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
          ' Escape goes through cmdCancel_Click, so it closes the form without saving.
          If KeyAscii = Keys.Escape Then
               cmdCancel_Click(cmdCancel, New System.EventArgs())
          End If
          eventArgs.KeyChar = Chr(KeyAscii)
          If KeyAscii = 0 Then
               eventArgs.Handled = True
          End If
End Sub

Private Sub frmPreferences_FormClosed(eventSender As Object, eventArgs As FormClosedEventArgs) Handles Me.FormClosed
    m_engine = Nothing
    m_langStrings = Nothing
End Sub

    Private Sub CmdViewQueue_Click(sender As System.Object, e As System.EventArgs) Handles cmdViewQueue.Click
        Try
            ' The queue window is created and given the four lists only while the field is
            ' Nothing; later clicks leave the open window as it is.
            If m_frmQueueDisplay Is Nothing Then
                m_frmQueueDisplay = New frmQueue
                m_frmQueueDisplay.ListOfSubscribers = m_listOfSubscribers
                m_frmQueueDisplay.ListOfQueuedEvents = m_listOfQueuedEvents
                m_frmQueueDisplay.ListOfQueuedHistory = m_listOfQueuedHistory
                m_frmQueueDisplay.ListOfQueueProcessing = m_listOfQueueProcessing
                m_frmQueueDisplay.Show()
            End If
        Catch ex As Exception
            YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxStyle.OkOnly, "ElnetoSoftware.CmdViewQueue")
        End Try

    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        ' The theme is saved under the fixed name that frmPreferences_Load reads, then applied to
        ' this form and to MeParent.
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "ThemeName", cmbThemePicker.Text)
        YSUtil_SetTheme(Me)
        YSUtil_SetTheme(MeParent)

    End Sub
End Class
