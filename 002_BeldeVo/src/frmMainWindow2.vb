' Runs the configuration window, which lists the program's modules in a grid and shows one
' module's settings page beside that grid. On Load it reads the language strings and builds the
' grid. It then creates a settings control from each *Prop.dll in the program folder by reflection
' and fills one grid row per module record; grid row N shows the record at index N - 1. A settings
' control is found by the module's RegistryName plus "Prop", so the DLL's file name ties a page to
' its module. Engine and SetAllModules must be set before the form loads, and selecting a row,
' Apply, OK and closing act on the page at m_currentlyVisibleModule.
Imports outlook = Microsoft.Office.Interop.Outlook
Imports System.Collections.ObjectModel
Imports ElnetoInterfaceEngine
Imports HookLibrary
Imports ElnetoShared

Friend Class frmMainWindow2
  ''' <summary>
  ''' Engine used to enable and disable modules, send engine messages and fetch the hotkey list. It
  ''' is set to Nothing when the form closes, whether or not closing fails.
  ''' </summary>
  Private m_engine As IEngineAPI
  Private m_olApp As outlook.Application
  ''' <summary>
  ''' Module records in grid order: index i is shown on grid row i + 1 because row 0 is the header.
  ''' Load and FormClosed read the list through this field.
  ''' </summary>
  Private m_listOfAllModules As Collection(Of Object)
  ''' <summary>
  ''' Index into m_listOfAllModules of the page now shown. The value -1 means none, and
  ''' SafeGetModule turns that into Nothing.
  ''' </summary>
  Private m_currentlyVisibleModule As Integer
  Private m_moduleErrorText As String
  Private m_initialModuleName As String
  ''' <summary>
  ''' Name of the control whose help text is in the help label, so that repeated mouse moves over
  ''' the same control skip the lookup. SetHotHelp empties it.
  ''' </summary>
  Private m_lastHotHelp As String
  ''' <summary>
  ''' Help text per control Name, filled by LoadHelpText and read by HandleMouseMove.
  ''' </summary>
  Private m_helpTexts As Dictionary(Of String, String)
  ' Language strings read from the strings file.
  Private m_langStrings As Dictionary(Of String, String)
  Private m_singleModuleMode As Boolean
  Private m_singleModuleVerticalAdjustment As Integer
  Private m_autoUpdateEnabled As Boolean
  Private m_registrationEnabled As Boolean
  ''' <summary>
  ''' True while Load fills the grid, so that SelChange events raised by moving grdModules.Row are
  ''' ignored until Load picks the first page itself.
  ''' </summary>
  Private m_initializing As Boolean
  ''' <summary>
  ''' Settings controls keyed by their DLL file name without extension, for example "XProp" for
  ''' XProp.dll. GetNamedUIElement looks them up as RegistryName &amp; "Prop", so that key must
  ''' match.
  ''' </summary>
  Private m_listOfProps As Dictionary(Of String, IModulePropAPI)

  '
  'execution of windows for usage in ShellExecute call
  '
  Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
    (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal _
    lpFile As String, ByVal lpParameters As String, ByVal _
    lpDirectory As String, ByVal nShowCmd As Integer) As Integer

  Public Property OutlookApplication() As Microsoft.Office.Interop.Outlook.Application
    Get
      OutlookApplication = m_olApp
    End Get
    Set(Value As Microsoft.Office.Interop.Outlook.Application)
      m_olApp = Value
    End Set
  End Property
  ''' <summary>
  ''' A non-empty name here wins over the LastModuleDisplay setting when Load picks the row to
  ''' select. Load does not check it against the installed modules.
  ''' </summary>
  Public WriteOnly Property SetInitialModule() As String
    Set(Value As String)
      m_initialModuleName = Value
    End Set
  End Property
  Public Property Engine() As IEngineAPI
    Get
      Engine = m_engine
    End Get
    Set(Value As IEngineAPI)
      m_engine = Value
    End Set
  End Property
  Public WriteOnly Property SetSingleModuleVerticalAdjust() As Integer
    Set(Value As Integer)
      m_singleModuleVerticalAdjustment = Value
    End Set
  End Property
  Public WriteOnly Property SetAutoUpdateEnabled() As Boolean
    Set(Value As Boolean)
      m_autoUpdateEnabled = Value
    End Set
  End Property
  Public WriteOnly Property SetRegistrationEnabled() As Boolean
    Set(Value As Boolean)
      m_registrationEnabled = Value
    End Set
  End Property
  Public WriteOnly Property SetSingleModuleMode() As Boolean
    Set(Value As Boolean)
    End Set
  End Property
  ''' <summary>
  ''' Turns Apply on, which makes OK, row changes and ModuleSaveCheck treat the current page as
  ''' changed. The DisableApply setting keeps Apply off instead.
  ''' </summary>
  Public Sub OnStatusChange()
    If (GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "DisableApply", False)) Then
      cmdApply.Enabled = False
    Else
      cmdApply.Enabled = True
    End If
  End Sub
  ' - Copy ModulesList to m_listOfAllModules.
  '*************************************************************************************
  Public Sub SetAllModules(ByRef ModulesList As Object)
    ' Load reads Count from this list, so it must be set before the form is shown; otherwise Load
    ' ends in its error box.
    m_listOfAllModules = ModulesList
  End Sub

  ''' <summary>
  ''' Disables the named module's page and clears its check box in grid column 1. The module
  ''' record's Enabled and the engine are left unchanged. Returns True only when a page exists for
  ''' that name; an unknown name makes GetNamedUIElement show an error, and this returns False.
  ''' </summary>
  Public Function DisableOnePropModule(ByRef theModuleRegistryName As String) As Boolean
    Try
      Dim result As Boolean = False
      Dim theProp As IModulePropAPI = GetNamedUIElement(theModuleRegistryName & "Prop")
      If Not theProp Is Nothing Then
        theProp.Enabled = False
        ' The module's own row is cleared: its index in the list plus one, as Load fills the grid.
        For moduleIndex As Integer = 0 To m_listOfAllModules.Count - 1
          If SafeGetModule(moduleIndex).ModuleInstance.RegistryName = theModuleRegistryName Then
            grdModules.TextMatrix(moduleIndex + 1, 1) = False
          End If
        Next
        result = True
      End If
      theProp = Nothing
      Return result
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.DisableOnePropModule")
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Opens About modally, handing it the engine and the update and registration flags the caller
  ''' set on this form.
  ''' </summary>
  Private Sub cmdAbout_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdAbout.Click
    Try
      Dim theAboutWindow As frmAbout
      theAboutWindow = New frmAbout
      With theAboutWindow
        .Engine = m_engine
        .SetAutoUpdateEnabled = m_autoUpdateEnabled
        .SetRegistrationEnabled = m_registrationEnabled
        .ShowDialog()
      End With
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.About")
    End Try
  End Sub

  ''' <summary>
  ''' Opens &lt;program folder&gt;\Help\&lt;FriendlyName&gt;.pdf with its associated program through
  ''' ShellExecute, using show flag 1. With no page visible it does nothing, and ShellExecute's
  ''' return value is not checked.
  ''' </summary>
  Private Sub cmdHelp_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdHelp.Click
    Try
      Dim curModule As CModuleRecord
      curModule = SafeGetModule(m_currentlyVisibleModule)
      If curModule Is Nothing Then
        Return
      End If
      Dim theModule As IModuleAPI = curModule.ModuleInstance()
      Dim theFriendlyName As String = theModule.FriendlyName
      Dim helpFilePath As String = My.Application.Info.DirectoryPath & "\Help\" & theFriendlyName & ".pdf"
      WriteToLog("cmdHelp", "Loading " & helpFilePath, "Engine")
      ShellExecute(0, "Open", helpFilePath, "", "", 1)
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.cmdHelp_Click")
    End Try

  End Sub

  ''' <summary>
  ''' Opens Preferences with Show rather than ShowDialog, then compares ShowToolbarTitles with the
  ''' value read before opening. Only a difference makes the engine send RefreshExplorerButtons.
  ''' </summary>
  Private Sub cmdPrefs_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdPrefs.Click
    Dim theShowTitles As Integer
    theShowTitles = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "ShowToolbarTitles", 1)
    With New frmPreferences
      .Engine = m_engine
      .MeParent = Me ' Used for color control when disabled.
      .Show()
    End With
    If theShowTitles <> GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "ShowToolbarTitles", 1) Then
      m_engine.YSSendMessageToModule("engine", "RefreshExplorerButtons")
    End If
  End Sub

  ''' <summary>
  ''' Saves only when Apply is on, then hides only if Apply ended up off. If the page is still Dirty
  ''' after Apply, or saving raised an error, Apply stays on and the window stays open.
  ''' </summary>
  Private Sub cmdOK_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdOk.Click
    If cmdApply.Enabled Then
      SaveCurrentModule()
    End If
    If cmdApply.Enabled = False Then
      Me.Hide()
    End If
  End Sub

  Private Sub cmdCancel_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdCancel.Click
    ' Hides rather than closes, so FormClosed does not run here and the hidden pages keep any
    ' unapplied edits.
    Me.Hide()
  End Sub

  Private Sub cmdApply_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdApply.Click
    SaveCurrentModule()
  End Sub

  ''' <summary>
  ''' Returns True when Apply is off, in which case it asks nothing, and also when the user picks
  ''' Yes or No. Only Cancel returns False.
  ''' </summary>
  Private Function ModuleSaveCheck() As Boolean
    ModuleSaveCheck = True
    Dim choose As MsgBoxResult
    Dim theCurModule As CModuleRecord
    If cmdApply.Enabled Then
      ' Yes saves, and No reloads the panel's stored values and drops
      ' the edits. Cancel returns False so the caller keeps the current panel.
      choose = MsgBox(CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 88) & vbCrLf & CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 89) & vbCrLf & vbCrLf & CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 90), MsgBoxStyle.YesNoCancel, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 91))
      If choose = MsgBoxResult.Yes Then
        Call SaveCurrentModule()		' Save options
      ElseIf choose = MsgBoxResult.No Then
        theCurModule = SafeGetModule(m_currentlyVisibleModule)
        If Not theCurModule Is Nothing Then
          ' LoadValues puts the page's stored values back, so the discarded edits are lost before
          ' the panel changes.
          GetNamedUIElement(theCurModule.ModuleInstance.RegistryName & "Prop").LoadValues()
        End If
        theCurModule = Nothing
      Else
        ModuleSaveCheck = False
      End If
    End If
  End Function

  ' ----------------------------------------------------------------------------
  ' Save the current configuration window options.
  ' ----------------------------------------------------------------------------
  Private Sub SaveCurrentModule()
    ' Applies the visible page. Apply is switched off only when the page no longer reports Dirty
    ' afterwards, so a page that stays Dirty keeps Apply on and stops OK from closing.
    Dim theCurModule As CModuleRecord
    Dim theModule As IModuleAPI
    Try
      theCurModule = SafeGetModule(m_currentlyVisibleModule)
      If Not theCurModule Is Nothing Then
        theModule = theCurModule.ModuleInstance
        Dim thePropCtrl As IModulePropAPI = GetNamedUIElement(theModule.RegistryName() & "Prop")
        thePropCtrl.Apply()
        If Not thePropCtrl.Dirty Then
          cmdApply.Enabled = False
        End If
        theModule = Nothing
      End If
      theCurModule = Nothing
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.frmMainWindow.SaveCurrentModule")
      ' theModule is still Nothing when the error came before the module was resolved, so the
      ' second message appears only once a module is known.
      If Not theModule Is Nothing Then
        CYSUtil.YSUtil_MsgBox("Error occurred during processing of " & theModule.RegistryName(), MsgBoxResult.Ok, "ElnetoSoftware.frmMainWindow.SaveCurrentModule")
      End If
    End Try
  End Sub

  ' Pass a message to currently visible property page.
  Private Function SendPropMessageToCurrent(ByRef theMessage As String, ByRef theData As String) As String
    ' lineNumber records how far the method got, and the error box reports it. A value of 2 means
    ' the failure came before the module record was read, and 14 means every step ran.
    Dim lineNumber As Integer = 2
    Dim mainResult As String = ""
    Try
      Dim theModuleRecord As CModuleRecord
      Dim theModule As IModuleAPI
      Dim theProp As IModulePropAPI

      theModuleRecord = SafeGetModule(m_currentlyVisibleModule)
      lineNumber = 4
      If Not theModuleRecord Is Nothing Then
        lineNumber = 6
        theModule = theModuleRecord.ModuleInstance
        lineNumber = 8
        theProp = GetNamedUIElement(theModule.RegistryName & "Prop")
        lineNumber = 12
        If Not theProp Is Nothing Then
          ' The result is "" when no page is visible or no page has that name. Otherwise it is
          ' whatever the page answers.
          mainResult = theProp.SendPropMessage(theMessage, theData)
        End If
      End If
      lineNumber = 14
      theModuleRecord = Nothing
      theModule = Nothing
      theProp = Nothing
      Return mainResult
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.SendPropMessageToCurrent")
      CYSUtil.YSUtil_MsgBox("Error occurred.  Parameters: " & theMessage & "; " & theData, MsgBoxResult.Ok, "ElnetoSoftware.SendPropMessageToCurrent")
      Return mainResult
    End Try
  End Function

  ''' <summary>
  ''' Loads the assembly at PropFileName and creates the type named after the file plus ".UC1"; for
  ''' example, C:\App\XProp.dll gives XProp.UC1. Returns Nothing when the type is absent, and also,
  ''' after an error box, when loading or the conversion to IModulePropAPI fails.
  ''' </summary>
  Public Function CreatePropObject(ByRef PropFileName As String) As IModulePropAPI
    Try
      Dim propObj As IModulePropAPI = Nothing
      Dim propTypeName As String
      propTypeName = System.IO.Path.GetFileNameWithoutExtension(PropFileName) & ".UC1"
      Dim theAssem As Reflection.Assembly
      theAssem = Reflection.Assembly.LoadFrom(PropFileName)
      propObj = theAssem.CreateInstance(propTypeName)
      Return propObj
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred loading " & PropFileName & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.CreatePropObject")
    End Try
  End Function

  ''' <summary>
  ''' Builds the whole window before showing it: strings, grid, settings pages, one row per module,
  ''' then the selection of the starting page.
  ''' </summary>
  Private Sub frmMainWindow_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
    Dim theCurModule As CModuleRecord
    Dim theModule As IModuleAPI
    Dim lineNumber As Integer
    Dim theIconPathName As String
    Dim theIcon As System.Drawing.Image
    Dim theLastModule As String = ""
    Dim moduleIndex As Integer
    Dim selectedRow As Short
    Dim theCurProp As IModulePropAPI
    Try
      ' Kept hidden until setup ends. Both the normal end and the Catch make it visible again.
      Me.Visible = False
      m_initializing = True
      m_showingMainWindow = True
      CYSUtil.YSUtil_SetTheme(Me)
      ' The language strings must be loaded first, because SetControlsWithLocalStrings,
      ' LoadHelpText and InitializeGrid all read m_langStrings.
      CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
      SetControlsWithLocalStrings()
      LoadHelpText()
      lineNumber = 2
      cmdApply.Enabled = False
      lineNumber = 4
      InitializeGrid(m_listOfAllModules.Count)
      lineNumber = 6
      ' Picks the module to select: the caller's initial name first, then the LastModuleDisplay
      ' setting.
      If m_initialModuleName <> "" Then
        theLastModule = m_initialModuleName
      Else
        theLastModule = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LastModuleDisplay")
        ' With no saved value, the first module is used and saved. A saved value that matches no
        ' installed module falls back to the first module and overwrites the setting.
        If theLastModule = "" Then
          theCurModule = SafeGetModule(0)
          If Not theCurModule Is Nothing Then
            theLastModule = theCurModule.ModuleInstance.RegistryName
            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LastModuleDisplay", theLastModule)
          End If
          theCurModule = Nothing
        Else ' Check that the last shown module is installed.
          If m_listOfAllModules.Count > 0 Then
            Dim Found As Boolean = False
            For moduleIndex = 0 To m_listOfAllModules.Count - 1
              theCurModule = m_listOfAllModules(moduleIndex)
              If theCurModule.ModuleInstance.RegistryName = theLastModule Then
                Found = True
                Exit For
              End If
              theCurModule = Nothing
            Next moduleIndex
            If Not Found Then
              theCurModule = m_listOfAllModules(0)
              theLastModule = theCurModule.ModuleInstance.RegistryName
              SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LastModuleDisplay", theLastModule)
              theCurModule = Nothing
            End If
          End If
        End If
      End If
      ' Created only when missing, so any pages already held are kept.
      If m_listOfProps Is Nothing Then
        m_listOfProps = New Dictionary(Of String, IModulePropAPI)
      End If
      lineNumber = 160
      Dim theModulesDir As IO.DirectoryInfo = New IO.DirectoryInfo(My.Application.Info.DirectoryPath)
      WriteToLog("frmMainWindow.Form_Load", "Starting to load configuration windows from: " & theModulesDir.FullName, "Engine")
      Dim nextPropFilePath As IO.FileInfo
      ' Each *Prop.dll in the program folder becomes one hidden child of picCurrentSettings, with
      ' this form as its host, stored under its file base name. A file whose control cannot be
      ' created is reported and skipped.
      For Each nextPropFilePath In theModulesDir.GetFiles("*Prop.dll")
        WriteToLog("frmMainWindow.Form_Load", "Considering: " & nextPropFilePath.FullName, "Engine")
        theCurProp = CreatePropObject(nextPropFilePath.FullName)
        If Not theCurProp Is Nothing Then
          WriteToLog("frmMainWindow.Form_Load", "Creating: " & nextPropFilePath.FullName, "Engine")
          Dim theProp As UserControl = theCurProp
          lineNumber = 162
          theCurProp.SetHost(Me)
          theProp.Visible = False
          lineNumber = 164
          Me.picCurrentSettings.Controls.Add(theProp)
          lineNumber = 168
          Dim propName As String = System.IO.Path.GetFileNameWithoutExtension(nextPropFilePath.FullName)
          m_listOfProps.Add(propName, theCurProp)
          theProp = Nothing
          WriteToLog("frmMainWindow.Form_Load", "Control loaded: " & nextPropFilePath.Name, "Engine")
        Else
          CYSUtil.YSUtil_MsgBox("Error occurred.  Control in '" & nextPropFilePath.Name & "' failed to load", , "frmMainWindow.Form_Load")
        End If
        theCurProp = Nothing
      Next nextPropFilePath
      lineNumber = 8
      WriteToLog("frmMainWindow.Form_Load", "Setting up " & m_listOfAllModules.Count & " modules", "Engine")
      ' For each record, grid row moduleIndex + 1 gets a check in column 1 when the record is
      ' Enabled. Column 2 gets Images\<RegistryName>.gif if that file exists, and column 3 gets
      ' the FriendlyName.
      For moduleIndex = 0 To m_listOfAllModules.Count - 1
        lineNumber = 10
        theCurModule = m_listOfAllModules(moduleIndex)
        If Not theCurModule Is Nothing Then
          lineNumber = 11
          theModule = theCurModule.ModuleInstance
          If Not theModule Is Nothing Then
            grdModules.Row = moduleIndex + 1
            grdModules.Col = 1
            lineNumber = 12
            If theCurModule.Enabled Then
              grdModules.SetCellCheck(grdModules.Row, grdModules.Col, C1.Win.C1FlexGrid.CheckEnum.Checked)
            End If
            grdModules.Col = 2
            lineNumber = 14
            grdModules.CellPictureAlignment = C1.Win.C1FlexGrid.Classic.PictureAlignmentSettings.flexPicAlignCenterCenter
            theIconPathName = My.Application.Info.DirectoryPath & "\Images\" & theModule.RegistryName & ".gif"
            If My.Computer.FileSystem.FileExists(theIconPathName) Then
              theIcon = System.Drawing.Image.FromFile(theIconPathName)
              If Not theIcon Is Nothing Then
                grdModules.CellPicture = theIcon
              End If
              theIcon = Nothing
            End If
            grdModules.Col = 3
            lineNumber = 16
            grdModules.Text = theModule.FriendlyName
            ' selectedRow stays 0 when no module matches theLastModule, such as an initial name
            ' that is not installed.
            If theLastModule <> "" Then
              If theModule.RegistryName = theLastModule Then
                selectedRow = CShort(moduleIndex + 1)
              End If
            End If
            lineNumber = 18
            WriteToLog("frmMainWindow.Form_Load", "RegistryName " & theModule.RegistryName, "Engine")
            theCurProp = GetNamedUIElement(theModule.RegistryName & "Prop")
            lineNumber = 19
            If Not theCurProp Is Nothing Then
              lineNumber = 194
              ' Page Enabled follows the record's Enabled, matching the check box just set.
              theCurProp.Enabled = theCurModule.Enabled
            End If
            theCurProp = Nothing
          Else
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: theModuleInstance is Nothing at index " & moduleIndex, MsgBoxResult.Ok, "ElnetoSoftware.frmMainWindow.Load")
          End If
          theModule = Nothing
        Else
          CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: theModule is Nothing at index " & moduleIndex, MsgBoxResult.Ok, "ElnetoSoftware.frmMainWindow.Load")
        End If
        theCurModule = Nothing
      Next moduleIndex
      lineNumber = 20
      ' Setting -1 and clearing m_initializing lets the direct SelChange call below show the
      ' chosen page. For example, selectedRow 3 differs from -1 + 1 = 0, so nothing is hidden and
      ' index 2 is shown. If selectedRow stayed 0, the rows are equal and no page is shown.
      m_currentlyVisibleModule = -1
      m_initializing = False
      If m_listOfAllModules.Count > 0 Then
        grdModules.Row = selectedRow
        grdModules.RowSel = selectedRow
        grdModules_SelChange(grdModules, New EventArgs)
      End If
      ' DisableApply overrides anything SelChange did to Apply.
      If (GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "DisableApply", False)) Then
        cmdApply.Enabled = False
      End If
      lineNumber = 22
      CYSUtil.YSUtil_CenterForm(Me)
      grdModules.AutoSizeRows()
      grdModules.Refresh()
      Me.Visible = True
    Catch
      Me.Visible = True
      If lineNumber = 165 Then
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ElnetoSoftware.frmMainWindow.Load (" & theModule.RegistryName & ")")
      Else
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, , "ElnetoSoftware.frmMainWindow.Load")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Stores the visible module in LastModuleDisplay, then asks each module's page
  ''' "ModuleConfiguredCorrectly". An answer of exactly "no" saves False under that module's
  ''' RegistryName and disables it in the engine. References are then released, and the Catch also
  ''' releases the module list, Outlook and the engine.
  ''' </summary>
  Private Sub frmMainWindow_FormClosed(eventSender As Object, eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    Try
      m_showingMainWindow = False
      Dim theCurModule As CModuleRecord
      Dim theModule As IModuleAPI
      Dim moduleIndex As Integer
      If m_listOfAllModules.Count > 0 Then
        theCurModule = SafeGetModule(m_currentlyVisibleModule)
        If Not theCurModule Is Nothing Then
          SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LastModuleDisplay", theCurModule.ModuleInstance.RegistryName)
          theCurModule = Nothing
        End If
        For moduleIndex = 0 To m_listOfAllModules.Count - 1
          theCurModule = m_listOfAllModules(moduleIndex)
          theModule = theCurModule.ModuleInstance
          Dim theProp As IModulePropAPI = GetNamedUIElement(theModule.RegistryName & "Prop")
          If Not theProp Is Nothing Then
            If theProp.SendPropMessage("ModuleConfiguredCorrectly", "") = "no" Then
              SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", theModule.RegistryName, False)
              m_engine.YSDisableModule(theModule.RegistryName)
            End If
          End If
          theModule = Nothing
          theCurModule = Nothing
          theProp = Nothing
        Next moduleIndex
      End If

      m_listOfProps = Nothing
      m_listOfAllModules = Nothing
      m_olApp = Nothing
      m_engine = Nothing

      Exit Sub
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.frmMainWindow.Form_Unload")
      Err.Clear()
      m_listOfAllModules = Nothing
      m_olApp = Nothing
      m_engine = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' A plain dictionary lookup. An unknown name raises an error, shows an error box and returns
  ''' Nothing, so a caller's Nothing check always follows a message already on screen.
  ''' </summary>
  Private Function GetNamedUIElement(ByRef nameOfElement As String) As IModulePropAPI
    Try
      Return (m_listOfProps(nameOfElement))
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.frmMainWindow.GetNamedUIElement")
    End Try
  End Function

  ''' <summary>
  ''' With rowCount 0, the grid is left as it is. Otherwise it gets rowCount + 1 rows with row 0 as
  ''' the header; for example, 5 modules give 6 rows. Column 0 is a hidden index, column 1 a Boolean
  ''' check box, column 2 the icon and column 3 the name, stretched to the right edge.
  ''' </summary>
  Private Sub InitializeGrid(ByRef rowCount As Integer)
    Try
      If rowCount > 0 Then
        grdModules.Clear(C1.Win.C1FlexGrid.ClearFlags.UserData)
        grdModules.Cols = 4
        grdModules.Rows = rowCount + 1

        grdModules.ColumnCollection(0).Name = "Index"
        grdModules.ColumnCollection(0).DataType = GetType(Integer)
        grdModules.ColumnCollection(0).Width = 0
        grdModules.ColumnCollection(0).Visible = False

        grdModules.ColumnCollection(1).Name = "On/Off"
        grdModules.ColumnCollection(1).Caption = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 243)
        grdModules.ColumnCollection(1).DataType = GetType(Boolean)
        grdModules.ColumnCollection(1).Width = 45

        grdModules.ColumnCollection(2).Name = "Icon"
        grdModules.ColumnCollection(2).Caption = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 244)
        grdModules.ColumnCollection(2).DataType = GetType(System.Drawing.Image)
        grdModules.ColumnCollection(2).Width = 35

        grdModules.ColumnCollection(3).Name = "Name"
        grdModules.ColumnCollection(3).Caption = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 245)
        grdModules.ColumnCollection(3).DataType = GetType(String)

        grdModules.ExtendLastCol = True
      End If
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred. RowCount: " & rowCount & "; Reason: " & Err.Description, , "ElnetoSoftware.InitializeGrid")
    End Try
  End Sub

  ''' <summary>
  ''' Takes a grid row rather than a module index, and sets the page's and the record's Enabled
  ''' together before telling the engine. When enabling, a True result from YSEnableModule sets both
  ''' back to disabled and returns False, so the click handler restores the check box. Disabling
  ''' ignores the engine's result. Returns True when the row has no module or page, and turns Apply
  ''' off whenever the row has a module.
  ''' </summary>
  Private Function EnableDisableModuleUI(ByRef gridRow As Integer, ByRef enable As Boolean) As Boolean
    Dim theCurModule As CModuleRecord
    Dim theModule As IModuleAPI
    Dim isSuccess As Boolean = True

    ' This is a grid row, not a module index, hence the minus one.
    theCurModule = SafeGetModule(gridRow - 1)
    If Not theCurModule Is Nothing Then
      theModule = theCurModule.ModuleInstance
      Dim theProp As IModulePropAPI = GetNamedUIElement(theModule.RegistryName & "Prop")
      If Not theProp Is Nothing Then
        theProp.Enabled = enable
        theCurModule.Enabled = enable
        If enable Then
          If m_engine.YSEnableModule(theModule.RegistryName) Then
            theProp.Enabled = False
            theCurModule.Enabled = False
            isSuccess = False
          End If
        Else
          m_engine.YSDisableModule(theModule.RegistryName)
        End If
      End If
      theProp = Nothing
      cmdApply.Enabled = False
    End If
    theCurModule = Nothing
    Return isSuccess
  End Function

  ''' <summary>
  ''' Only clicks in column 1 toggle a module; other columns just select the row through SelChange.
  ''' </summary>
  Private Sub grdModules_Click(sender As Object, e As EventArgs) Handles grdModules.Click
    If grdModules.Col = 1 Then
      Dim theStatus As Boolean
      Dim enabledStatus As C1.Win.C1FlexGrid.CheckEnum
      ' The row's display name loses spaces and hyphens; for example, "A-B C" becomes "ABC". If
      ' the result is in StartUpEnableAddins while AddInsStateDisableStartUps is set, or in
      ' StartUpDisableAddins while AddInsStateDisableStartUpsAndDisable is set, the click is
      ' ignored and the check box keeps its state.
      If (m_HasVolLicx) Then
        Dim moduleName As String = grdModules.GetDataDisplay(grdModules.Row, 3)
        moduleName = moduleName.Replace(" ", "")
        moduleName = moduleName.Replace("-", "")
        If (moduleName = "ScheduleRecurringEmail") Then
          moduleName = "RecurringEmail"
        End If
        If (m_VolLicx.AddInsStateDisableStartUps) Then
          If (m_VolLicx.StartUpEnableAddins IsNot Nothing) Then
            For i = 0 To m_VolLicx.StartUpEnableAddins.Count - 1
              If (moduleName = m_VolLicx.StartUpEnableAddins(i)) Then
                Exit Sub
              End If
            Next
          End If
        End If
        If (m_VolLicx.AddInsStateDisableStartUpsAndDisable) Then
          If (m_VolLicx.StartUpDisableAddins IsNot Nothing) Then
            For i = 0 To m_VolLicx.StartUpDisableAddins.Count - 1
              If (moduleName = m_VolLicx.StartUpDisableAddins(i)) Then
                Exit Sub
              End If
            Next
          End If
        End If
      End If
      ' The check box is flipped first, then put back to enabledStatus if EnableDisableModuleUI
      ' reports failure.
      enabledStatus = grdModules.GetCellCheck(grdModules.Row, grdModules.Col)
      If (enabledStatus = C1.Win.C1FlexGrid.CheckEnum.Checked) Then
        grdModules.SetCellCheck(grdModules.Row, grdModules.Col, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
        theStatus = False
      Else
        grdModules.SetCellCheck(grdModules.Row, grdModules.Col, C1.Win.C1FlexGrid.CheckEnum.Checked)
        theStatus = True
      End If
      If Not EnableDisableModuleUI(grdModules.Row, theStatus) Then
        grdModules.SetCellCheck(grdModules.Row, grdModules.Col, enabledStatus)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Acts only when the selected row is not the shown page's row. Unsaved changes are offered for
  ''' saving first, then the old page is hidden and the new one shown.
  ''' </summary>
  Private Sub grdModules_SelChange(eventSender As Object, eventArgs As EventArgs) Handles grdModules.SelChange
    If m_initializing Then Return
    If grdModules.Row <> m_currentlyVisibleModule + 1 Then
      Dim result As Boolean = True
      If cmdApply.Enabled = True Then
        result = ModuleSaveCheck()
      End If
      If (result = True) Then
        ShowHideModuleUI(m_currentlyVisibleModule, False)
        m_currentlyVisibleModule = grdModules.Row - 1
        ShowHideModuleUI(m_currentlyVisibleModule, True)
        cmdApply.Enabled = False
      Else
        ' Cancel in ModuleSaveCheck puts the selection back on the shown page's row.
        grdModules.Row = m_currentlyVisibleModule + 1
        grdModules.RowSel = m_currentlyVisibleModule + 1
      End If
    End If
    If GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "DisableApply", False) Then
      cmdApply.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' Index -1, or any index out of range, does nothing. The page is cast to UserControl to set
  ''' Visible.
  ''' </summary>
  Private Sub ShowHideModuleUI(ByRef moduleIndex As Integer, ByRef makeVisible As Boolean)
    Dim theCurModule As CModuleRecord
    Dim theModule As IModuleAPI
    Dim TheName As String
    Try
      theCurModule = SafeGetModule(moduleIndex)
      If Not theCurModule Is Nothing Then
        theModule = theCurModule.ModuleInstance
        TheName = theModule.RegistryName
        Dim propName As String = theModule.RegistryName & "Prop"
        Dim theProp As UserControl = GetNamedUIElement(propName)
        theProp.Visible = makeVisible
      End If
      theCurModule = Nothing
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ElnetoSoftware.ShowHideModuleUI (" & TheName & ")")
    End Try
  End Sub

  ''' <summary>
  ''' Returns Nothing for an index outside 0 to Count - 1. Callers can therefore pass
  ''' m_currentlyVisibleModule while it is -1, or a grid row minus one, without a check of their
  ''' own.
  ''' </summary>
  Private Function SafeGetModule(ByRef moduleIndex As Integer) As CModuleRecord
    Try
      SafeGetModule = Nothing
      If (moduleIndex >= 0) And (moduleIndex < m_listOfAllModules.Count) Then
        SafeGetModule = m_listOfAllModules(moduleIndex)
      End If
    Catch
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ElnetoSoftware.SafeGetModule")
    End Try
  End Function

  ''' <summary>
  ''' Creates a new CLog on each call and passes the arguments on in the order module name, title,
  ''' message.
  ''' </summary>
  Private Sub WriteToLog(ByRef title As String, ByRef msg As String, Optional ByRef moduleName As String = "Engine")
    Dim theLog As CLog = New CLog()
    theLog.SaveMessage(moduleName, title, msg, False)
  End Sub

  ''' <summary>
  ''' Gives frmChooseHotkey the engine's hotkey list and the caller's RegistryName and returns the
  ''' dialog's result. ioHotkey is ByRef, so the dialog can hand back the chosen keystroke through
  ''' it.
  ''' </summary>
  Public Function ChooseHotkey(callerRegistryName As String, ByRef ioHotkey As KeyStroke) As MsgBoxResult
    Dim theChooseHotKeyForm As New frmChooseHotkey()
    Dim theList As Collection(Of Object) = m_engine.YSGetHotkeyList()
    Return theChooseHotKeyForm.ShowChooseHotkey(callerRegistryName, ioHotkey, theList)
  End Function

  Private Sub HandleMouseMove(theControlName As String)
    ' An empty name clears the help label and tells the visible page to reset its own help text.
    If theControlName = "" Then
      SetHotHelp("", "")
      SendPropMessageToCurrent("ResetHelpText", "")
      Exit Sub
    End If
    ' Save time by checking if last HotHelp object clicked on was the same
    If m_lastHotHelp <> theControlName Then
      ' SetHotHelp empties m_lastHotHelp, so the name must be stored after that call; in the other
      ' order, every move would repeat the lookup.
      Dim helpText As String = CYSUtil.YSUtil_GetHelpForControl(m_helpTexts, theControlName)
      SetHotHelp(helpText, "")
      m_lastHotHelp = theControlName
      SendPropMessageToCurrent("ResetHelpText", "")
    End If
  End Sub

  ''' <summary>
  ''' Each caption comes from m_langStrings by its numeric key, so the language strings must be
  ''' loaded before this runs.
  ''' </summary>
  Private Sub SetControlsWithLocalStrings()
    Me.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 2)
    cmdAbout.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 55)
    cmdPrefs.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 56)
    cmdHelp.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 102)
    cmdOk.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 57)
    cmdCancel.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 58)
    cmdApply.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 59)
    Me.frameModules.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 241)
    Me.frameCurrentModule.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 242)
  End Sub

  ' - Create list of observable controls and their help text.
  '*************************************************************************************
  Private Sub LoadHelpText()
    ' Keys are control Names, the same values the MouseMove handlers pass to HandleMouseMove.
    m_helpTexts = New Dictionary(Of String, String)
    m_helpTexts.Add(Me.grdModules.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 60))
    m_helpTexts.Add(Me.cmdAbout.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 61))
    m_helpTexts.Add(Me.cmdPrefs.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 62))
    m_helpTexts.Add(Me.cmdOk.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 63))
    m_helpTexts.Add(Me.cmdApply.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 64))
    m_helpTexts.Add(Me.cmdCancel.Name, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 65))
  End Sub

  ' - Display help text in window UI.
  '*************************************************************************************
  Public Sub SetHotHelp(ByRef helpText As String, ByRef moduleErrorText As String)
    ' Emptying m_lastHotHelp makes the next HandleMouseMove look up help again, even over the same
    ' control.
    Me.lblHotHelp.Value = helpText
    m_lastHotHelp = ""
    m_moduleErrorText = ""
    If m_moduleErrorText <> "" Then
      'blink the error text in the Configuration Window - not implemented.
    End If
  End Sub

  Private Sub grdModules_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(grdModules.Name)
  End Sub

  Private Sub cmdAbout_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(cmdAbout.Name)
  End Sub

  Private Sub cmdPrefs_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(cmdPrefs.Name)
  End Sub

  Private Sub cmdOk_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(cmdOk.Name)
  End Sub

  Private Sub cmdApply_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(cmdApply.Name)
  End Sub

  Private Sub cmdCancel_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs)
    HandleMouseMove(cmdCancel.Name)
  End Sub

  ''' <summary>
  ''' Moving over the form itself passes the form's Name, which LoadHelpText did not add to
  ''' m_helpTexts.
  ''' </summary>
  Private Sub frmMainWindow_MouseMove(eventSender As Object, eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
    HandleMouseMove(Me.Name)
  End Sub


  Private Sub frameCurrentModule_MouseMove1(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles frameCurrentModule.MouseMove
    HandleMouseMove(frameCurrentModule.Name)
  End Sub

  ' + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + +
  ' Key press
  '
  ' Handle ESC
  ' + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + +
  Private Sub frmMainWindow_KeyPress(eventSender As Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    ' Escape, ASCII code 27, runs the Cancel handler, which hides the form. A KeyAscii of 0 marks
    ' the key press as handled.
    Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
    If KeyAscii = System.Windows.Forms.Keys.Escape Then
      cmdCancel_Click(cmdCancel, New EventArgs())
    End If
    eventArgs.KeyChar = Chr(KeyAscii)
    If KeyAscii = 0 Then
      eventArgs.Handled = True
    End If
  End Sub

End Class
