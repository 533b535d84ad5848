' An About dialog that shows version details and lets the user view and change automatic update
' settings, kept in the VB GetSetting/SaveSetting store under the application title. The caller
' must set Engine and the auto-update flag before the form loads, because Load reads the version
' text from the engine and decides which update controls are active. On load the form applies the
' theme, loads language strings, fills captions, then reads stored settings. Edits to the checkbox
' and the day count are saved as their events fire. Closing the form drops the engine and string
' references.
Option Strict Off
Option Explicit On
Imports ElnetoInterfaceEngine
Imports System.Windows.Forms
Imports ElnetoShared.CYSUtil

Partial Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays Nothing until the Engine property is set; Load, Check Now and RefreshLicenseSettings
    ''' dereference it inside error handlers.
    ''' </summary>
    Private m_engine As IEngineAPI
    Private m_errorloading As Boolean
    Private m_licenseValid As Boolean
    Private m_registrationEnabled As Boolean
    ''' <summary>
    ''' Comes from the caller, but Load forces it False when the stored AutoUpdatesAllowed setting
    ''' is false.
    ''' </summary>
    Private m_autoUpdateEnabled As Boolean
    ''' <summary>
    ''' Filled by YSUtil_LoadLanguageStrings during Load and read by SetControlsWithLocalStrings, so
    ''' it must be loaded first.
    ''' </summary>
    Private m_langStrings As Dictionary(Of String, String)

    Public Property Engine() As IEngineAPI
        Get
            Engine = m_engine
        End Get
        Set(ByVal value As IEngineAPI)
            m_engine = value
        End Set
    End Property

    Public WriteOnly Property SetRegistrationEnabled() As Boolean
        Set(ByVal value As Boolean)
            m_registrationEnabled = value
        End Set
    End Property

    Public WriteOnly Property SetAutoUpdateEnabled() As Boolean
        Set(ByVal value As Boolean)
            m_autoUpdateEnabled = value
        End Set
    End Property


    Private Sub chkAutoUpdates_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAutoUpdates.CheckStateChanged
        ' Stores the CheckState as integer text (0 unchecked, 1 checked, 2 indeterminate), which
        ' Load turns back with CInt.
        SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AutoUpdates", CStr(chkAutoUpdates.CheckState))

    End Sub

    ''' <summary>
    ''' Win32 registry access rights, root key handle, result code and value type codes for the
    ''' advapi32 declarations below.
    ''' </summary>
    Private Const READ_CONTROL As Integer = &H20000
    Private Const KEY_QUERY_VALUE As Integer = &H1
    Private Const KEY_SET_VALUE As Integer = &H2
    Private Const KEY_CREATE_SUB_KEY As Integer = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Private Const KEY_NOTIFY As Integer = &H10
    Private Const KEY_CREATE_LINK As Integer = &H20
    Private Const KEY_ALL_ACCESS As Double = 131135
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const ERROR_SUCCESS As Short = 0
    Private Const REG_SZ As Short = 1 'Unicode nul terminated String
    Private Const REG_DWORD As Short = 4 ' 32-bit number

    ''' <summary>
    ''' Registry key paths and value names for the location of the shared system information tool.
    ''' </summary>
    Private Const gREGKEYSYSINFOLOC As String = "SOFTWARE\Microsoft\Shared Tools Location"
    Private Const gREGVALSYSINFOLOC As String = "MSINFO"
    Private Const gREGKEYSYSINFO As String = "SOFTWARE\Microsoft\Shared Tools\MSINFO"
    Private Const gREGVALSYSINFO As String = "PATH"

    Private Declare Function RegOpenKeyEx Lib "advapi32"  Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Private Declare Function RegQueryValueEx Lib "advapi32"  Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32" (ByVal hKey As Integer) As Integer

    ''' <summary>
    ''' With the "OPEN" verb, ShellExecute hands a URL or file to its associated program; show
    ''' command 1 is SW_SHOWNORMAL.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer


    Private Sub lblKBLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblKBLink.LinkClicked
        ShellExecute(Me.Handle.ToInt32(), "OPEN", "https://www.ElnetoSoftware.com/KB", "", "", 1)
    End Sub

    Private Sub txtUpdateFrequencyInDays_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtUpdateFrequencyInDays.Validating
        ' Cancel is copied and written back unchanged, so this validation never keeps focus in the
        ' box.
        Dim Cancel As Boolean = eventArgs.Cancel

        ' Non-numeric text is not saved but stays in the box; CInt rounds decimals to even, so
        ' "7.5" is stored as "8" and "6.5" as "6".
        If IsNumeric(txtUpdateFrequencyInDays.Text) Then
            SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "UpdateFrequencyInDays", CStr(CInt(txtUpdateFrequencyInDays.Text)))
        End If

        eventArgs.Cancel = Cancel
    End Sub

    Private Sub cmdCheckNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCheckNow.Click
        On Error GoTo UICheckNowError
        ' After the engine finishes its check, the label reads LastUpdateCheck again, so any time
        ' stored during the check appears, or "Never" if none exists.
        m_engine.YSSendMessageToModule("engine", "CheckForUpdatesWithProgress")

        Me.lblLastCheck.Text = GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "LastUpdateCheck", "Never")
        Exit Sub
