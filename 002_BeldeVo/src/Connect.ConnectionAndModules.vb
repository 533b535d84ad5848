Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports System.Text.RegularExpressions
Partial Public Class Connect
    ''' <summary>
    ''' Runs the licence checks in a fixed order: the expiry of the first .licx file, then the
    ''' allowed e-mail entries, then the allowed profiles. Any failing check shows a message and
    ''' exits before the Outlook objects are stored, so the add-in does not initialise. Only when
    ''' every check passes or is skipped does it keep the application, the add-in instance and the
    ''' collections and run OnConnectionInitialize.
    ''' </summary>
    Public Sub OnConnection(application As Object, connectMode As Extensibility.ext_ConnectMode, addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        On Error GoTo eh
        Dim lineNum As Int32 = 10
        Dim listObj As CFileList
        Dim volLicx As CVolumeLicenses
        listObj = New CFileList()
        listObj.FileNameMask = "*.licx"
        listObj.FolderName = My.Application.Info.DirectoryPath
        lineNum = 12
        volLicx = New CVolumeLicenses
        ' Only FileName(0) is read when .licx files exist. With none, m_HasVolLicx is not set
        ' here, and the e-mail and profile checks below run only if it is True.
        If listObj.FileCount <> 0 Then
            m_VolLicx = New CVolumeLicenses.XML_Settings
            m_VolLicx.Password = "<VOLUME_LICENSE_PASSWORD>"
            lineNum = 14
            ' DecryptXMLFile fills m_VolLicx, and its Boolean result decides whether the later
            ' checks run.
            m_HasVolLicx = volLicx.DecryptXMLFile(m_VolLicx, listObj.FolderName & listObj.FileName(0))
            Dim tmp1, tmp2 As Integer
            ' Both values are yyyyMMdd numbers. Because year, month and day run from most to least
            ' significant digit, a later day always gives a larger number, so an integer less-than
            ' means the licence expired before today.
            tmp1 = m_VolLicx.LicenseExpires
            tmp2 = Format(DateTime.Now, "yyyyMMdd").ToString
            lineNum = 16
            If tmp1 < tmp2 Then
                Dim theMsg1 As String = "Error occurred.  Reason: Volume Licenses Expired on " + DateTime.Now.ToString
                YSUtil_MsgBox(theMsg1, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                MsgBox("Error occurred.  Reason: Volume Licenses Expired on " + DateTime.Now.ToString, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                Exit Sub
            End If
        End If

        If m_HasVolLicx = True Then
            If m_VolLicx.UserAllowedToRunEmailAdresses IsNot Nothing Then
                Dim bRet As Boolean
                Dim MAPINameSpace As Outlook.NameSpace
                Dim accounts As Redemption.RDOAccounts
                Dim account As Redemption.RDOAccount
                Dim uid As Redemption.RDOAddressEntry
                Dim x, j As Integer
                lineNum = 18
                lineNum = 20
                Dim olApplication As Outlook.Application = TryCast(application, Outlook.Application)
                lineNum = 22
                MAPINameSpace = olApplication.GetNamespace("MAPI")
                lineNum = 24
                ' The Redemption session is created by ProgID and attached to Outlook's own MAPI
                ' session through MAPIOBJECT, so it reads the accounts of the running profile.
                Dim RDOSession As Redemption.RDOSession = CType(CreateObject("SSOutlook.SSRDOSession"), Redemption.RDOSession)
                lineNum = 26
                RDOSession.MAPIOBJECT = MAPINameSpace.MAPIOBJECT
                lineNum = 28
                accounts = RDOSession.Accounts
                lineNum = 30
                ' The outer loop runs over the allowed entries and the inner loop over the
                ' accounts, which are 1-based as in COM collections. An entry of exactly "*" is
                ' accepted at once, without looking at any account.
                For x = 0 To m_VolLicx.UserAllowedToRunEmailAdresses.Count - 1
                    If m_VolLicx.UserAllowedToRunEmailAdresses(x) = "*" Then
                        bRet = True
                        Exit For
                    End If
                    lineNum = 32
                    For j = 1 To accounts.Count
                        lineNum = 34
                        account = accounts.Item(j)
                        lineNum = 36
                        uid = account.CurrentUser
                        lineNum = 38
                        If uid IsNot Nothing Then
                            If uid.SMTPAddress IsNot Nothing Then
                                If uid.SMTPAddress <> "" Then
                                    lineNum = 40
                                    ' Compare returns 1 when the account's SMTP address matches
                                    ' the entry, which may itself hold several patterns separated
                                    ' by ";" or ",".
                                    If Compare(uid.SMTPAddress, m_VolLicx.UserAllowedToRunEmailAdresses(x)) > 0 Then
                                        bRet = True
                                        ' On a match with offline use allowed, a new offline
                                        ' deadline is stored. The licence's day count is decoded
                                        ' and added to today, then the date is written as yyyyMMdd
                                        ' and Base64-encoded. For example, a stored count of 30
                                        ' saves the date 30 days from now.
                                        If m_VolLicx.AllowedToRunOffline Then
                                            Dim LcxDateInt As Integer
                                            Dim UserOfflineLimit As Date = DateTime.Now
                                            lineNum = 42
                                            Dim UserOfflineExpDateNumDays As String = DecryptBase64(m_VolLicx.OfflineExpires)
                                            lineNum = 44
                                            UserOfflineLimit = UserOfflineLimit.AddDays(CInt(UserOfflineExpDateNumDays))
                                            LcxDateInt = Format(UserOfflineLimit, "yyyyMMdd").ToString
                                            lineNum = 46
                                            Dim UserOfflineExpDate As String = EncryptBase64(LcxDateInt.ToString)
                                            lineNum = 48
                                            SaveSetting("ElnetoSoftware", "ElnetoSoftware", "AllowedToRunOffline", "True")
                                            SaveSetting("ElnetoSoftware", "ElnetoSoftware", "OfflineExpires", UserOfflineExpDate)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Each pass releases uid. The bRet tests in both loops then stop at the
                        ' first matching account and entry.
                        uid = Nothing
                        If bRet = True Then
                            Exit For
                        End If
                    Next
                    If bRet = True Then
                        Exit For
                    End If
                Next
                uid = Nothing
                accounts = Nothing
                If bRet = False Then
                    Dim tmp1, tmp2 As Integer
                    Dim theMsg As String
                    If GetSetting("ElnetoSoftware", "ElnetoSoftware", "AllowedToRunOffline", "True") = True Then
                        m_VolLicx.AllowedToRunOffline = True
                    End If
                    If m_VolLicx.AllowedToRunOffline Then
                        tmp1 = Format(DateTime.Now, "yyyyMMdd").ToString
                        Dim SysDate As Date = DateTime.Now
                        ' An empty saved deadline leaves tmp2 at 0. That is less than any yyyyMMdd
                        ' value for today, so the check below fails.
                        Dim theLastAllowedOfflineDate As String = GetSetting("ElnetoSoftware", "ElnetoSoftware", "OfflineExpires", "")
                        If theLastAllowedOfflineDate.Length <> 0 Then
                            tmp2 = DecryptBase64(theLastAllowedOfflineDate)
                        End If
                        lineNum = 50
                        ' If the saved deadline is before today, the allowed entries are joined
                        ' with commas for the message and the sub exits. Otherwise the run goes
                        ' ahead on the deadline saved by an earlier matched start.
                        If tmp2 < tmp1 Then
                            theMsg = String.Empty
                            For j = 0 To m_VolLicx.UserAllowedToRunEmailAdresses.Count - 1
                                If j <> 0 Then
                                    theMsg = theMsg & "," & m_VolLicx.UserAllowedToRunEmailAdresses(j)
                                Else
                                    theMsg = m_VolLicx.UserAllowedToRunEmailAdresses(j)
                                End If
                            Next
                            Dim theMsg1 As String = "Error occurred.  Reason: Valid email address not found."
                            YSUtil_MsgBox(theMsg1, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                            MsgBox("Error occurred.  Reason: Valid email address not found." & " Allowed email domains are " & theMsg, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                            Exit Sub
                        Else
                            bRet = True
                        End If
                    Else
                        ' Offline use is not allowed here, so an account that does not match
                        ' always ends with the message and an exit.
                        theMsg = String.Empty
                        For j = 0 To m_VolLicx.UserAllowedToRunEmailAdresses.Count - 1
                            If j <> 0 Then
                                theMsg = theMsg & "," & m_VolLicx.UserAllowedToRunEmailAdresses(j)
                            Else
                                theMsg = m_VolLicx.UserAllowedToRunEmailAdresses(j)
                            End If
                        Next
                        Dim theMsg1 As String = "Error occurred.  Reason: Valid email address not found."
                        YSUtil_MsgBox(theMsg1, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                        MsgBox("Error occurred.  Reason: Valid email address not found." & " Allowed email domains are " & theMsg, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' This check does not depend on the e-mail check. Any pattern entry that matches the
        ' current MAPI profile name passes, and an empty profile name never matches.
        If m_HasVolLicx = True Then
            If m_VolLicx.UserAllowedToRunProfiles IsNot Nothing Then
                lineNum = 52
                Dim mapiProfile As String = CType(TryCast(application, Outlook.Application).GetNamespace("MAPI"), Outlook.NameSpace).CurrentProfileName
                Dim bHasProfile As Boolean
                Dim y As Integer
                lineNum = 54
                For y = 0 To m_VolLicx.UserAllowedToRunProfiles.Count - 1
                    If mapiProfile <> "" Then
                        If Compare(mapiProfile, m_VolLicx.UserAllowedToRunProfiles(y)) > 0 Then
                            bHasProfile = True
                        End If
                    End If
                    If bHasProfile = True Then Exit For
                Next
                If bHasProfile = False Then
                    Dim theMsg1 As String = "Error occurred.  Reason: User profile not allowed to run"
                    YSUtil_MsgBox(theMsg1, MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                    MsgBox("Error occurred.  Reason: User profile not allowed to run", MsgBoxStyle.OkOnly, "ElnetoSoftware.VolumeLicenses")
                    Exit Sub
                End If
            End If
        End If
        lineNum = 56
        ' Reached only after every licence check has passed or been skipped.
        m_olApp = TryCast(application, Microsoft.Office.Interop.Outlook.Application)
        lineNum = 58
        m_addInInstance = TryCast(addInInst, Microsoft.Office.Core.COMAddIn)
        ' Sets the COMAddIn.Object property to this instance, so other COM callers can reach it
        ' through the add-in object.
        m_addInInstance.Object = Me
        lineNum = 60
        m_connectMode = connectMode
        m_olExplorers = m_olApp.Explorers
        z_inspectors = m_olApp.Inspectors
        ' The references above are refreshed on every connection. The initialisation below runs
        ' only once per instance, guarded by m_initializedOutlook.
        If m_initializedOutlook = True Then Exit Sub
        m_initializedOutlook = True
        lineNum = 62
        OnConnectionInitialize()
        Exit Sub
' Any runtime error comes here. The message shows lineNum, and the sub ends without initialising.
eh:
        MsgBox("Error occurred at line " & lineNum & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.OnConnection")
    End Sub
    ''' <summary>
    ''' Returns 1 if find matches any entry in a pattern list, and 0 if none matches or an error
    ''' occurs. Commas become separators only when the list has no ";" and does not start with ".*".
    ''' For example, "alpha,beta" is treated as "alpha;beta".
    ''' </summary>
    Public Shared Function Compare(ByRef find As String, ByRef pattern As String) As Integer
        On Error GoTo eh
        Dim theFindEx As String
        Dim thePattern As String
        Compare = 0
        Dim theWork As String
        theWork = pattern
        If theWork.StartsWith(".*") = False AndAlso pattern.Contains(";") = False _
        AndAlso pattern.Contains(",") = True Then
            theWork = Replace(pattern, ",", ";")
        End If
        Dim patternSplit() As String = Split(theWork, ";", -1, CompareMethod.Text)
        Dim s As Int32
        Dim ret As Boolean = False
        theFindEx = Trim(find)
        For s = 0 To UBound(patternSplit)
            thePattern = Trim(patternSplit(s))
            ' Entries with * or ? are wildcards. They are swapped for placeholders first so that
            ' Regex.Escape leaves them alone, then turned into .* and . after escaping. For
            ' example, "ab*.c?" becomes "ab.*\.c.".
            If thePattern.Contains("*") = True Or thePattern.Contains("?") = True Then
                ' An entry that already starts with ".*" is used unchanged as a regular
                ' expression.
                If thePattern.StartsWith(".*") = False Then
                    thePattern = thePattern.Replace("*", "~asterisk;")
                    thePattern = thePattern.Replace("?", "~questionMark;")
                    thePattern = Regex.Escape(thePattern)
                    thePattern = thePattern.Replace("~asterisk;", ".*")
                    thePattern = thePattern.Replace("~questionMark;", ".")
                End If
                ' The pattern has no anchors, so it may match anywhere in the string. For example,
                ' "b*" matches "abc".
                Dim theRegex As Regex = New Regex(thePattern, RegexOptions.IgnoreCase)
                If theRegex.IsMatch(theFindEx) = False Then Continue For
                ret = True
                Exit For
            Else
                ' Entries without wildcards need an exact, case-insensitive match of the trimmed
                ' strings.
                If theFindEx.Equals(thePattern, StringComparison.OrdinalIgnoreCase) = True Then
                    ret = True
                    Exit For
                End If
            End If
        Next s
        If ret = False Then Return Compare
        Return 1
