Option Explicit On

Imports Microsoft.Office.Core

Partial Public Class Connect

    ''' <summary>
    ''' Unmaps the explorer button represented by the tag
    ''' </summary>
    ''' <param name="cmdTag">String having form SS:xx&zzzzzz where zzzzzz is the buttonTag</param>
    ''' <returns>Always 0</returns>
    Private Function UnmapExplorerButton(cmdTag As String) As Integer
        ' The branches below only match an exact id of "SS:" followed by the number with no
        ' padding or extra text. "SS:7" clears button 7, but "SS:07", "SS:7 " or "SS:7&abc" match
        ' nothing. Whatever ExtractTagId returns must be in that bare form, or the call silently
        ' does nothing.
        Dim tagIdentifier As String = Supplement.ExtractTagId(cmdTag)
        ' This log line is written before any branch is tested, so it appears even for an id that
        ' matches no button. A logged "Unmapping" is not proof that a field was cleared.
        WriteToLog("UnmapExplorerButton", "Unmapping " & tagIdentifier, "Engine")
        ' Each id is compared in full, not by prefix, so "SS:1" never catches "SS:10" through
        ' "SS:19" and the branch order does not matter. Any id outside "SS:1" to "SS:79",
        ' including an empty one, falls through with every field left as it was.
        If tagIdentifier = "SS:1" Then
            ' Only this class's reference to the button is dropped. Nothing here deletes the
            ' control from its command bar or detaches its click handler. Unmapping the same id
            ' twice just sets Nothing again and does no harm.
            z_explorerButton1 = Nothing
        ElseIf tagIdentifier = "SS:2" Then
            ' Reached only for the exact id "SS:2". The ElseIf chain runs at most one branch per
            ' call, so z_explorerButton2 is cleared and the other 78 numbered fields keep whatever
            ' they held.
            z_explorerButton2 = Nothing
        ElseIf tagIdentifier = "SS:3" Then
            ' Trace for an id of "SS:3": the "SS:1" and "SS:2" tests fail, this branch clears
            ' z_explorerButton3, the chain ends, and the function returns 0, just as it would for
            ' an id that matched nothing.
            z_explorerButton3 = Nothing
        ElseIf tagIdentifier = "SS:4" Then
            ' z_explorerButton4 is named in the Handles clause of z_explorerButton4_Click, which
            ' the language allows only for a WithEvents field. Assigning Nothing here therefore
            ' also removes that handler from the object the field held.
            z_explorerButton4 = Nothing
        ElseIf tagIdentifier = "SS:5" Then
            ' Once the field is Nothing, a click on the control it used to hold is no longer
            ' routed to z_explorerButton5_Click. Handles binds that handler to the field's current
            ' object, not to the control itself.
            z_explorerButton5 = Nothing
        ElseIf tagIdentifier = "SS:6" Then
            ' Mapping button 6 again later takes only an assignment to z_explorerButton6. The
            ' WithEvents binding then attaches z_explorerButton6_Click to the new object without
            ' any AddHandler call.
            z_explorerButton6 = Nothing
        ElseIf tagIdentifier = "SS:7" Then
            ' An id of "SS:7" is the seventh test, so six unequal string comparisons run before
            ' this one. An id that matches nothing goes through all 79 comparisons before leaving
            ' the chain.
            z_explorerButton7 = Nothing
        ElseIf tagIdentifier = "SS:8" Then
            z_explorerButton8 = Nothing
        ElseIf tagIdentifier = "SS:9" Then
            ' Button 9 has the last one-digit id. From the next branch on, each id is "SS:" plus
            ' two digits and still has to match in full.
            z_explorerButton9 = Nothing
        ElseIf tagIdentifier = "SS:10" Then
            z_explorerButton10 = Nothing
        ElseIf tagIdentifier = "SS:11" Then
            z_explorerButton11 = Nothing
        ElseIf tagIdentifier = "SS:12" Then
            z_explorerButton12 = Nothing
        ElseIf tagIdentifier = "SS:13" Then
            z_explorerButton13 = Nothing
        ElseIf tagIdentifier = "SS:14" Then
            ' Dropping the field's value does not call Marshal.ReleaseComObject. The runtime
            ' callable wrapper for the old button stays alive until garbage collection finds no
            ' other reference to it.
            z_explorerButton14 = Nothing
        ElseIf tagIdentifier = "SS:15" Then
            z_explorerButton15 = Nothing
        ElseIf tagIdentifier = "SS:16" Then
            z_explorerButton16 = Nothing
        ElseIf tagIdentifier = "SS:17" Then
            z_explorerButton17 = Nothing
        ElseIf tagIdentifier = "SS:18" Then
            z_explorerButton18 = Nothing
        ElseIf tagIdentifier = "SS:19" Then
            z_explorerButton19 = Nothing
        ElseIf tagIdentifier = "SS:20" Then
            ' The file sets Option Explicit but no Option Compare, so these literal tests follow
            ' the project's Option Compare setting, which defaults to Binary. Under Binary a
            ' lower-case "ss:20" would fall through every branch. Under Text it would clear this
            ' field.
            z_explorerButton20 = Nothing
        ElseIf tagIdentifier = "SS:21" Then
            z_explorerButton21 = Nothing
        ElseIf tagIdentifier = "SS:22" Then
            z_explorerButton22 = Nothing
        ElseIf tagIdentifier = "SS:23" Then
            z_explorerButton23 = Nothing
        ElseIf tagIdentifier = "SS:24" Then
            z_explorerButton24 = Nothing
        ElseIf tagIdentifier = "SS:25" Then
            z_explorerButton25 = Nothing
        ElseIf tagIdentifier = "SS:26" Then
            ' The fields are separate members and not an array, so this method never parses a
            ' number. The digits in each id are only ever compared as text.
            z_explorerButton26 = Nothing
        ElseIf tagIdentifier = "SS:27" Then
            z_explorerButton27 = Nothing
        ElseIf tagIdentifier = "SS:28" Then
            z_explorerButton28 = Nothing
        ElseIf tagIdentifier = "SS:29" Then
            z_explorerButton29 = Nothing
        ElseIf tagIdentifier = "SS:30" Then
            z_explorerButton30 = Nothing
        ElseIf tagIdentifier = "SS:31" Then
            z_explorerButton31 = Nothing
        ElseIf tagIdentifier = "SS:32" Then
            z_explorerButton32 = Nothing
        ElseIf tagIdentifier = "SS:33" Then
            z_explorerButton33 = Nothing
        ElseIf tagIdentifier = "SS:34" Then
            z_explorerButton34 = Nothing
        ElseIf tagIdentifier = "SS:35" Then
            z_explorerButton35 = Nothing
        ElseIf tagIdentifier = "SS:36" Then
            z_explorerButton36 = Nothing
        ElseIf tagIdentifier = "SS:37" Then
            z_explorerButton37 = Nothing
        ElseIf tagIdentifier = "SS:38" Then
            z_explorerButton38 = Nothing
        ElseIf tagIdentifier = "SS:39" Then
            z_explorerButton39 = Nothing
        ElseIf tagIdentifier = "SS:40" Then
            ' From here to the last branch every id is "SS:" plus two digits. The number in the id
            ' and the suffix of the field name must be the same, as with 40 and
            ' z_explorerButton40.
            z_explorerButton40 = Nothing
        ElseIf tagIdentifier = "SS:41" Then
            z_explorerButton41 = Nothing
        ElseIf tagIdentifier = "SS:42" Then
            z_explorerButton42 = Nothing
        ElseIf tagIdentifier = "SS:43" Then
            z_explorerButton43 = Nothing
        ElseIf tagIdentifier = "SS:44" Then
            z_explorerButton44 = Nothing
        ElseIf tagIdentifier = "SS:45" Then
            z_explorerButton45 = Nothing
        ElseIf tagIdentifier = "SS:46" Then
            z_explorerButton46 = Nothing
        ElseIf tagIdentifier = "SS:47" Then
            z_explorerButton47 = Nothing
        ElseIf tagIdentifier = "SS:48" Then
            z_explorerButton48 = Nothing
        ElseIf tagIdentifier = "SS:49" Then
            z_explorerButton49 = Nothing
        ElseIf tagIdentifier = "SS:50" Then
            ' Clearing button 50 changes no state beyond this one field. No counter, list or
            ' command bar is updated, so the lasting effect of the call is this field holding
            ' Nothing.
            z_explorerButton50 = Nothing
        ElseIf tagIdentifier = "SS:51" Then
            z_explorerButton51 = Nothing
        ElseIf tagIdentifier = "SS:52" Then
            z_explorerButton52 = Nothing
        ElseIf tagIdentifier = "SS:53" Then
            z_explorerButton53 = Nothing
        ElseIf tagIdentifier = "SS:54" Then
            z_explorerButton54 = Nothing
        ElseIf tagIdentifier = "SS:55" Then
            z_explorerButton55 = Nothing
        ElseIf tagIdentifier = "SS:56" Then
            z_explorerButton56 = Nothing
        ElseIf tagIdentifier = "SS:57" Then
            z_explorerButton57 = Nothing
        ElseIf tagIdentifier = "SS:58" Then
            z_explorerButton58 = Nothing
        ElseIf tagIdentifier = "SS:59" Then
            z_explorerButton59 = Nothing
        ElseIf tagIdentifier = "SS:60" Then
            ' Every literal from "SS:1" to "SS:79" appears exactly once in this chain. Each id
            ' therefore maps to one field, and the first-true-branch rule of If/ElseIf never has
            ' to choose between two matches.
            z_explorerButton60 = Nothing
        ElseIf tagIdentifier = "SS:61" Then
            z_explorerButton61 = Nothing
        ElseIf tagIdentifier = "SS:62" Then
            z_explorerButton62 = Nothing
        ElseIf tagIdentifier = "SS:63" Then
            z_explorerButton63 = Nothing
        ElseIf tagIdentifier = "SS:64" Then
            z_explorerButton64 = Nothing
        ElseIf tagIdentifier = "SS:65" Then
            z_explorerButton65 = Nothing
        ElseIf tagIdentifier = "SS:66" Then
            z_explorerButton66 = Nothing
        ElseIf tagIdentifier = "SS:67" Then
            z_explorerButton67 = Nothing
        ElseIf tagIdentifier = "SS:68" Then
            z_explorerButton68 = Nothing
        ElseIf tagIdentifier = "SS:69" Then
            ' After this assignment ExplorerButtonClick can still be reached through every other
            ' mapped button. Unmapping one number leaves the shared click path in place.
            z_explorerButton69 = Nothing
        ElseIf tagIdentifier = "SS:70" Then
            z_explorerButton70 = Nothing
        ElseIf tagIdentifier = "SS:71" Then
            z_explorerButton71 = Nothing
        ElseIf tagIdentifier = "SS:72" Then
            z_explorerButton72 = Nothing
        ElseIf tagIdentifier = "SS:73" Then
            ' This branch follows 74 unequal comparisons. Because ids are never turned into
            ' numbers, a higher id can only be handled by another literal ElseIf placed in this
            ' chain.
            z_explorerButton73 = Nothing
        ElseIf tagIdentifier = "SS:74" Then
            z_explorerButton74 = Nothing
        ElseIf tagIdentifier = "SS:75" Then
            z_explorerButton75 = Nothing
        ElseIf tagIdentifier = "SS:76" Then
            z_explorerButton76 = Nothing
        ElseIf tagIdentifier = "SS:77" Then
            z_explorerButton77 = Nothing
        ElseIf tagIdentifier = "SS:78" Then
            ' Each branch pairs the literal "SS:N" with z_explorerButtonN. A copied branch with
            ' only one of the two numbers changed would still compile and would clear the wrong
            ' button with no error.
            z_explorerButton78 = Nothing
        ElseIf tagIdentifier = "SS:79" Then
            ' The numbering stops at 79 and must stay in step with the z_explorerButtonN fields
            ' and the z_explorerButtonN_Click handlers below. A new button needs a field, a branch
            ' here and a handler, all with the same number.
            z_explorerButton79 = Nothing
        End If

        ' The result is 0 whether or not a branch matched, so a caller cannot use it to tell
        ' whether a button was unmapped.
        Return 0

    End Function

    ''' <summary>
    ''' Each numbered button has its own handler with the Office CommandBarButton Click signature.
    ''' That signature is the clicked control plus a ByRef CancelDefault flag, which Office reads
    ''' after the handler returns. Every handler forwards both unchanged to ExplorerButtonClick, so
    ''' the buttons differ only in the ctrl they pass. Any per-button behaviour has to be decided
    ''' from ctrl, not from which of these methods ran.
    ''' </summary>
    Private Sub z_explorerButton1_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton1.Click
        ' ctrl is the CommandBarButton that raised Click, the same object z_explorerButton1 holds
        ' at that moment. ExplorerButtonClick can therefore read that button's own properties,
        ' such as its Tag.
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Same forwarding as button 1. CancelDefault stays ByRef so the value seen by Office is the
    ''' one left in it after ExplorerButtonClick returns.
    ''' </summary>
    Private Sub z_explorerButton2_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton2.Click
        ' There is no Try block here, so an exception thrown by ExplorerButtonClick propagates out
        ' of this handler into the event call that raised it.
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Handles z_explorerButton3.Click binds this sub to whatever object the field currently holds.
    ''' While the field is Nothing, the sub is never called.
    ''' </summary>
    Private Sub z_explorerButton3_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton3.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' If the same CommandBarButton object were assigned to two numbered fields, one click would
    ''' raise both handlers, and ExplorerButtonClick would run twice for that click.
    ''' </summary>
    Private Sub z_explorerButton4_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton4.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' The forwarding call is synchronous, so the click handler does not return until
    ''' ExplorerButtonClick has finished. Long work there delays the moment control goes back to
    ''' Office.
    ''' </summary>
    Private Sub z_explorerButton5_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton5.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton6_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton6.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Both arguments pass straight through. ctrl is not checked for Nothing here, and this sub
    ''' never sets CancelDefault itself.
    ''' </summary>
    Private Sub z_explorerButton7_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton7.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton8_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton8.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton9_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton9.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Only the field named after Handles decides which button raises this sub. The number in the
    ''' sub's own name has no run-time effect, so a mismatch there would go unnoticed.
    ''' </summary>
    Private Sub z_explorerButton10_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton10.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' The handlers from 11 on keep the same one-call body and hold no state of their own. Any
    ''' bookkeeping shared across clicks has to live in ExplorerButtonClick or in the fields it
    ''' uses.
    ''' </summary>
    Private Sub z_explorerButton11_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton11.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton12_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton12.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton13_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton13.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton14_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton14.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton15_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton15.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton16_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton16.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton17_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton17.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton18_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton18.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Clearing z_explorerButton19 with the id "SS:19" stops this sub from being raised, while the
    ''' handlers of buttons 1 and 10 to 18 keep working.
    ''' </summary>
    Private Sub z_explorerButton19_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton19.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Assigning a different button object to z_explorerButton20 moves this handler to the new
    ''' object at once. A button can therefore be remapped without calling UnmapExplorerButton
    ''' first.
    ''' </summary>
    Private Sub z_explorerButton20_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton20.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton21_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton21.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton22_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton22.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton23_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton23.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton24_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton24.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton25_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton25.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton26_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton26.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton27_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton27.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton28_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton28.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton29_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton29.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Unmapping button 30 costs thirty string comparisons in UnmapExplorerButton, but a click
    ''' reaches ExplorerButtonClick here with no lookup at all, because the binding is made through
    ''' the field.
    ''' </summary>
    Private Sub z_explorerButton30_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton30.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton31_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton31.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton32_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton32.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton33_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton33.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton34_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton34.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton35_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton35.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton36_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton36.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton37_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton37.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton38_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton38.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton39_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton39.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' ctrl arrives typed as CommandBarButton from Microsoft.Office.Core. ExplorerButtonClick is
    ''' handed that button type rather than a general command bar control.
    ''' </summary>
    Private Sub z_explorerButton40_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton40.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton41_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton41.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton42_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton42.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton43_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton43.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton44_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton44.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton45_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton45.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton46_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton46.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton47_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton47.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton48_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton48.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton49_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton49.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' A click raises one of these subs for each field holding the clicked button. Every ctrl that
    ''' reaches ExplorerButtonClick through them is therefore an object that a numbered field held
    ''' at that moment.
    ''' </summary>
    Private Sub z_explorerButton50_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton50.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton51_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton51.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton52_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton52.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton53_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton53.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton54_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton54.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton55_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton55.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton56_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton56.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton57_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton57.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton58_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton58.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton59_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton59.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' This sub never touches z_explorerButton60, so clicking the button cannot unmap it. Clearing
    ''' the field is done by UnmapExplorerButton with the id "SS:60".
    ''' </summary>
    Private Sub z_explorerButton60_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton60.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton61_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton61.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton62_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton62.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton63_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton63.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton64_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton64.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Each of these subs is bound at compile time through its Handles clause. None can be switched
    ''' on or off at run time except by changing the value of its field.
    ''' </summary>
    Private Sub z_explorerButton65_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton65.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton66_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton66.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton67_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton67.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton68_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton68.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton69_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton69.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' Handlers 70 to 79 are raised only by their own fields. The "SS:7" prefix their ids share in
    ''' UnmapExplorerButton has no counterpart here, since binding goes by field and not by tag
    ''' text.
    ''' </summary>
    Private Sub z_explorerButton70_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton70.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton71_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton71.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton72_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton72.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton73_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton73.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton74_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton74.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton75_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton75.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton76_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton76.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton77_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton77.Click
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    Private Sub z_explorerButton78_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton78.Click
        ' Like the others, button 78's handler adds nothing to the call. Because the bodies are
        ' identical, a change to click behaviour made once in ExplorerButtonClick reaches all
        ' seventy-nine buttons.
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub
    ''' <summary>
    ''' This is the last handler and matches the "SS:79" branch in UnmapExplorerButton. A button
    ''' numbered past 79 would have neither a handler here nor a way to be unmapped.
    ''' </summary>
    Private Sub z_explorerButton79_Click(ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles z_explorerButton79.Click
        ' The last forward works like every handler above. It hands ctrl and CancelDefault to
        ' ExplorerButtonClick and does nothing of its own, so the outcome of the click rests
        ' entirely on that shared method.
        ExplorerButtonClick(ctrl, CancelDefault)
    End Sub

End Class