UICheckNowError:

        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "frmAbout.cmdCheckNow")
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()

    End Sub

    Private Sub cmdPrivacyPolicy_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdPrivacyPolicy.Click

        ShellExecute(Me.Handle.ToInt32(), "OPEN", "https://www.ElnetoSoftware.com/Outlook/Privacy.asp", "", "", 1)
    End Sub

    Private Function IsOnline() As Boolean

        ' Reports only whether any network connection is up, not whether a given server can be
        ' reached.
        IsOnline = My.Computer.Network.IsAvailable

    End Function

    Private Sub cmdViewReadMe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdViewReadMe.Click
        ' The ReadMe path is built from the application's install directory, so it opens only if
        ' the Help folder sits beside the executable.
        ShellExecute(Me.Handle.ToInt32(), "OPEN", My.Application.Info.DirectoryPath & "\Help\ReadMe.rtf", "", "", 1)

    End Sub

    Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error GoTo UIFormError

        ' Theme first, then strings, then captions; SetControlsWithLocalStrings needs
        ' m_langStrings filled.
        YSUtil_SetTheme(Me)

        YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
        SetControlsWithLocalStrings()

        ' Fails if Engine was never set; the error jumps to the handler and skips the rest of the
        ' setup below.
        Me.txtDetails.Value = m_engine.YSGetVersion("", False)
        YSUtil_CenterForm(Me)

        lblEngineVersionNumber.Text = My.Application.Info.Version.ToString & " (" & System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion & ")"

        ' The default is "True", so a missing setting keeps the caller's choice and only a stored
        ' false turns updates off.
        If Not CBool(GetSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "AutoUpdatesAllowed", CStr(True))) = True Then
            m_autoUpdateEnabled = False
        End If

        ' When updates are off, the checkbox and day count are greyed but Check Now stays usable;
        ' the stored checkbox defaults to 0 here and to 1 in the other branch, and the day count
        ' defaults to 90 in both.
        If Not m_autoUpdateEnabled Then
            Me.chkAutoUpdates.Enabled = False
            Me.cmdCheckNow.Enabled = True
            Me.lblLastCheckStr.Enabled = True
            Me.lblLastCheck.Enabled = True
            ' Replaces the placeholder caption that SetControlsWithLocalStrings put in this label.
            Me.lblLastCheck.Text = GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "LastUpdateCheck", "Never")

            Me.chkAutoUpdates.CheckState = CInt(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AutoUpdates", CStr(0)))
            Me.txtUpdateFrequencyInDays.Text = CInt(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "UpdateFrequencyInDays", CStr(90)))
            Me.txtUpdateFrequencyInDays.Enabled = False
        Else
            Me.chkAutoUpdates.CheckState = CInt(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AutoUpdates", CStr(1)))
            Me.lblLastCheck.Text = GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "LastUpdateCheck", "Never")
            Me.txtUpdateFrequencyInDays.Text = CInt(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "UpdateFrequencyInDays", CStr(90)))
        End If

        Exit Sub
UIFormError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "frmAbout.Form_Load")

    End Sub

    Private Sub frmAbout_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Releases the references so the engine and string table are not held after the dialog
        ' closes.
        m_langStrings = Nothing
        m_engine = Nothing
    End Sub


    Private Sub RefreshLicenseSettings()
        On Error GoTo UIError

        Me.Text = "About Elneto Software Add-Ins"
        Me.lblTitle.Text = "Elneto Software Add-Ins"
        ' Any reply other than "yes" counts as licensed; if the call fails, m_licenseValid keeps
        ' its previous value.
        If m_engine.YSSendMessageToModule("engine", "isInDemo") = "yes" Then
            m_licenseValid = False
        Else
            m_licenseValid = True
        End If

        Exit Sub

UIError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, vbOKOnly, "ElnetoSoftware.frmAbout.RefreshLicenseSettings")

    End Sub

    Private Sub SetControlsWithLocalStrings()

        ' Each caption is looked up in the loaded string table by its ControlType key.
        Me.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.EditMainAboutForm)
        Me.lblTitle.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainTitle)
        Me.lblEngineVersion.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainVersions)

        Me.Frame1.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.GroupMainPriceUpdates)
        Me.cmdCheckNow.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.ButtonMainCheckForUpdates)
        Me.lblLastCheckStr.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainLastUpdateCheck)
        Me.lblLastCheck.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainLastUpdateCheckValue)
        Me.chkAutoUpdates.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.CheckboxMainAutomaticallyCheckForUpdates)
        Me.lblDays.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainAutomaticallyCheckDays)

        Me.Frame2.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.GroupMainSupport)
        Me.lblKB.Text = "Support: "

        Me.lblKBLink.Text = "https://www.ElnetoSoftware.com/KB"
        ' Entry 1 of the string table is compared with "English"; only on a match is the second
        ' support line filled, otherwise it is blanked.
        If YSUtil_GetHelpForControl(m_langStrings, 1) <> "English" Then
            Me.lblSupportLine2.Text = ""
        Else
            Me.lblSupportLine2.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.LabelMainEmailAddress)
        End If

        Me.Frame3.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.GroupMainReadMe)
        Me.cmdViewReadMe.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.ButtonMainViewReadMe)

        ' Fixed text that is not taken from the string table, so it stays the same in every
        ' language.
        Me.lblDisclaimer.Text = "Copyright © 2026 Elneto Software, Inc. All rights reserved. +"
        Me.cmdPrivacyPolicy.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.ButtonMainPrivacyPolicy)

        Me.Frame4.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.GroupMainVersions)
        Me.cmdOK.Text = YSUtil_GetHelpForControl(m_langStrings, ControlType.ButtonMainOK)


    End Sub
End Class
