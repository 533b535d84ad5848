Imports System.Runtime.InteropServices
Imports Extensibility
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine
Imports ElnetoEngineInterface
Imports System.Reflection
Imports System.Threading.Thread
Imports System.ComponentModel

Partial Public Class Connect

    ''' <summary>
    ''' The tab label is changed to upper case only when Supplement.m_usingOutlook2013 is set, and
    ''' otherwise the input is returned unchanged. With On Error Resume Next, a failing Replace also
    ''' returns the input as it was.
    ''' </summary>
    Private Function CapitalizeTabName(xmlDataStart As String) As String

        On Error Resume Next

        Dim RetVal As String = xmlDataStart
        If Supplement.m_usingOutlook2013 Then
            RetVal = xmlDataStart.Replace("Elneto Software", "ELNETO SOFTWARE")
        End If
        Return RetVal

    End Function

#Region " IRibbonExtensibility OVERRIDES "

#Region " GetCustomUI (core Ribbon routine) "

    ' When Outlook starts, it loads its user interface, including the Ribbon;
    ' when the Ribbon specifies a callback for a control, the callback
    '  can call back to the add-in.

    Private Function IRibbonExtensibility_GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI

        '-----------------------------------------------------------------------
        '              T H I S    M E T H O D    R E Q U I R E D
        '-----------------------------------------------------------------------
        '   Handle Ribbon display (including switch between inspector
        'Ribbon and explorer Ribbon).  We design the Ribbon ourselves,
        'so we're not just calling into the normal Outlook Ribbon;
        'for instance, we have RibbonStart.xml and RibbonAppointmentCustomize.xml for
        'appointment inspectors and RibbonExplorerStart.xml for the explorer.
        'The start/end files are combined with the XML files of the modular add-ins,
        'which gives customers the flexibility to remove buttons they don't use easily
        'when a vendor ships them a new module.
        '
        '   Note:  Outlook 2010 changed the way add-ins get handled so that
        ' no toolbar is provided initially; therefore, we now handle the
        ' MAPILogonComplete event in Connect.vb to invoke the
        ' NotifyModulesOfNewInspector() subroutine, whereas, previously,
        ' the notification occurred automatically.  It is now invoked in
        ' two ways.
        '
        '-----------------------------------------------------------------------

        On Error GoTo CatchError

        ' The flag is set before the call, so initialization runs at most once whether GetCustomUI
        ' or Ribbon_OnLoad comes first. It is not retried if it raises.
        If m_initializedOutlook = False Then
            m_initializedOutlook = True
            OnConnectionInitialize()
        End If

        Dim ii As Integer
        Dim JustXML As String
        Dim FileNumber As Short
        Dim YSModuleAPI As ElnetoInterfaceEngine.IModuleAPI
        Dim IsInspector As Boolean
        '---------------------------------------------------------------------------
        '   Outlook's ribboncontrols.txt file, which
        'is part of the ribbonx docx file set, specifies which controls are visible
        'in each Ribbon type.
        '
        'Explorer
        'Microsoft.Outlook.Mail.Compose
        'Microsoft.Outlook.Mail.Read
        'Microsoft.Outlook.Contact
        'Microsoft.Outlook.DistributionList
        'Microsoft.Outlook.MeetingRequest.Send
        'Microsoft.Outlook.Appointment
        'Microsoft.Outlook.Task
        ' This allows the user to disable the front Ribbon tab
        '  for a problematic add-in (note: there will still be
        '  inspector buttons).

        Dim ErrorLine As Long = 2
        JustXML = ""
        ErrorLine = 4
        WriteToLog("RibonGetCustomUI", "Ribbon type: " & RibbonID, "Engine")
        ' A value CBool cannot convert raises and goes to CatchError, so the ribbon comes back
        ' empty.
        Dim RibbonVisible As Boolean = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonVisible", "True"))
        WriteToLog("RibonGetCustomUI", "Ribbon visible: " & RibbonVisible, "Engine")

        If RibbonVisible = False Then
            ' When the ribbon is hidden, nothing is returned unless AddContextMenus is set, in
            ' which case only context menus are built.
            If CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "AddContextMenus", "False")) = False Then Return JustXML
            Return AddContextMenus(RibbonID)
        End If

        'See if a single XML files has been crafted just for us before coding anything special
        Dim RibbonAllName As String
        ' A per-ribbon override file, e.g. RibbonAll-Microsoft.Outlook.Explorer.xml, is returned
        ' verbatim. No start or end file, module merging, tab capitalization or context menus are
        ' applied.
        RibbonAllName = My.Application.Info.DirectoryPath & "\RibbonAll-" & RibbonID & ".xml"
        If File.Exists(RibbonAllName) Then 'Found an All file
            With New StreamReader(RibbonAllName)
                JustXML = .ReadToEnd
                .Close()
            End With
            WriteToLog("GetCustomUI", "All XML: " & JustXML, "Engine")
            Return JustXML 'We're done with Ribbon XML
        End If

        If RibbonID = "Microsoft.Outlook.Explorer" Then '   note: RibbonID not logged as message info

            '---------------------------------------------------------------------------
            ' IF MISSING, JUST RETURN BLANK
            ' Read Elneto front tab XML from output folder and combine with Outlook components
            '---------------------------------------------------------------------------

            'Open Elneto Start Individual Ribbon file
            Dim FileName As String = My.Application.Info.DirectoryPath & "\RibbonExplorerStart.xml"
            Dim JustStartXML As String

            'Check for Elneto Start file
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                WriteToLog("GetCustomUI", "Error occurred.  RibbonExplorerStart.xml file not found.  Looking for " & FileName, "Engine")
                Return JustXML 'Can't find Tab Individual Ribbon file.
            End If

            ' Each file is opened and closed at once, so FreeFile can hand out the same number
            ' again.
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustStartXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)

            'Make front tab just Elneto Software
            JustStartXML = CapitalizeTabName(JustStartXML)

            ErrorLine = 5

            Dim ExplorerFiles As New CFileList
            ExplorerFiles.FileNameMask = "RibbonExplorer*.xml"
            ExplorerFiles.FolderName = My.Application.Info.DirectoryPath
            WriteToLog("GetCustomUI", "Starting in " & My.Application.Info.DirectoryPath, "Engine")
            Dim Name As String

            Dim MiddleXML As String = ""
            Dim ContextXML As String = ""
            Dim FrontTabXML As String = ""
            ' Module preambles are appended after this opening tag, so they sit inside TabMail in
            ' module order.
            Dim FrontTabPreamble As String = "      <tab idMso=""TabMail"">" & vbCrLf
            Dim FrontTabPostamble As String = "      </tab>" & vbCrLf
            ' Registry content is collected before the files, so front-tab XML from the registry
            ' precedes XML read from the *FrontTab* files.
            For ii = 0 To m_listOfAllModules.Count - 1
                Dim CRec As CModuleRecord = DirectCast(m_listOfAllModules(ii), CModuleRecord)
                ErrorLine = 14
                YSModuleAPI = CRec.ModuleInstance
                ErrorLine = 15
                ' The key is built from the module's RegistryName. For "URLButtons" it reads
                ' "RibbonExplorerURLButtonsFrontTab" and then
                ' "RibbonExplorerURLButtonsFrontTabPreamble". An empty value means the module adds
                ' nothing to the front tab.
                Dim FrontTabContent As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonExplorer" & YSModuleAPI.RegistryName & "FrontTab", "")
                If FrontTabContent <> "" Then
                    FrontTabXML = FrontTabXML & FrontTabContent
                    IsInspector = True
                    Dim FrontTabXMLPre As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonExplorer" & YSModuleAPI.RegistryName & "FrontTabPreamble", "")
                    If FrontTabXMLPre <> "" Then
                        If YSModuleAPI.RegistryName = "URLButtons" Then  'don't let URL group be on Elneto tab
                            Dim GroupName As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "URLButtons", "ToolbarGroupName", "")
                            If GroupName <> "" Then
                                ' The preamble holds literal placeholder words. When the
                                ' URLButtons setting is empty, the placeholder is left in the XML
                                ' unchanged.
                                FrontTabXMLPre = FrontTabXMLPre.Replace("ToolbarGroupName", GroupName)
                            End If
                            GroupName = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "URLButtons", "ToolbarExplorerAfterMso", "")
                            If GroupName <> "" Then
                                FrontTabXMLPre = FrontTabXMLPre.Replace("ToolbarExplorerAfterMso", GroupName)
                            End If
                            ' The URLButtons preamble opens a group of its own, so a matching
                            ' "</group>" is placed ahead of "</tab>" in the postamble. Each module
                            ' with that registry name adds one.
                            FrontTabPostamble = "        </group>" & vbCrLf & FrontTabPostamble
                        End If
                        FrontTabPreamble = FrontTabPreamble & FrontTabXMLPre
                    End If
                End If
                YSModuleAPI = Nothing
            Next
            For ii = 0 To ExplorerFiles.FileCount - 1
                ErrorLine = 6
                FileName = My.Application.Info.DirectoryPath & "\" & ExplorerFiles.FileName(ii)
                Name = Path.GetFileNameWithoutExtension(FileName)
                WriteToLog("GetCustomUI", "Considering " & FileName, "Engine")
                ' The mask "RibbonExplorer*.xml" also matches the start and end files, which are
                ' read separately and skipped here. The ContextMenus test comes before the
                ' FrontTab test, so a name containing both is treated as a context menu file.
                If Name = "RibbonExplorerStart" Or Name = "RibbonExplorerEnd" Then
                    WriteToLog("GetCustomUI", "Information: skipping " & FileName, "Engine")
                ElseIf Name.Contains("ContextMenus") Then
                    FileNumber = FreeFile()
                    FileOpen(FileNumber, FileName, OpenMode.Input)
                    ContextXML = ContextXML & InputString(FileNumber, LOF(FileNumber))
                    FileClose(FileNumber)
                ElseIf Name.Contains("FrontTab") Then
                    FileNumber = FreeFile()
                    FileOpen(FileNumber, FileName, OpenMode.Input)
                    FrontTabXML = FrontTabXML & InputString(FileNumber, LOF(FileNumber))
                    FileClose(FileNumber)
                    WriteToLog("GetCustomUI", "RAW Front Tab XML: " & FrontTabXML, "Engine")
                Else
                    'Open Tab Individual Ribbon file
                    FileNumber = FreeFile()
                    FileOpen(FileNumber, FileName, OpenMode.Input)
                    MiddleXML = MiddleXML & InputString(FileNumber, LOF(FileNumber))
                    FileClose(FileNumber)
                End If
                YSModuleAPI = Nothing
            Next
            ErrorLine = 8
            'Check for Elneto End file
            FileName = My.Application.Info.DirectoryPath & "\RibbonExplorerEnd.xml"
            ' A missing end file returns an empty string, so the whole explorer ribbon is dropped
            ' even though the start file was read.
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                WriteToLog("GetCustomUI", "Error: RibbonExplorerEnd.xml file not found.  Looking for " & FileName, "Engine")
                Return JustXML 'Can't find End file
            End If
            Dim JustEndXML As String
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustEndXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)
            'Tack on any context menus collected from the modules
            If ContextXML <> "" Then
                ' Context menus are placed by replacing "</customUI>", so they land after the end
                ' file's other content, and the root element is closed again. An end file without
                ' "</customUI>" leaves them out.
                ContextXML = "    <contextMenus>" & vbCrLf & ContextXML & vbCrLf & "    </contextMenus>" & vbCrLf & "</customUI>"
                JustEndXML = JustEndXML.Replace("</customUI>", ContextXML)
            End If
            If FrontTabXML <> "" Then
                FrontTabXML = FrontTabPreamble & FrontTabXML & FrontTabPostamble
                WriteToLog("GetCustomUI", "Front Tab XML: " & FrontTabXML, "Engine")
                ' The front tab is placed right after "<tabs>", ahead of the start file's own
                ' tabs. If the start file has no "<tabs>" element, Replace finds nothing and the
                ' front tab is left out.
                JustStartXML = JustStartXML.Replace("<tabs>", "<tabs>" & vbCrLf & FrontTabXML & vbCrLf)
            End If
            WriteToLog("GetCustomUI", "XML: " & JustStartXML & MiddleXML & JustEndXML, "Engine")
            ' Start, middle and end are joined in that order, so module files must be fragments
            ' that fit between the elements the start file leaves open and the end file closes.
            Return JustStartXML & MiddleXML & JustEndXML

        ElseIf RibbonID = "Microsoft.Outlook.Contact" Then
            '---------------------------------------------------------------------------
            ' IF MISSING, JUST RETURN BLANK
            ' Read Elneto middle XML from output folder and combine with Outlook components
            '---------------------------------------------------------------------------

            'Open Elneto Start Individual Ribbon file
            Dim FileName As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonContactCustomizeFilePath", My.Application.Info.DirectoryPath & "\RibbonContactCustomize.xml")

            'Check if file exists
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                Return JustXML 'Can't find Tab Individual Ribbon file.
            End If

            'Open the individual file.
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustXML = ""
            Dim MiddleXML As String
            ' The file is returned on its own with blank start and end parts, so it must be a
            ' complete customUI document. The path comes from the registry, with the file in the
            ' add-in folder as the default.
            MiddleXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)
            WriteToLog("GetCustomUI", "XML: " & JustXML & MiddleXML, "Engine")
            Return JustXML & MiddleXML
        ElseIf RibbonID = "Microsoft.Outlook.DistributionList" Then
            '---------------------------------------------------------------------------
            ' IF MISSING, JUST RETURN BLANK
            ' Read Elneto middle XML from output folder and combine with Outlook components
            '---------------------------------------------------------------------------

            'Open Elneto Start Individual Ribbon file
            Dim FileName As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonDistListCustomizeFilePath", My.Application.Info.DirectoryPath & "\RibbonDistListCustomize.xml")

            'Check if file exists
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                Return JustXML 'Can't find Tab Individual Ribbon file.
            End If

            'Open the individual file.
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustXML = ""
            Dim MiddleXML As String
            ' As for contacts, this file must be a complete customUI document, since nothing is
            ' added around it.
            MiddleXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)
            WriteToLog("GetCustomUI", "XML: " & JustXML & MiddleXML, "Engine")
            Return JustXML & MiddleXML
        ElseIf RibbonID = "Microsoft.Outlook.MeetingRequest.Send" Then
            '---------------------------------------------------------------------------
            'Cannot edit when double-clicked request on calendar (only when open schedule)
            '---------------------------------------------------------------------------
            Return JustXML
        ElseIf RibbonID = "Microsoft.Outlook.Appointment" Then
            '---------------------------------------------------------------------------
            ' IF MISSING, JUST RETURN BLANK
            ' Read Elneto middle XML from output folder and combine with Outlook components
            '---------------------------------------------------------------------------

            '---------------------------------------------------------------------------
            'Note: Could also be an IPM.Task
            '---------------------------------------------------------------------------

            'Open Elneto Start Individual Ribbon file
            Dim FileName As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonAppointmentCustomizeFilePath", My.Application.Info.DirectoryPath & "\RibbonAppointmentCustomize.xml")

            'Check if file exists
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                Return JustXML 'Can't find Tab Individual Ribbon file.
            End If

            Dim activeInspector As Microsoft.Office.Interop.Outlook.Inspector
            ' The active inspector is read only to log the item type. Without an active inspector,
            ' there is no item, and the type is logged as "Nothing".
            activeInspector = m_olApp.ActiveInspector
            Dim itm As Object = If(activeInspector Is Nothing, Nothing, activeInspector.CurrentItem)
            WriteToLog("GetCustomUI", "Inspector Type: " & OutlookTypeName(itm), "Engine")

            ' Both COM references are released right away so the add-in does not keep the item or
            ' inspector alive.
            YSUtil_DestroyComObject(itm)
            YSUtil_DestroyComObject(activeInspector)
            itm = Nothing

            'Open the individual file.
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustXML = ""
            Dim MiddleXML As String
            MiddleXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)
            WriteToLog("GetCustomUI", "XML: " & JustXML & MiddleXML, "Engine")
            Return JustXML & MiddleXML
        ElseIf RibbonID = "Microsoft.Outlook.Task" Then
            '--------------------------------------------------------------------
            ' No custom Ribbon for task inspectors
            Return JustXML
        Else
            ' This branch handles every remaining ribbon ID, including
            ' Microsoft.Outlook.Mail.Compose and Microsoft.Outlook.Mail.Read.
            WriteToLog("GetCustomUI", "MAPILogonComplete: " & m_mapiLogonComplete & "; Explorers.Count: " & m_olExplorers.Count & "; Inspectors.Count: " & z_inspectors.Count, "Engine")

            ErrorLine = 9
            If m_mapiLogonComplete = True Then
                'Will not get explorer for modules if user uses keyboard to handle ribbon calls explorer ribbon callback
                '  this happens when Outlook is in Sent or Calendar window when the add-in is first loaded.
                If m_olExplorers.Count = 0 Then
                    WriteToLog("GetCustomUI", "Notifying modules of new inspector on behalf of Outlook", "Engine")
                    NotifyModulesOfNewInspector()
                End If
            Else
                ErrorLine = 900
                WriteToLog("GetCustomUI", "User right clicked, preparing to initialize...", "Engine")
                'The launch menu or category ribbon can get called before
                'MAPI logon completes, so logon handling is invoked explicitly here.
                ErrorLine = 902

                WriteToLog("GetCustomUI", "...new TypeName(m_olApp): " & TypeName(m_olApp), "Engine")
                ' The logon handler is called directly because this ribbon can be requested before
                ' Outlook raises MAPILogonComplete. Modules are then notified in the same call.
                m_olApp_MAPILogonComplete()  'seems to take too long here, try explicitly calling

                ErrorLine = 904

                WriteToLog("GetCustomUI", "...notifying modules of new inspector on behalf of Outlook", "Engine")
                NotifyModulesOfNewInspector()
            End If

            ErrorLine = 10

            '---------------------------------------------------------------------------
            ' Read Elneto start file; if missing, continue without it
            '---------------------------------------------------------------------------

            'Open Elneto Start Individual Ribbon file
            Dim FileName As String
            Dim JustStartXML As String
            JustStartXML = ""
            FileName = My.Application.Info.DirectoryPath & "\RibbonStart.xml"
            ' Unlike the explorer branch, a missing start file is not fatal here. The result is
            ' then built from the module XML and the end file only.
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                WriteToLog("GetCustomUI", "Information: RibbonStart.xml file not found.  Looking for " & FileName, "Engine")
            Else
                FileNumber = FreeFile()
                FileOpen(FileNumber, FileName, OpenMode.Input)
                JustStartXML = InputString(FileNumber, LOF(FileNumber))
                FileClose(FileNumber)
                JustStartXML = CapitalizeTabName(JustStartXML)
            End If

            ErrorLine = 12
            IsInspector = False
            Dim MiddleXML As String = ""
            Dim ContextXML As String = ""
            Dim FrontTabXML As String = ""
            Dim FrontTabXMLFile As String
            'Get our edited template front tab. Set with Update initial set.
            Dim FrontTabPreamble As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "FrontTabPreamble", "      <tab idMso=""TabNewMailMessage"">" & vbCrLf & "        <group id=""ElnetoGroupFront"" label=""Elneto Software Add-Ins""" & vbCrLf & _
            "               insertBeforeMso = ""GroupClipboard""" & vbCrLf & _
            "               getVisible=""ElnetoGroup_GetVisible"">" & vbCrLf)
            ' Closes the one group and one tab that the preamble opens.
            Dim FrontTabPostamble As String = "        </group>" & vbCrLf & "      </tab>" & vbCrLf
            Dim ReadTabXML As String = ""
            Dim ReadTabPreamble As String = "      <tab idMso=""TabReadMessage"">" & vbCrLf
            Dim ReadTabPostamble As String = "      </tab>" & vbCrLf
            For ii = 0 To m_listOfAllModules.Count - 1
                Dim CRec As CModuleRecord = DirectCast(m_listOfAllModules(ii), CModuleRecord)
                ErrorLine = 14
                YSModuleAPI = CRec.ModuleInstance
                ' Per-module files are named from RegistryName. For "URLButtons" they are
                ' RibbonURLButtonsFrontTab.xml (compose only), RibbonURLButtonsFrontTabRead.xml
                ' (other ribbons), RibbonURLButtons.xml and RibbonURLButtonsContextMenus.xml. Each
                ' is optional, and module order sets the order of concatenation.
                If RibbonID = "Microsoft.Outlook.Mail.Compose" Then
                    ErrorLine = 15
                    Dim FrontTabContent As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "Ribbon" & YSModuleAPI.RegistryName & "FrontTab", "")
                    If FrontTabContent <> "" Then
                        FrontTabXML = FrontTabXML & FrontTabContent
                        IsInspector = True
                        Dim FrontTabXMLPre As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "Ribbon" & YSModuleAPI.RegistryName & "FrontTabPreamble", "")
                        If FrontTabXMLPre <> "" Then
                            If YSModuleAPI.RegistryName = "URLButtons" Then  'don't let URL group be on Elneto tab
                                Dim GroupName As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "URLButtons", "ToolbarGroupName", "")
                                If GroupName <> "" Then
                                    FrontTabXMLPre = FrontTabXMLPre.Replace("ToolbarGroupName", GroupName)
                                End If
                                GroupName = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "URLButtons", "ToolbarAfterMso", "")
                                If GroupName <> "" Then
                                    FrontTabXMLPre = FrontTabXMLPre.Replace("ToolbarAfterMso", GroupName)
                                End If
                            End If
                            ' Unlike the explorer branch, a module preamble here replaces the
                            ' default preamble instead of being appended to it. When several
                            ' modules define one, the last module in m_listOfAllModules wins. The
                            ' postamble still closes one group and one tab, so any preamble must
                            ' open exactly that.
                            FrontTabPreamble = FrontTabXMLPre
                        End If
                    End If
                End If
                ErrorLine = 16
                If RibbonID = "Microsoft.Outlook.Mail.Compose" Then
                    FrontTabXMLFile = My.Application.Info.DirectoryPath & "\Ribbon" & YSModuleAPI.RegistryName & "FrontTab.xml"
                    If My.Computer.FileSystem.FileExists(FrontTabXMLFile) Then
                        'None of the module files is required; the presence of any of them
                        ' makes this an inspector with a toolbar.
                        FileNumber = FreeFile()
                        FileOpen(FileNumber, FrontTabXMLFile, OpenMode.Input)
                        FrontTabXML = FrontTabXML & InputString(FileNumber, LOF(FileNumber))
                        FileClose(FileNumber)
                        IsInspector = True
                    End If
                Else
                    ' Read-side front tab content is wrapped only in a TabReadMessage tab, with no
                    ' group, so the file has to supply its own group element.
                    FrontTabXMLFile = My.Application.Info.DirectoryPath & "\Ribbon" & YSModuleAPI.RegistryName & "FrontTabRead.xml"
                    If My.Computer.FileSystem.FileExists(FrontTabXMLFile) Then
                        FileNumber = FreeFile()
                        FileOpen(FileNumber, FrontTabXMLFile, OpenMode.Input)
                        ReadTabXML = ReadTabXML & InputString(FileNumber, LOF(FileNumber))
                        FileClose(FileNumber)
                        IsInspector = True
                    End If
                End If
                ErrorLine = 18
                FileName = My.Application.Info.DirectoryPath & "\Ribbon" & YSModuleAPI.RegistryName & ".xml"
                WriteToLog("GetCustomUI", "Loading " & FileName, "Engine")
                If Not My.Computer.FileSystem.FileExists(FileName) Then
                    WriteToLog("GetCustomUI", "Information: " & FileName & " not found...skipping it", "Engine")
                Else
                    FileNumber = FreeFile()
                    FileOpen(FileNumber, FileName, OpenMode.Input)
                    MiddleXML = MiddleXML & InputString(FileNumber, LOF(FileNumber))
                    FileClose(FileNumber)
                    IsInspector = True
                End If
                ErrorLine = 19
                'Note: assumes only one Context file per module
                Dim ContextMenuFilePath As String = My.Application.Info.DirectoryPath & "\Ribbon" & YSModuleAPI.RegistryName & "ContextMenus.xml"
                If My.Computer.FileSystem.FileExists(ContextMenuFilePath) Then
                    FileNumber = FreeFile()
                    FileOpen(FileNumber, ContextMenuFilePath, OpenMode.Input)
                    ContextXML = ContextXML & InputString(FileNumber, LOF(FileNumber))
                    FileClose(FileNumber)
                    IsInspector = True
                End If
                YSModuleAPI = Nothing
            Next
            'Check for Elneto End file
            ErrorLine = 20
            FileName = My.Application.Info.DirectoryPath & "\RibbonEnd.xml"
            If Not My.Computer.FileSystem.FileExists(FileName) Then
                WriteToLog("GetCustomUI", "Error: RibbonEnd.xml file not found.  Looking for " & FileName, "Engine")
                Return JustXML 'Can't find End file
            End If
            Dim JustEndXML As String
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Input)
            JustEndXML = InputString(FileNumber, LOF(FileNumber))
            FileClose(FileNumber)
            'Clip off empty ribbon
            If String.IsNullOrWhiteSpace(MiddleXML) AndAlso Not String.IsNullOrEmpty(JustStartXML) Then
                ' With no module XML, the start file is cut just after "<tabs>", and every
                ' "</group>" and "</tab>" is removed from the end file, so only the tabs wrapper
                ' remains. The front tab and context menus are inserted after this step, so they
                ' survive the clipping.
                Dim EndTabsPos As Integer = JustStartXML.IndexOf("<tabs>") + Len("<tabs>")
                JustStartXML = JustStartXML.Substring(0, EndTabsPos)
                JustEndXML = JustEndXML.Replace("</group>", "")
                JustEndXML = JustEndXML.Replace("</tab>", "")
                WriteToLog("GetCustomUI", "Clipping empty tab", "Engine")
            End If
            If RibbonID = "Microsoft.Outlook.Mail.Compose" Then
                If FrontTabXML <> "" Then
                    FrontTabXML = FrontTabPreamble & FrontTabXML & FrontTabPostamble
                    JustStartXML = JustStartXML.Replace("<tabs>", "<tabs>" & vbCrLf & FrontTabXML & vbCrLf)
                    IsInspector = True
                End If
            Else
                If ReadTabXML <> "" Then
                    ReadTabXML = ReadTabPreamble & ReadTabXML & ReadTabPostamble
                    JustStartXML = JustStartXML.Replace("<tabs>", "<tabs>" & vbCrLf & ReadTabXML & vbCrLf)
                    IsInspector = True
                End If
            End If
            'Tack on any context menus collected from the modules
            If ContextXML <> "" Then
                ContextXML = "    <contextMenus>" & vbCrLf & ContextXML & vbCrLf & "    </contextMenus>" & vbCrLf & "</customUI>"
                JustEndXML = JustEndXML.Replace("</customUI>", ContextXML)
            End If
            WriteToLog("GetCustomUI", "XML: " & JustStartXML & MiddleXML & JustEndXML, "Engine")
            ' IsInspector is set only when some module contributed a file or a front-tab setting.
            ' Otherwise an empty string is returned, so Office adds no custom UI for this ribbon.
            If IsInspector Then
                Return JustStartXML & MiddleXML & JustEndXML
            Else
                JustXML = "" 'No toolbar will be shown because empty string returned
                WriteToLog("GetCustomUI", "Note: Did not find any inspector button files so no toolbar will be shown", "Engine")
                Return JustXML
            End If

        End If

' Every branch above returns, so this label is reached only through an error. ErrorLine names the
' last stage reached. JustXML is returned as it stands, which is empty unless the error came after
' the All file was read.
CatchError:
        YSUtil_MsgBox("Error occurred at line " & ErrorLine & ".  Reason: " & Err.Description, , "ElnetoSoftware.GetCustomUI")

        '---------------------------------
        Return JustXML

    End Function

#End Region

#End Region


#Region " RIBBON EVENT PROCEDURES (each control on Ribbon has a proc) "

    Public Sub Ribbon_OnLoad(ByVal ribbon As Microsoft.Office.Core.IRibbonUI)
        '-----------------------------------------------------------------------
        '   This event is triggered when the Ribbon is loaded; the routine
        'initializes the add-in, if this hasn't already been done, and
        'keeps a reference to the Ribbon when the Ribbon is visible.
        '-----------------------------------------------------------------------

        On Error GoTo CatchError

        ' PASS THE VARIABLE (your_ribbon_variable=ribbon) SO WE CAN LATER
        ' ACCESS METHODS IN THE OBJECT THE WAY WE NORMALLY DO WITH VISUAL BASIC:
        '   your_ribbon_variable.Invalidate

        If m_initializedOutlook = False Then
            m_initializedOutlook = True
            OnConnectionInitialize()
        End If
        Dim RibbonIsVisible As Boolean
        RibbonIsVisible = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonVisible", "True"))
        ' Only the first visible ribbon is kept, so later loads for other windows do not replace
        ' m_ribbon. While RibbonVisible is False, m_ribbon stays Nothing.
        If RibbonIsVisible Then
            If m_ribbon Is Nothing Then
                m_ribbon = ribbon
            End If
            WriteToLog("Ribbon_OnLoad", "Ribbon_Onload called", "Engine")
            Return
        End If
        WriteToLog("Ribbon_OnLoad", "Ribbon is invisible", "Engine")
        Return

CatchError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.Ribbon_OnLoad")

        '---------------------------------------------------------------------------
    End Sub

#Region " GROUP CALLBACKS "

    '---------------------------------------------------------------------------
    '   Note that group and tab names MUST be unique across the settings file.
    '---------------------------------------------------------------------------

    Function ElnetoGroup_ExplorerGetEnabled(ByVal control As IRibbonControl) As Boolean
        Dim enabledValue As Boolean
        ' Tags match by substring and ApprovalWorkflows is tested first, so a tag containing both
        ' names follows ApprovalWorkflows. Both settings default to False, so those buttons stay
        ' disabled until the setting is written. All other tags are enabled.
        If control.Tag.Contains("ApprovalWorkflows") Then
            enabledValue = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ApprovalWorkflows", "ButtonsEnabled", "False"))
        ElseIf control.Tag.Contains("SendIndividuallyPro") Then
            enabledValue = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "SendIndividuallyPro", "SendEmailsButtonEnabled", "False"))
        Else
            enabledValue = True
        End If
        WriteToLog("ExplorerGetEnabled", "Tag: " & control.Tag & "; Enabled: " & enabledValue, "Engine") 'Need to read value for existence message
        Return enabledValue
    End Function

    '---------------------------------------------------------------------------
    '   This routine controls the visibility of our "Elneto Software" tab.
    '    Override the GetSetting to False to make it invisible.
    '---------------------------------------------------------------------------
    Function ElnetoGroup_ExplorerGetVisible(Control As Microsoft.Office.Core.IRibbonControl) As Boolean

        On Error GoTo CatchError

        Dim RibbonVisible As Boolean
        ' This reads the same RibbonVisible setting as GetCustomUI. If the value cannot be
        ' converted, the handler shows a message and the function returns False, Boolean's
        ' default, which hides the group.
        RibbonVisible = CBool(GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "RibbonVisible", "True"))
        WriteToLog("ElnetoGroup_GetVisible", "Value: " & Control.Id & "; Visible: " & RibbonVisible, "Engine")
        Return RibbonVisible
CatchError:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.ElnetoGroup_GetVisible")
        '---------------------------------------------------------------------------
    End Function


#End Region


#End Region

End Class