' Errors such as an invalid raw regular expression come here. A message is shown and 0 is
' returned.
eh:
        Compare = 0
        MsgBox(" Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.OnConnection.Compare")
        Return Compare
    End Function
    ''' <summary>
    ''' Logs the call and returns a fixed 1, so a caller can check that the add-in answers.
    ''' </summary>
    Public Function TestCallToAddIn() As Integer Implements ElnetoEngineInterface.ITutis.TestCallToAddIn
        WriteToLog("TestCallToAddIn", "Received call", "Engine")
        Dim theReturn As Integer = 1
        Return theReturn
    End Function
    Private Sub EnableXPStyle()
        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub
    Private Sub UnhandledExceptionEvent(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        YSUtil_MsgBox("Error occurred: An unhandled exception has occurred: " & e.ExceptionObject.ToString, MsgBoxStyle.OkOnly, "Outlook Error")
    End Sub
    ''' <summary>
    ''' Scans the add-in folder for DLLs, skips those whose base name ends in "Prop", and passes
    ''' each of the others to LoadOneModule. The function value is never assigned, so it returns 0
    ''' on every path, including the early exit when m_olApp is Nothing.
    ''' </summary>
    Private Function LoadModules() As Integer
        Const methodName As String = "LoadModules"
        Dim lineNumber As Int32
        On Error GoTo eh
        If m_olApp Is Nothing Then Exit Function
        Dim listObj As CFileList
        Dim i As Int32
        lineNumber = 10
        listObj = New CFileList
        listObj.FileNameMask = "*.dll"
        listObj.FolderName = My.Application.Info.DirectoryPath
        WriteToLog(methodName, "Starting in " & My.Application.Info.DirectoryPath, "Engine")
        For i = 0 To listObj.FileCount - 1
            If IO.Path.GetFileNameWithoutExtension(listObj.FileName(i)).EndsWith("Prop") Then Continue For
            LoadOneModule(listObj.FolderName & listObj.FileName(i))
        Next i
        listObj = Nothing
        Return LoadModules

