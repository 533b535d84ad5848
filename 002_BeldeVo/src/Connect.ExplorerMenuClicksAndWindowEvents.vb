Imports extensibility
Imports ElnetoInterfaceEngine.CConstantsEngine
Imports ElnetoInterfaceEngine.EventSelectors.EventSelectorType
Imports ElnetoShared
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Connect

#Region "Explorer Menu Button Handlers"

  ''' <summary>
  ''' Each of these 79 handlers forwards its arguments unchanged to ExplorerMenuClick. The shared
  ''' handler tells the buttons apart by Ctrl, because the handler itself carries no per-button
  ''' data. CancelDefault is passed ByRef end to end, so a value set by the shared handler reaches
  ''' Office and decides whether the button's built-in action runs.
  ''' </summary>
  Private Sub z_ExplorerMenu1_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu1.Click
    ' The Handles clause binds this method to whichever button z_explorerMenu1 holds when Click
    ' fires. Assigning another button to the field moves the binding, and setting the field to
    ' Nothing stops the calls. Binding is per field, so one button stored in two of these fields
    ' would reach ExplorerMenuClick twice for a single click.
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  ''' <summary>
  ''' This handler matches slot 1 except for the field named in Handles. In every handler the number
  ''' in the method name equals the field number, which is how a field's handler is found when a
  ''' slot is added or removed.
  ''' </summary>
  Private Sub z_ExplorerMenu2_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu2.Click
    ' None of these forwarders catches anything, so an exception thrown inside ExplorerMenuClick
    ' passes straight out of the handler into the caller that raised Click.
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu3_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu3.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu4_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu4.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu5_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu5.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu6_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu6.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu7_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu7.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu8_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu8.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu9_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu9.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu10_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu10.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu11_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu11.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu12_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu12.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu13_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu13.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu14_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu14.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu15_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu15.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu16_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu16.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu17_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu17.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu18_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu18.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu19_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu19.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu20_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu20.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu21_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu21.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu22_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu22.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu23_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu23.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu24_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu24.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu25_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu25.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu26_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu26.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu27_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu27.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu28_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu28.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu29_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu29.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu30_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu30.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu31_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu31.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu32_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu32.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu33_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu33.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu34_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu34.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu35_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu35.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu36_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu36.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu37_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu37.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu38_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu38.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu39_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu39.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu40_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu40.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu41_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu41.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu42_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu42.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu43_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu43.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu44_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu44.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu45_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu45.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu46_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu46.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu47_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu47.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu48_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu48.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu49_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu49.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu50_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu50.Click
    ' This forwarder neither reads nor changes CancelDefault. The value Office supplies goes in,
    ' and whatever ExplorerMenuClick leaves in it comes back out.
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu51_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu51.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu52_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu52.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu53_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu53.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu54_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu54.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu55_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu55.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu56_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu56.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu57_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu57.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu58_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu58.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu59_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu59.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu60_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu60.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu61_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu61.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu62_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu62.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu63_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu63.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu64_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu64.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu65_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu65.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu66_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu66.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu67_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu67.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu68_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu68.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu69_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu69.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu70_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu70.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu71_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu71.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu72_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu72.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu73_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu73.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu74_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu74.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu75_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu75.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu76_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu76.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu77_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu77.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu78_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu78.Click
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
  Private Sub z_ExplorerMenu79_Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerMenu79.Click
    ' Slot 79 is the highest field these handlers cover. A button held in no numbered field never
    ' reaches ExplorerMenuClick through them.
    ExplorerMenuClick(Ctrl, CancelDefault)
  End Sub
#End Region
#Region "Explorer Events"
  ''' <summary>
  ''' Passes the slot's own explorer so the shared ItemEvent handling knows which main window
  ''' changed folder. All ten handlers pass the same fixed False and "" arguments.
  ''' </summary>
  Private Sub z_explorer1_FolderSwitch() Handles z_explorer1.FolderSwitch
    ' Outlook's FolderSwitch event carries no arguments, so the explorer reference is the only
    ' context passed on, and the folder now showing has to be read from that explorer.
    ' ExpFolderSwitch tells ItemEvent which kind of event it is handling.
    ItemEvent(ExpFolderSwitch, z_explorer1, False, "")
  End Sub
  Private Sub z_explorer2_FolderSwitch() Handles z_explorer2.FolderSwitch
    ' Each explorer slot has its own FolderSwitch handler bound to its own field. Switching
    ' folders in one window raises only that slot's handler and leaves the other slots quiet.
    ItemEvent(ExpFolderSwitch, z_explorer2, False, "")
  End Sub
  Private Sub z_explorer3_FolderSwitch() Handles z_explorer3.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer3, False, "")
  End Sub
  Private Sub z_explorer4_FolderSwitch() Handles z_explorer4.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer4, False, "")
  End Sub
  Private Sub z_explorer5_FolderSwitch() Handles z_explorer5.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer5, False, "")
  End Sub
  Private Sub z_explorer6_FolderSwitch() Handles z_explorer6.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer6, False, "")
  End Sub
  Private Sub z_explorer7_FolderSwitch() Handles z_explorer7.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer7, False, "")
  End Sub
  Private Sub z_explorer8_FolderSwitch() Handles z_explorer8.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer8, False, "")
  End Sub
  Private Sub z_explorer9_FolderSwitch() Handles z_explorer9.FolderSwitch
    ItemEvent(ExpFolderSwitch, z_explorer9, False, "")
  End Sub
  Private Sub z_explorer10_FolderSwitch() Handles z_explorer10.FolderSwitch
    ' Slot 10 is the last explorer field. An explorer window held in none of the ten fields raises
    ' no FolderSwitch or Close that reaches ItemEvent or ExplorerClose.
    ItemEvent(ExpFolderSwitch, z_explorer10, False, "")
  End Sub
  ''' <summary>
  ''' ExplorerClose must run while the field still refers to the closing window. Clearing the field
  ''' first would pass Nothing.
  ''' </summary>
  Private Sub z_explorer1_Close() Handles z_explorer1.Close
    ' Nothing here catches, so if ExplorerClose throws, the next line that clears the field is
    ' skipped. The slot then still holds the closed explorer and stays bound to its events.
    ExplorerClose(z_explorer1)
    ' Setting a WithEvents field to Nothing detaches its FolderSwitch and Close handlers and
    ' leaves the slot empty for later reuse.
    z_explorer1 = Nothing

  End Sub
  Private Sub z_explorer2_Close() Handles z_explorer2.Close
    ' This handler repeats slot 1's two steps in the same order. It hands the explorer over, then
    ' clears only its own slot and leaves the other nine untouched.
    ExplorerClose(z_explorer2)
    z_explorer2 = Nothing

  End Sub
  Private Sub z_explorer3_Close() Handles z_explorer3.Close
    ExplorerClose(z_explorer3)
    z_explorer3 = Nothing
  End Sub
  Private Sub z_explorer4_Close() Handles z_explorer4.Close
    ExplorerClose(z_explorer4)
    z_explorer4 = Nothing
  End Sub
  Private Sub z_explorer5_Close() Handles z_explorer5.Close
    ExplorerClose(z_explorer5)
    z_explorer5 = Nothing
  End Sub
  Private Sub z_explorer6_Close() Handles z_explorer6.Close
    ExplorerClose(z_explorer6)
    z_explorer6 = Nothing
  End Sub
  Private Sub z_explorer7_Close() Handles z_explorer7.Close
    ExplorerClose(z_explorer7)
    z_explorer7 = Nothing
  End Sub

  ''' <summary>
  ''' Each Close handler clears its field only after ExplorerClose returns. While ExplorerClose
  ''' runs, the closing window's slot therefore still reads as occupied.
  ''' </summary>
  Private Sub z_explorer8_Close() Handles z_explorer8.Close
    ExplorerClose(z_explorer8)
    z_explorer8 = Nothing
  End Sub

  Private Sub z_explorer9_Close() Handles z_explorer9.Close
    ExplorerClose(z_explorer9)
    z_explorer9 = Nothing
  End Sub
  Private Sub z_explorer10_Close() Handles z_explorer10.Close
    ExplorerClose(z_explorer10)
    ' If one explorer object sat in two slots, both Close handlers would run for one window.
    ' ExplorerClose would then be called twice, and each handler would clear only its own field.
    z_explorer10 = Nothing
  End Sub
#End Region
#Region "Inspector Menu Button Handlers"
  Private Function MapInspectorMenu(cmdMenu As CommandBarButton) As Boolean

    Return True

  End Function

  Private Sub UnmapInspectorMenu(cmdTag As String)

  End Sub

  Private Function SafeMapInspectorButton(cmdButton As CommandBarButton) As Boolean
    Return True
  End Function

  Private Function MapInspectorButton(cmdButton As CommandBarButton) As Boolean
    Return True
  End Function
  Private Sub UnmapInspectorButton(cmdTag As String)

  End Sub
#End Region
#Region "Inspector Events"
  ''' <summary>
  ''' Outlook raises Activate each time this inspector window becomes the active window, not only
  ''' when it first opens, so InspectorActivate can run many times for one item. A single
  ''' z_inspector field serves here, unlike the ten explorer slots, so only the inspector it
  ''' currently holds raises this event.
  ''' </summary>
  Private Sub z_inspector_Activate() Handles z_inspector.Activate
    InspectorActivate(z_inspector)
  End Sub
  ''' <summary>
  ''' Releases the open item before the shared close handling. Any failure here is shown to the user
  ''' instead of being raised into Outlook.
  ''' </summary>
  Private Sub z_inspector_Close() Handles z_inspector.Close

    ' The release and both GC calls share one Try. If releasing the item fails, the collection is
    ' skipped as well, the error goes to a message box, and the handler carries on to
    ' InspectorClose.
    Try
      ' Reading CurrentItem throws if z_inspector is Nothing or the item is no longer reachable.
      ' The Catch below handles either case.
      CYSUtil.YSUtil_DestroyComObject(z_inspector.CurrentItem)
      ' Collect and then WaitForPendingFinalizers, in that order, so wrappers that are no longer
      ' referenced are finalized and drop their COM references before this handler goes on.
      System.GC.Collect()
      ' WaitForPendingFinalizers blocks the calling thread until every finalizer queued by the
      ' collection above has finished. Only then does control move on to InspectorClose.
      System.GC.WaitForPendingFinalizers()
    Catch ex As System.Exception
      ' The title names this handler so a reported message shows where the failure happened.
      CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, , "ElnetoSoftware.z_inspector_Close")
    End Try


    ' This call sits outside the Try, so InspectorClose always runs, even when releasing the item
    ' failed.
    InspectorClose(z_inspector)
  End Sub

#End Region

#Region "IDTExtensibility2 Implementation"
  ''' <summary>
  ''' Required by IDTExtensibility2. Nothing in this class reacts to changes in the loaded add-in
  ''' list.
  ''' </summary>
  Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

  End Sub

#End Region

End Class
