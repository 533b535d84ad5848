' Holds fixed sets of numbered Outlook command bar buttons, menu buttons, explorers and shared
' item collections for Connect, along with the routines that fill and release them.
' MapExplorerButton puts each new toolbar button in the lowest-numbered empty z_explorerButton
' slot, gives it a matching "SS:n" tag and logs the pairing. ClearOutAllExplorerItems,
' ClearOutAllInspectorItems and SetFoldersToNothing release references by assigning Nothing.
' Releasing the buttons empties their slots, so MapExplorerButton can hand the same numbers and
' tags out again.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoShared


Partial Public Class Connect

    ''' <summary>
    ''' Menu button slots numbered 14 to 79. They are declared WithEvents, so a button stored in one
    ''' raises its events into this class through that field, and assigning Nothing in
    ''' ClearOutAllExplorerItems breaks that link.
    ''' </summary>
    Private WithEvents z_explorerMenu14 As CommandBarButton
    Private WithEvents z_explorerMenu15 As CommandBarButton
    Private WithEvents z_explorerMenu16 As CommandBarButton
    Private WithEvents z_explorerMenu17 As CommandBarButton
    Private WithEvents z_explorerMenu18 As CommandBarButton
    Private WithEvents z_explorerMenu19 As CommandBarButton
    Private WithEvents z_explorerMenu20 As CommandBarButton
    Private WithEvents z_explorerMenu21 As CommandBarButton
    Private WithEvents z_explorerMenu22 As CommandBarButton
    Private WithEvents z_explorerMenu23 As CommandBarButton
    Private WithEvents z_explorerMenu24 As CommandBarButton
    Private WithEvents z_explorerMenu25 As CommandBarButton
    Private WithEvents z_explorerMenu26 As CommandBarButton
    Private WithEvents z_explorerMenu27 As CommandBarButton
    Private WithEvents z_explorerMenu28 As CommandBarButton
    Private WithEvents z_explorerMenu29 As CommandBarButton
    Private WithEvents z_explorerMenu30 As CommandBarButton
    Private WithEvents z_explorerMenu31 As CommandBarButton
    Private WithEvents z_explorerMenu32 As CommandBarButton
    Private WithEvents z_explorerMenu33 As CommandBarButton
    Private WithEvents z_explorerMenu34 As CommandBarButton
    Private WithEvents z_explorerMenu35 As CommandBarButton
    Private WithEvents z_explorerMenu36 As CommandBarButton
    Private WithEvents z_explorerMenu37 As CommandBarButton
    Private WithEvents z_explorerMenu38 As CommandBarButton
    Private WithEvents z_explorerMenu39 As CommandBarButton
    Private WithEvents z_explorerMenu40 As CommandBarButton
    Private WithEvents z_explorerMenu41 As CommandBarButton
    Private WithEvents z_explorerMenu42 As CommandBarButton
    Private WithEvents z_explorerMenu43 As CommandBarButton
    Private WithEvents z_explorerMenu44 As CommandBarButton
    Private WithEvents z_explorerMenu45 As CommandBarButton
    Private WithEvents z_explorerMenu46 As CommandBarButton
    Private WithEvents z_explorerMenu47 As CommandBarButton
    Private WithEvents z_explorerMenu48 As CommandBarButton
    Private WithEvents z_explorerMenu49 As CommandBarButton
    Private WithEvents z_explorerMenu50 As CommandBarButton
    Private WithEvents z_explorerMenu51 As CommandBarButton
    Private WithEvents z_explorerMenu52 As CommandBarButton
    Private WithEvents z_explorerMenu53 As CommandBarButton
    Private WithEvents z_explorerMenu54 As CommandBarButton
    Private WithEvents z_explorerMenu55 As CommandBarButton
    Private WithEvents z_explorerMenu56 As CommandBarButton
    Private WithEvents z_explorerMenu57 As CommandBarButton
    Private WithEvents z_explorerMenu58 As CommandBarButton
    Private WithEvents z_explorerMenu59 As CommandBarButton
    Private WithEvents z_explorerMenu60 As CommandBarButton
    Private WithEvents z_explorerMenu61 As CommandBarButton
    Private WithEvents z_explorerMenu62 As CommandBarButton
    Private WithEvents z_explorerMenu63 As CommandBarButton
    Private WithEvents z_explorerMenu64 As CommandBarButton
    Private WithEvents z_explorerMenu65 As CommandBarButton
    Private WithEvents z_explorerMenu66 As CommandBarButton
    Private WithEvents z_explorerMenu67 As CommandBarButton
    Private WithEvents z_explorerMenu68 As CommandBarButton
    Private WithEvents z_explorerMenu69 As CommandBarButton
    Private WithEvents z_explorerMenu70 As CommandBarButton
    Private WithEvents z_explorerMenu71 As CommandBarButton
    Private WithEvents z_explorerMenu72 As CommandBarButton
    Private WithEvents z_explorerMenu73 As CommandBarButton
    Private WithEvents z_explorerMenu74 As CommandBarButton
    Private WithEvents z_explorerMenu75 As CommandBarButton
    Private WithEvents z_explorerMenu76 As CommandBarButton
    Private WithEvents z_explorerMenu77 As CommandBarButton
    Private WithEvents z_explorerMenu78 As CommandBarButton
    ''' <summary>
    ''' z_explorerMenu79 is the highest menu slot, the same top number as z_explorerButton79 and the
    ''' "SS:79" tag that MapExplorerButton can write.
    ''' </summary>
    Private WithEvents z_explorerMenu79 As CommandBarButton

#Region "Common ElnetoViewEngine, ElnetoMSCalEngine, ElnetoMSCardEngine, ElnetoTutisEngine Code"

    ''' <summary>
    ''' Releases every numbered explorer button, menu button and explorer reference by setting it to
    ''' Nothing, in three runs: buttons 1 to 79, menus 1 to 79, then explorers 1 to 10. Afterwards
    ''' all 79 button slots are empty, so the next MapExplorerButton call starts again at slot 1
    ''' with tag "SS:1".
    ''' </summary>
    Private Sub ClearOutAllExplorerItems()
        ' If any assignment raises an error, On Error Resume Next moves on to the next line, so
        ' every later field is still set to Nothing rather than the routine stopping part way.
        On Error Resume Next

        ' Button slots are cleared first. Emptying a WithEvents field also unhooks the handlers
        ' bound to that field from the button it held.
        z_explorerButton1 = Nothing
        z_explorerButton2 = Nothing
        z_explorerButton3 = Nothing
        z_explorerButton4 = Nothing
        z_explorerButton5 = Nothing
        z_explorerButton6 = Nothing
        z_explorerButton7 = Nothing
        z_explorerButton8 = Nothing
        z_explorerButton9 = Nothing
        z_explorerButton10 = Nothing
        z_explorerButton11 = Nothing
        z_explorerButton12 = Nothing
        z_explorerButton13 = Nothing
        z_explorerButton14 = Nothing
        z_explorerButton15 = Nothing
        z_explorerButton16 = Nothing
        z_explorerButton17 = Nothing
        z_explorerButton18 = Nothing
        z_explorerButton19 = Nothing
        z_explorerButton20 = Nothing
        z_explorerButton21 = Nothing
        z_explorerButton22 = Nothing
        z_explorerButton23 = Nothing
        z_explorerButton24 = Nothing
        z_explorerButton25 = Nothing
        z_explorerButton26 = Nothing
        z_explorerButton27 = Nothing
        z_explorerButton28 = Nothing
        z_explorerButton29 = Nothing
        z_explorerButton30 = Nothing
        z_explorerButton31 = Nothing
        z_explorerButton32 = Nothing
        z_explorerButton33 = Nothing
        z_explorerButton34 = Nothing
        z_explorerButton35 = Nothing
        z_explorerButton36 = Nothing
        z_explorerButton37 = Nothing
        z_explorerButton38 = Nothing
        z_explorerButton39 = Nothing
        z_explorerButton40 = Nothing
        z_explorerButton41 = Nothing
        z_explorerButton42 = Nothing
        z_explorerButton43 = Nothing
        z_explorerButton44 = Nothing
        z_explorerButton45 = Nothing
        z_explorerButton46 = Nothing
        z_explorerButton47 = Nothing
        z_explorerButton48 = Nothing
        z_explorerButton49 = Nothing
        z_explorerButton50 = Nothing
        z_explorerButton51 = Nothing
        z_explorerButton52 = Nothing
        z_explorerButton53 = Nothing
        z_explorerButton54 = Nothing
        z_explorerButton55 = Nothing
        z_explorerButton56 = Nothing
        z_explorerButton57 = Nothing
        z_explorerButton58 = Nothing
        z_explorerButton59 = Nothing
        z_explorerButton60 = Nothing
        z_explorerButton61 = Nothing
        z_explorerButton62 = Nothing
        z_explorerButton63 = Nothing
        z_explorerButton64 = Nothing
        z_explorerButton65 = Nothing
        z_explorerButton66 = Nothing
        z_explorerButton67 = Nothing
        z_explorerButton68 = Nothing
        z_explorerButton69 = Nothing
        z_explorerButton70 = Nothing
        z_explorerButton71 = Nothing
        z_explorerButton72 = Nothing
        z_explorerButton73 = Nothing
        z_explorerButton74 = Nothing
        z_explorerButton75 = Nothing
        z_explorerButton76 = Nothing
        z_explorerButton77 = Nothing
        z_explorerButton78 = Nothing
        ' Once slot 79 is cleared, the whole button table is free again for MapExplorerButton.
        z_explorerButton79 = Nothing


        ' Menu slots are cleared next in the same way, 1 through 79, the same count as the button
        ' slots.
        z_explorerMenu1 = Nothing
        z_explorerMenu2 = Nothing
        z_explorerMenu3 = Nothing
        z_explorerMenu4 = Nothing
        z_explorerMenu5 = Nothing
        z_explorerMenu6 = Nothing
        z_explorerMenu7 = Nothing
        z_explorerMenu8 = Nothing
        z_explorerMenu9 = Nothing
        z_explorerMenu10 = Nothing
        z_explorerMenu11 = Nothing
        z_explorerMenu12 = Nothing
        z_explorerMenu13 = Nothing
        z_explorerMenu14 = Nothing
        z_explorerMenu15 = Nothing
        z_explorerMenu16 = Nothing
        z_explorerMenu17 = Nothing
        z_explorerMenu18 = Nothing
        z_explorerMenu19 = Nothing
        z_explorerMenu20 = Nothing
        z_explorerMenu21 = Nothing
        z_explorerMenu22 = Nothing
        z_explorerMenu23 = Nothing
        z_explorerMenu24 = Nothing
        z_explorerMenu25 = Nothing
        z_explorerMenu26 = Nothing
        z_explorerMenu27 = Nothing
        z_explorerMenu28 = Nothing
        z_explorerMenu29 = Nothing
        z_explorerMenu30 = Nothing
        z_explorerMenu31 = Nothing
        z_explorerMenu32 = Nothing
        z_explorerMenu33 = Nothing
        z_explorerMenu34 = Nothing
        z_explorerMenu35 = Nothing
        z_explorerMenu36 = Nothing
        z_explorerMenu37 = Nothing
        z_explorerMenu38 = Nothing
        z_explorerMenu39 = Nothing
        z_explorerMenu40 = Nothing
        z_explorerMenu41 = Nothing
        z_explorerMenu42 = Nothing
        z_explorerMenu43 = Nothing
        z_explorerMenu44 = Nothing
        z_explorerMenu45 = Nothing
        z_explorerMenu46 = Nothing
        z_explorerMenu47 = Nothing
        z_explorerMenu48 = Nothing
        z_explorerMenu49 = Nothing
        z_explorerMenu50 = Nothing
        z_explorerMenu51 = Nothing
        z_explorerMenu52 = Nothing
        z_explorerMenu53 = Nothing
        z_explorerMenu54 = Nothing
        z_explorerMenu55 = Nothing
        z_explorerMenu56 = Nothing
        z_explorerMenu57 = Nothing
        z_explorerMenu58 = Nothing
        z_explorerMenu59 = Nothing
        z_explorerMenu60 = Nothing
        z_explorerMenu61 = Nothing
        z_explorerMenu62 = Nothing
        z_explorerMenu63 = Nothing
        z_explorerMenu64 = Nothing
        z_explorerMenu65 = Nothing
        z_explorerMenu66 = Nothing
        z_explorerMenu67 = Nothing
        z_explorerMenu68 = Nothing
        z_explorerMenu69 = Nothing
        z_explorerMenu70 = Nothing
        z_explorerMenu71 = Nothing
        z_explorerMenu72 = Nothing
        z_explorerMenu73 = Nothing
        z_explorerMenu74 = Nothing
        z_explorerMenu75 = Nothing
        z_explorerMenu76 = Nothing
        z_explorerMenu77 = Nothing
        z_explorerMenu78 = Nothing
        z_explorerMenu79 = Nothing

        ' Explorer references only run from 1 to 10, far fewer than the button and menu slots.
        z_explorer1 = Nothing
        z_explorer2 = Nothing
        z_explorer3 = Nothing
        z_explorer4 = Nothing
        z_explorer5 = Nothing
        z_explorer6 = Nothing
        z_explorer7 = Nothing
        z_explorer8 = Nothing
        z_explorer9 = Nothing
        z_explorer10 = Nothing
    End Sub

    ''' <summary>
    ''' Drops the single inspector reference. Unlike the explorer routine it has no On Error Resume
    ''' Next, so an error from the assignment goes back to the caller.
    ''' </summary>
    Private Sub ClearOutAllInspectorItems()
        z_inspector = Nothing
    End Sub

    ''' <summary>
    ''' Releases the shared item collections. It walks m_itemsList, then sets the ten
    ''' m_rdoSharedItems fields and finally m_itemsList itself to Nothing.
    ''' </summary>
    Private Sub SetFoldersToNothing()
        ' Errors are stepped past line by line rather than thrown. Reading Count on a Nothing
        ' m_itemsList, or casting an entry that is not an Items, therefore does not keep the later
        ' assignments from running.
        On Error Resume Next


        Dim index As Integer

        ' The list is read here, before it is set to Nothing at the end. When Count is zero the
        ' range is 0 To -1 and the body does not run.
        For index = 0 To m_itemsList.Count - 1

            ' Each entry is cast to the Outlook Items type into a local that goes out of scope at
            ' the end of the iteration. The list's own hold on its entries ends only when the list
            ' is set to Nothing below.
            Dim item = CType(m_itemsList(index), Items)

        Next

        ' The ten shared item fields are emptied before the list. Each assignment stands alone, so
        ' an error on one still leaves the others cleared.
        m_rdoSharedItems1 = Nothing
        m_rdoSharedItems2 = Nothing
        m_rdoSharedItems3 = Nothing
        m_rdoSharedItems4 = Nothing
        m_rdoSharedItems5 = Nothing
        m_rdoSharedItems6 = Nothing
        m_rdoSharedItems7 = Nothing
        m_rdoSharedItems8 = Nothing
        m_rdoSharedItems9 = Nothing
        m_rdoSharedItems10 = Nothing

        ' The list is emptied last. A second call then finds it Nothing, and the Count read in the
        ' loop errors and is skipped under On Error Resume Next.
        m_itemsList = Nothing
    End Sub

    ''' <summary>
    ''' Stores cmdButton in the first empty z_explorerButton slot, checked from 1 upward, tags the
    ''' button "SS:" plus that slot number and logs the pairing. For example, with slots 1 to 3
    ''' filled and slot 4 empty, the button lands in slot 4 with tag "SS:4". If slot 2 is later set
    ''' to Nothing, the next button fills slot 2 before any higher one. It returns True in every
    ''' case, so the result does not tell callers whether a slot was found.
    ''' </summary>
    Private Function MapExplorerButton(cmdButton As CommandBarButton) As Boolean
        ' A Nothing button gets no slot, tag or log entry, yet True is still returned.
        If cmdButton IsNot Nothing Then
            ' sTag ends up holding "SS:n" for whichever slot n takes the button, and only one slot
            ' is chosen per call.
            Dim sTag As String = Nothing
            ' The chain tests slots in order and stops at the first one that is Nothing, so the
            ' lowest free number always wins.
            If z_explorerButton1 Is Nothing Then
                ' Storing the button in a WithEvents field connects its events to any handler
                ' bound to z_explorerButton1.
                z_explorerButton1 = cmdButton
                sTag = "SS:1"
            ElseIf z_explorerButton2 Is Nothing Then
                z_explorerButton2 = cmdButton
                sTag = "SS:2"
            ElseIf z_explorerButton3 Is Nothing Then
                z_explorerButton3 = cmdButton
                sTag = "SS:3"
            ElseIf z_explorerButton4 Is Nothing Then
                z_explorerButton4 = cmdButton
                sTag = "SS:4"
            ElseIf z_explorerButton5 Is Nothing Then
                z_explorerButton5 = cmdButton
                sTag = "SS:5"
            ElseIf z_explorerButton6 Is Nothing Then
                z_explorerButton6 = cmdButton
                sTag = "SS:6"
            ElseIf z_explorerButton7 Is Nothing Then
                z_explorerButton7 = cmdButton
                sTag = "SS:7"
            ElseIf z_explorerButton8 Is Nothing Then
                z_explorerButton8 = cmdButton
                sTag = "SS:8"
            ElseIf z_explorerButton9 Is Nothing Then
                z_explorerButton9 = cmdButton
                sTag = "SS:9"
            ElseIf z_explorerButton10 Is Nothing Then
                ' From slot 10 on the tag has two digits, as in "SS:10", so the tag length is not
                ' fixed.
                z_explorerButton10 = cmdButton
                sTag = "SS:10"
            ElseIf z_explorerButton11 Is Nothing Then
                z_explorerButton11 = cmdButton
                sTag = "SS:11"
            ElseIf z_explorerButton12 Is Nothing Then
                z_explorerButton12 = cmdButton
                sTag = "SS:12"
            ElseIf z_explorerButton13 Is Nothing Then
                z_explorerButton13 = cmdButton
                sTag = "SS:13"
            ElseIf z_explorerButton14 Is Nothing Then
                z_explorerButton14 = cmdButton
                sTag = "SS:14"
            ElseIf z_explorerButton15 Is Nothing Then
                z_explorerButton15 = cmdButton
                sTag = "SS:15"
            ElseIf z_explorerButton16 Is Nothing Then
                z_explorerButton16 = cmdButton
                sTag = "SS:16"
            ElseIf z_explorerButton17 Is Nothing Then
                z_explorerButton17 = cmdButton
                sTag = "SS:17"
            ElseIf z_explorerButton18 Is Nothing Then
                z_explorerButton18 = cmdButton
                sTag = "SS:18"
            ElseIf z_explorerButton19 Is Nothing Then
                z_explorerButton19 = cmdButton
                sTag = "SS:19"
            ElseIf z_explorerButton20 Is Nothing Then
                z_explorerButton20 = cmdButton
                sTag = "SS:20"
            ElseIf z_explorerButton21 Is Nothing Then
                z_explorerButton21 = cmdButton
                sTag = "SS:21"
            ElseIf z_explorerButton22 Is Nothing Then
                z_explorerButton22 = cmdButton
                sTag = "SS:22"
            ElseIf z_explorerButton23 Is Nothing Then
                z_explorerButton23 = cmdButton
                sTag = "SS:23"
            ElseIf z_explorerButton24 Is Nothing Then
                z_explorerButton24 = cmdButton
                sTag = "SS:24"
            ElseIf z_explorerButton25 Is Nothing Then
                z_explorerButton25 = cmdButton
                sTag = "SS:25"
            ElseIf z_explorerButton26 Is Nothing Then
                z_explorerButton26 = cmdButton
                sTag = "SS:26"
            ElseIf z_explorerButton27 Is Nothing Then
                z_explorerButton27 = cmdButton
                sTag = "SS:27"
            ElseIf z_explorerButton28 Is Nothing Then
                z_explorerButton28 = cmdButton
                sTag = "SS:28"
            ElseIf z_explorerButton29 Is Nothing Then
                z_explorerButton29 = cmdButton
                sTag = "SS:29"
            ElseIf z_explorerButton30 Is Nothing Then
                z_explorerButton30 = cmdButton
                sTag = "SS:30"
            ElseIf z_explorerButton31 Is Nothing Then
                z_explorerButton31 = cmdButton
                sTag = "SS:31"
            ElseIf z_explorerButton32 Is Nothing Then
                z_explorerButton32 = cmdButton
                sTag = "SS:32"
            ElseIf z_explorerButton33 Is Nothing Then
                z_explorerButton33 = cmdButton
                sTag = "SS:33"
            ElseIf z_explorerButton34 Is Nothing Then
                z_explorerButton34 = cmdButton
                sTag = "SS:34"
            ElseIf z_explorerButton35 Is Nothing Then
                z_explorerButton35 = cmdButton
                sTag = "SS:35"
            ElseIf z_explorerButton36 Is Nothing Then
                z_explorerButton36 = cmdButton
                sTag = "SS:36"
            ElseIf z_explorerButton37 Is Nothing Then
                z_explorerButton37 = cmdButton
                sTag = "SS:37"
            ElseIf z_explorerButton38 Is Nothing Then
                z_explorerButton38 = cmdButton
                sTag = "SS:38"
            ElseIf z_explorerButton39 Is Nothing Then
                z_explorerButton39 = cmdButton
                sTag = "SS:39"
            ElseIf z_explorerButton40 Is Nothing Then
                z_explorerButton40 = cmdButton
                sTag = "SS:40"
            ElseIf z_explorerButton41 Is Nothing Then
                z_explorerButton41 = cmdButton
                sTag = "SS:41"
            ElseIf z_explorerButton42 Is Nothing Then
                z_explorerButton42 = cmdButton
                sTag = "SS:42"
            ElseIf z_explorerButton43 Is Nothing Then
                z_explorerButton43 = cmdButton
                sTag = "SS:43"
            ElseIf z_explorerButton44 Is Nothing Then
                z_explorerButton44 = cmdButton
                sTag = "SS:44"
            ElseIf z_explorerButton45 Is Nothing Then
                z_explorerButton45 = cmdButton
                sTag = "SS:45"
            ElseIf z_explorerButton46 Is Nothing Then
                z_explorerButton46 = cmdButton
                sTag = "SS:46"
            ElseIf z_explorerButton47 Is Nothing Then
                z_explorerButton47 = cmdButton
                sTag = "SS:47"
            ElseIf z_explorerButton48 Is Nothing Then
                z_explorerButton48 = cmdButton
                sTag = "SS:48"
            ElseIf z_explorerButton49 Is Nothing Then
                z_explorerButton49 = cmdButton
                sTag = "SS:49"
            ElseIf z_explorerButton50 Is Nothing Then
                z_explorerButton50 = cmdButton
                sTag = "SS:50"
            ElseIf z_explorerButton51 Is Nothing Then
                z_explorerButton51 = cmdButton
                sTag = "SS:51"
            ElseIf z_explorerButton52 Is Nothing Then
                z_explorerButton52 = cmdButton
                sTag = "SS:52"
            ElseIf z_explorerButton53 Is Nothing Then
                z_explorerButton53 = cmdButton
                sTag = "SS:53"
            ElseIf z_explorerButton54 Is Nothing Then
                z_explorerButton54 = cmdButton
                sTag = "SS:54"
            ElseIf z_explorerButton55 Is Nothing Then
                z_explorerButton55 = cmdButton
                sTag = "SS:55"
            ElseIf z_explorerButton56 Is Nothing Then
                z_explorerButton56 = cmdButton
                sTag = "SS:56"
            ElseIf z_explorerButton57 Is Nothing Then
                z_explorerButton57 = cmdButton
                sTag = "SS:57"
            ElseIf z_explorerButton58 Is Nothing Then
                z_explorerButton58 = cmdButton
                sTag = "SS:58"
            ElseIf z_explorerButton59 Is Nothing Then
                z_explorerButton59 = cmdButton
                sTag = "SS:59"
            ElseIf z_explorerButton60 Is Nothing Then
                z_explorerButton60 = cmdButton
                sTag = "SS:60"
            ElseIf z_explorerButton61 Is Nothing Then
                z_explorerButton61 = cmdButton
                sTag = "SS:61"
            ElseIf z_explorerButton62 Is Nothing Then
                z_explorerButton62 = cmdButton
                sTag = "SS:62"
            ElseIf z_explorerButton63 Is Nothing Then
                z_explorerButton63 = cmdButton
                sTag = "SS:63"
            ElseIf z_explorerButton64 Is Nothing Then
                z_explorerButton64 = cmdButton
                sTag = "SS:64"
            ElseIf z_explorerButton65 Is Nothing Then
                z_explorerButton65 = cmdButton
                sTag = "SS:65"
            ElseIf z_explorerButton66 Is Nothing Then
                z_explorerButton66 = cmdButton
                sTag = "SS:66"
            ElseIf z_explorerButton67 Is Nothing Then
                z_explorerButton67 = cmdButton
                sTag = "SS:67"
            ElseIf z_explorerButton68 Is Nothing Then
                z_explorerButton68 = cmdButton
                sTag = "SS:68"
            ElseIf z_explorerButton69 Is Nothing Then
                z_explorerButton69 = cmdButton
                sTag = "SS:69"
            ElseIf z_explorerButton70 Is Nothing Then
                z_explorerButton70 = cmdButton
                sTag = "SS:70"
            ElseIf z_explorerButton71 Is Nothing Then
                z_explorerButton71 = cmdButton
                sTag = "SS:71"
            ElseIf z_explorerButton72 Is Nothing Then
                z_explorerButton72 = cmdButton
                sTag = "SS:72"
            ElseIf z_explorerButton73 Is Nothing Then
                z_explorerButton73 = cmdButton
                sTag = "SS:73"
            ElseIf z_explorerButton74 Is Nothing Then
                z_explorerButton74 = cmdButton
                sTag = "SS:74"
            ElseIf z_explorerButton75 Is Nothing Then
                z_explorerButton75 = cmdButton
                sTag = "SS:75"
            ElseIf z_explorerButton76 Is Nothing Then
                z_explorerButton76 = cmdButton
                sTag = "SS:76"
            ElseIf z_explorerButton77 Is Nothing Then
                z_explorerButton77 = cmdButton
                sTag = "SS:77"
            ElseIf z_explorerButton78 Is Nothing Then
                z_explorerButton78 = cmdButton
                sTag = "SS:78"
            ElseIf z_explorerButton79 Is Nothing Then
                ' Slot 79 is the last one tried. A button that arrives when all 79 slots are full
                ' falls to the Else branch.
                z_explorerButton79 = cmdButton
                ' "SS:79" is the largest tag this method can write.
                sTag = "SS:79"
            Else
                'Alert user if too many items
                z_explorerButton1 = Nothing
                ' When every slot is taken, slot 1 is overwritten. Emptying it first detaches the
                ' older button's events, then the new button takes slot 1 and tag "SS:1". The
                ' older button keeps its own "SS:1" tag even though no field refers to it any
                ' more.
                z_explorerButton1 = cmdButton
                sTag = "SS:1"
                ' The user is told the slots ran out, but by this point the new button is already
                ' mapped to slot 1 and will be tagged and logged below.
                CYSUtil.YSUtil_MsgBox("Error occurred: Out of Explorer toolbar buttons", MsgBoxStyle.OkOnly, "Elneto Software Add-Ins")
            End If
            ' The tag is written on the button itself, so the slot number travels with the button.
            ' The same sTag value goes into the log next.
            cmdButton.Tag = sTag
            ' The log line records the method name, the tag and the button's tooltip text, with
            ' "Engine" as the last argument. It is written for every non-Nothing button, including
            ' one that overwrote slot 1.
            WriteToLog("MapExplorerButton", "Mapping " & sTag & " (" & cmdButton.TooltipText & ")", "Engine")
        End If
        ' True comes back whether a slot was filled, slot 1 was reused or the button was Nothing.
        Return True
    End Function

#End Region

End Class