eh:
        Dim theMsg As String = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, MsgBoxStyle.OkOnly, "ElnetoSoftware.LoadModules")
        Err.Clear()
        Return LoadModules
    End Function
    ''' <summary>
    ''' Loads the assembly from its path and creates the named type. If the type is not found,
    ''' CreateInstance gives Nothing. On an error, a message is shown and Nothing is returned,
    ''' because the function value is never set.
    ''' </summary>
    Private Function CreateModuleObject(ByVal ObjectName As String, ByVal AssemblyFullPathName As String) As IModuleAPI
        On Error GoTo eh
        Dim moduleAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(AssemblyFullPathName)
        ' If the created object does not implement IModuleAPI, CType raises an error and control
        ' goes to eh.
        Return CType(moduleAssembly.CreateInstance(ObjectName), IModuleAPI)
eh:
        Dim theMsg As String = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg, MsgBoxResult.Ok, "ElnetoSoftware.CreateModuleObject")
    End Function
    ''' <summary>
    ''' The type name follows the pattern &lt;assembly&gt;.C&lt;assembly&gt;. For example,
    ''' RandomQuotes.dll is created as RandomQuotes.CRandomQuotes.
    ''' </summary>
    Private Function LoadOneModule(ByVal AssemblyFullPathName As String) As Integer
        Const methodName As String = "LoadOneModule"
        Dim startupResult As Integer
        Dim lineNumber As Int32 = 2
        Dim m As CModuleRecord
        Dim mod_obj As IModuleAPI
        Dim registryName As String
        Dim moduleEnabled As Boolean
        Dim assemblyName As String

        ' Resume Next lets a failed load return quietly so the folder scan goes on. Err.Number is
        ' then tested after the object is created.
        Err.Clear()
        On Error Resume Next
        Dim moduleObject As Object = Nothing

        assemblyName = IO.Path.GetFileNameWithoutExtension(AssemblyFullPathName)
        ' Assemblies whose names match these prefixes or exact names are never instantiated. They
        ' leave moduleObject as Nothing and return.
        If assemblyName.StartsWith("C1.Win") Or assemblyName.StartsWith("Atalasoft") _
            Or assemblyName.StartsWith("atalasoft") Or assemblyName.StartsWith("Gnostice") _
            Or assemblyName.StartsWith("XD") Or assemblyName.StartsWith("leptonica") _
            Or assemblyName.StartsWith("C1.C1") Or assemblyName.StartsWith("Elneto") _
            Or assemblyName.StartsWith("Microsoft") Then

        ElseIf assemblyName = "SSOutlook" Or assemblyName = "SSOutlook64" _
            Or assemblyName = "HookLibrary" Or assemblyName = "ManagedAggregator" _
            Or assemblyName = "Interop.Redemption" Or assemblyName = "Interop.ADODB" _
            Or assemblyName = "BouncyCastle.Crypto" Or assemblyName = "Ionic.Zlib" _
            Or assemblyName = "opencv_core231" Or assemblyName = "opencv_imgproc231" _
            Or assemblyName = "extensibility" Or assemblyName = "OFFICE" Or assemblyName = "InfoBox" _
            Or assemblyName = "itextsharp" Or assemblyName = "log4net" _
            Or assemblyName = "ModernMessageBoxLib" Or assemblyName = "MsOfficeHelper" _
            Or assemblyName = "BackgroundSend" Or assemblyName = "CustomPropertiesRW" _
            Or assemblyName = "Extensibility" Or assemblyName = "Ionic.Zip.Reduced" _
            Or assemblyName = "NetSpell.SpellChecker" Or assemblyName = "Newtonsoft.Json" _
            Or assemblyName = "OpenCvSharp" Or assemblyName = "OpenCvSharp.Extensions" _
            Or assemblyName = "RecurrenceGenerator" Or assemblyName = "RichTextBoxEx" _
            Or assemblyName = "RichTextBoxLinks" Or assemblyName = "Tesseract" _
            Or assemblyName = "stdole" Or assemblyName = "libSkiaSharp" Then

        Else
            moduleObject = CreateModuleObject(assemblyName & ".C" & assemblyName, AssemblyFullPathName)
        End If
        ' Returns 0, the unset function value, whether the assembly was skipped or could not be
        ' created.
        If moduleObject Is Nothing Then Return LoadOneModule

        If Err.Number = 0 Then
            On Error GoTo eh1
            lineNumber = 4
            mod_obj = CType(moduleObject, IModuleAPI)
            lineNumber = 6
            m = New CModuleRecord
            m.ModuleInstance = mod_obj
            registryName = mod_obj.RegistryName
            ' Each module's enabled flag is stored under its RegistryName. A missing key defaults
            ' to True, so a module seen for the first time starts enabled.
            moduleEnabled = CType(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", registryName, CStr(True)), Boolean)
            m.Enabled = moduleEnabled
            lineNumber = 8
            ' The record is added before startup, so a module that fails to start stays in the
            ' list, just disabled.
            AddToListInSortedOrder(m_listOfAllModules, m)
            lineNumber = 10
            If moduleEnabled Then
                lineNumber = 12
                startupResult = mod_obj.YSStartup(Me)
                lineNumber = 14
                ' A non-zero startup result saves the module as disabled, so later loads skip its
                ' startup until it is enabled again.
                If startupResult <> 0 Then
                    Dim theMsg As String = "Error occurred.  Module " & mod_obj.FriendlyName & " failed to startup"
                    YSUtil_MsgBox(theMsg, MsgBoxStyle.OkOnly, "")
                    SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", registryName, CStr(False))
                    m.Enabled = False
                Else
                    WriteToLog(methodName, "Loaded " & mod_obj.FriendlyName & " (v" & mod_obj.Version & ")", "Engine")
                End If
            Else
                WriteToLog(methodName, mod_obj.FriendlyName & " is disabled", "Engine")
            End If
            ' Only the local references are cleared. The record in m_listOfAllModules still holds
            ' the instance.
            m = Nothing
            mod_obj = Nothing
        Else
            Dim theMsg As String = "Error occurred.  Access Denied for " & assemblyName & ": " & Err.Source
            YSUtil_MsgBox(theMsg, MsgBoxResult.Ok, "ElnetoSoftware.LoadOneModule")
            Err.Clear()
        End If
        moduleObject = Nothing
        Return LoadOneModule

eh1:
        Dim theMsg1 As String = "Error occurred at line " & lineNumber & " with " & assemblyName & ".  Reason: " & Err.Description
        YSUtil_MsgBox(theMsg1, MsgBoxStyle.OkOnly, "ElnetoSoftware.LoadOneModule")
        Err.Clear()
        Return LoadOneModule
    End Function
    ''' <summary>
    ''' Removes the explorer and inspector buttons and menus and the hotkeys registered under the
    ''' module name, then its item-event subscriptions. It returns 0 even when unsubscribing reports
    ''' failure, and -1 only when an error reaches eh.
    ''' </summary>
    Private Function UnloadOneModule(ByVal theModuleName As String) As Integer
        Const methodName As String = "UnloadOneModule"
        On Error GoTo eh
        UnloadOneModule = -1

        RemoveButtonExplorer(theModuleName, "")
        RemoveMenuExplorer(theModuleName, "")
        RemoveButtonInspector(theModuleName, "")
        RemoveMenuInspector(theModuleName, "")
        RemoveHotkey(theModuleName, Nothing)
        If UnsubscribeFromAllItemEvents(theModuleName) <> 0 Then
            Dim theMsg As String = "Error occurred.  Module " & theModuleName & " failed to shutdown"
            YSUtil_MsgBox(theMsg, MsgBoxStyle.OkOnly, "")
        Else
            WriteToLog(methodName, "Unloaded " & theModuleName, "Engine")
        End If
        Return 0

eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.UnloadOneModule" & " (" & theModuleName & ")")
        Err.Clear()
        Return UnloadOneModule
    End Function

    ''' <summary>
    ''' Always shows a message and returns False, the default function value.
    ''' </summary>
    Private Function IEngineAPI_YSCheckForDuplicates(ByRef theRegistryName As String, ByRef theKey As String) As Boolean Implements IEngineAPI.YSCheckForDuplicates
        YSUtil_MsgBox("Error occurred.  Deprecated function called.", MsgBoxResult.Ok, "ElnetoSoftware.YSCheckForDuplicates")

    End Function

    ''' <summary>
    ''' Finds the module record by RegistryName, starts the module and saves it as enabled. Returns
    ''' -1 when m_weCanRun is False, when the name is not found, or when startup fails, and 0 on
    ''' success.
    ''' </summary>
    Private Function IEngineAPI_YSEnableModule(ByRef theModuleName As String) As Integer Implements IEngineAPI.YSEnableModule
        On Error GoTo eh
        Dim fnd As Boolean
        Dim m As CModuleRecord
        Dim mod_obj As IModuleAPI = Nothing
        m = Nothing
        IEngineAPI_YSEnableModule = -1
        If m_weCanRun = False Then Return IEngineAPI_YSEnableModule
        Dim i As Int32
        For i = 0 To m_listOfAllModules.Count - 1
            m = CType(m_listOfAllModules.Item(i), CModuleRecord)
            mod_obj = m.ModuleInstance
            If theModuleName = mod_obj.RegistryName Then
                fnd = True
                Exit For
            End If
            mod_obj = Nothing
            m = Nothing
        Next i

        Dim ows As Outlook.Inspectors
        If fnd Then
            ' Startup is called without checking whether the module is already enabled.
            ' EnableAllModules calls this only for records that are not enabled.
            If mod_obj.YSStartup(Me) <> 0 Then
                IEngineAPI_YSEnableModule = -1
                YSUtil_MsgBox("Module " & mod_obj.FriendlyName & " failed to startup", MsgBoxStyle.OkOnly, "ElnetoSoftware.EnableModule")
            Else
                Dim olApplication As Outlook.Application = m_olApp
                IdentifyOutlookVersion(olApplication)
                m_olApp = olApplication
                If m_tutis IsNot Nothing Then
                    m_tutis.CheckForSecurity(theModuleName)
                End If
                WriteToLog("LoadOneModule", "Started " & mod_obj.FriendlyName & " (v" & mod_obj.Version & ")", "Engine")
                IEngineAPI_YSEnableModule = 0
                m.Enabled = True
                SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", theModuleName, CStr(True))
                WriteToLog("YSEnableModule", "Loaded " & mod_obj.FriendlyName, "Engine")
                ' After startup, the module is given the active explorer and every open inspector
                ' (1-based), so it sees windows opened before it was enabled. Failures here are
                ' only logged.
                If mod_obj.YSExplorerOpen(m_olApp.ActiveExplorer) <> 0 Then WriteToLog("YSEnableModule", "Error during explorer open", "Engine") Else WriteToLog("YSEnableModule", "Explorer opened for " & mod_obj.FriendlyName, "Engine")
                ows = m_olApp.Inspectors
                Dim j As Int32
                For j = 1 To ows.Count
                    If mod_obj.YSInspectorOpen(ows.Item(j)) <> 0 Then
                        WriteToLog("YSEnableModule", "Error during inspector open", "Engine")
                    Else
                        WriteToLog("YSEnableModule", "Inspector opened for " & mod_obj.FriendlyName, "Engine")
                    End If
                Next j
                ows = Nothing
            End If
        Else
            YSUtil_MsgBox("Module " & theModuleName & " was not found", MsgBoxStyle.OkOnly, "ElnetoSoftware.EnableModule")
        End If
        mod_obj = Nothing
        m = Nothing
        Return IEngineAPI_YSEnableModule
eh:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ElnetoSoftware.YSEnableModule")
        Return IEngineAPI_YSEnableModule
    End Function
    ''' <summary>
    ''' Re-enables each listed module whose saved flag is True while its record is not enabled. Here
    ''' a missing setting counts as False, unlike the True default in LoadOneModule.
    ''' </summary>
    Private Sub EnableAllModules()
        On Error GoTo eh
        Dim i As Int32
        Dim m As CModuleRecord
        Dim mod_obj As IModuleAPI
        For i = 0 To m_listOfAllModules.Count - 1
            m = CType(m_listOfAllModules.Item(i), CModuleRecord)
            mod_obj = m.ModuleInstance
            If CBool(GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", mod_obj.RegistryName, CStr(False))) And m.Enabled = False Then
                IEngineAPI_YSEnableModule(mod_obj.RegistryName)
            End If
            mod_obj = Nothing
            m = Nothing
        Next i
        Exit Sub
eh:
        YSUtil_MsgBox("Error occured.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.EnableAllModules")
    End Sub
End Class
