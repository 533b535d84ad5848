Imports Extensibility
Imports Microsoft.Office.Core
Imports ElnetoInterfaceEngine
Imports ElnetoEngineInterface
Imports ElnetoShared

Partial Public Class Connect

#Region " Functions "
    ''' <summary>
    ''' Gives the button the lowest-numbered free slot out of 79 and writes "SS:n" into its Tag, so
    ''' UnmapExplorerMenu can later find that slot from the tag alone. Slot n and tag "SS:n" always
    ''' go together. A new slot needs a new branch here and a matching Case in UnmapExplorerMenu,
    ''' with the same number in both.
    ''' </summary>
    Private Sub MapExplorerMenu(ByVal cmdMenu As CommandBarButton)

        ' A Nothing button is ignored. No slot is taken and no message is shown.
        If cmdMenu Is Nothing = False Then
            ' take the first free menu slot
            If z_explorerMenu1 Is Nothing = True Then
                ' Slots are checked from 1 upward, so a freed low slot is reused before any higher
                ' one. For example, with 1, 2 and 3 held and 2 then freed, the next button gets
                ' "SS:2" and the one after that gets "SS:4". The tag number therefore says nothing
                ' about the order in which windows were opened.
                cmdMenu.Tag = "SS:1"
                ' Passing a button that already holds a slot gives it a second slot and overwrites
                ' its Tag with the new number. Its earlier slot stays filled, because no tag
                ' points at it any more and UnmapExplorerMenu can no longer reach it.
                z_explorerMenu1 = cmdMenu
            ElseIf z_explorerMenu2 Is Nothing = True Then
                ' Assigning Tag replaces the button's whole Tag text. Anything stored there before
                ' mapping is gone once the slot number is written.
                cmdMenu.Tag = "SS:2"
                z_explorerMenu2 = cmdMenu
            ElseIf z_explorerMenu3 Is Nothing = True Then
                cmdMenu.Tag = "SS:3"
                z_explorerMenu3 = cmdMenu
            ElseIf z_explorerMenu4 Is Nothing = True Then
                cmdMenu.Tag = "SS:4"
                z_explorerMenu4 = cmdMenu
            ElseIf z_explorerMenu5 Is Nothing = True Then
                cmdMenu.Tag = "SS:5"
                z_explorerMenu5 = cmdMenu
            ElseIf z_explorerMenu6 Is Nothing = True Then
                cmdMenu.Tag = "SS:6"
                z_explorerMenu6 = cmdMenu
            ElseIf z_explorerMenu7 Is Nothing = True Then
                cmdMenu.Tag = "SS:7"
                z_explorerMenu7 = cmdMenu
            ElseIf z_explorerMenu8 Is Nothing = True Then
                cmdMenu.Tag = "SS:8"
                z_explorerMenu8 = cmdMenu
            ElseIf z_explorerMenu9 Is Nothing = True Then
                cmdMenu.Tag = "SS:9"
                z_explorerMenu9 = cmdMenu
            ElseIf z_explorerMenu10 Is Nothing = True Then
                ' From slot 10 upward the tag has two digits, for example "SS:10".
                ' UnmapExplorerMenu matches these exact texts, so two-digit tags must keep this
                ' plain form, with no padding and no spaces.
                cmdMenu.Tag = "SS:10"
                z_explorerMenu10 = cmdMenu
            ElseIf z_explorerMenu11 Is Nothing = True Then
                cmdMenu.Tag = "SS:11"
                z_explorerMenu11 = cmdMenu
            ElseIf z_explorerMenu12 Is Nothing = True Then
                cmdMenu.Tag = "SS:12"
                z_explorerMenu12 = cmdMenu
            ElseIf z_explorerMenu13 Is Nothing = True Then
                cmdMenu.Tag = "SS:13"
                z_explorerMenu13 = cmdMenu
            ElseIf z_explorerMenu14 Is Nothing = True Then
                cmdMenu.Tag = "SS:14"
                z_explorerMenu14 = cmdMenu
            ElseIf z_explorerMenu15 Is Nothing = True Then
                cmdMenu.Tag = "SS:15"
                z_explorerMenu15 = cmdMenu
            ElseIf z_explorerMenu16 Is Nothing = True Then
                cmdMenu.Tag = "SS:16"
                z_explorerMenu16 = cmdMenu
            ElseIf z_explorerMenu17 Is Nothing = True Then
                cmdMenu.Tag = "SS:17"
                z_explorerMenu17 = cmdMenu
            ElseIf z_explorerMenu18 Is Nothing = True Then
                cmdMenu.Tag = "SS:18"
                z_explorerMenu18 = cmdMenu
            ElseIf z_explorerMenu19 Is Nothing = True Then
                cmdMenu.Tag = "SS:19"
                z_explorerMenu19 = cmdMenu
            ElseIf z_explorerMenu20 Is Nothing = True Then
                cmdMenu.Tag = "SS:20"
                z_explorerMenu20 = cmdMenu
            ElseIf z_explorerMenu21 Is Nothing = True Then
                cmdMenu.Tag = "SS:21"
                z_explorerMenu21 = cmdMenu
            ElseIf z_explorerMenu22 Is Nothing = True Then
                cmdMenu.Tag = "SS:22"
                z_explorerMenu22 = cmdMenu
            ElseIf z_explorerMenu23 Is Nothing = True Then
                cmdMenu.Tag = "SS:23"
                z_explorerMenu23 = cmdMenu
            ElseIf z_explorerMenu24 Is Nothing = True Then
                cmdMenu.Tag = "SS:24"
                z_explorerMenu24 = cmdMenu
            ElseIf z_explorerMenu25 Is Nothing = True Then
                cmdMenu.Tag = "SS:25"
                z_explorerMenu25 = cmdMenu
            ElseIf z_explorerMenu26 Is Nothing = True Then
                cmdMenu.Tag = "SS:26"
                z_explorerMenu26 = cmdMenu
            ElseIf z_explorerMenu27 Is Nothing = True Then
                cmdMenu.Tag = "SS:27"
                z_explorerMenu27 = cmdMenu
            ElseIf z_explorerMenu28 Is Nothing = True Then
                cmdMenu.Tag = "SS:28"
                z_explorerMenu28 = cmdMenu
            ElseIf z_explorerMenu29 Is Nothing = True Then
                cmdMenu.Tag = "SS:29"
                z_explorerMenu29 = cmdMenu
            ElseIf z_explorerMenu30 Is Nothing = True Then
                cmdMenu.Tag = "SS:30"
                z_explorerMenu30 = cmdMenu
            ElseIf z_explorerMenu31 Is Nothing = True Then
                cmdMenu.Tag = "SS:31"
                z_explorerMenu31 = cmdMenu
            ElseIf z_explorerMenu32 Is Nothing = True Then
                cmdMenu.Tag = "SS:32"
                z_explorerMenu32 = cmdMenu
            ElseIf z_explorerMenu33 Is Nothing = True Then
                cmdMenu.Tag = "SS:33"
                z_explorerMenu33 = cmdMenu
            ElseIf z_explorerMenu34 Is Nothing = True Then
                cmdMenu.Tag = "SS:34"
                z_explorerMenu34 = cmdMenu
            ElseIf z_explorerMenu35 Is Nothing = True Then
                cmdMenu.Tag = "SS:35"
                z_explorerMenu35 = cmdMenu
            ElseIf z_explorerMenu36 Is Nothing = True Then
                cmdMenu.Tag = "SS:36"
                z_explorerMenu36 = cmdMenu
            ElseIf z_explorerMenu37 Is Nothing = True Then
                cmdMenu.Tag = "SS:37"
                z_explorerMenu37 = cmdMenu
            ElseIf z_explorerMenu38 Is Nothing = True Then
                cmdMenu.Tag = "SS:38"
                z_explorerMenu38 = cmdMenu
            ElseIf z_explorerMenu39 Is Nothing = True Then
                cmdMenu.Tag = "SS:39"
                z_explorerMenu39 = cmdMenu
            ElseIf z_explorerMenu40 Is Nothing = True Then
                cmdMenu.Tag = "SS:40"
                z_explorerMenu40 = cmdMenu
            ElseIf z_explorerMenu41 Is Nothing = True Then
                cmdMenu.Tag = "SS:41"
                z_explorerMenu41 = cmdMenu
            ElseIf z_explorerMenu42 Is Nothing = True Then
                cmdMenu.Tag = "SS:42"
                z_explorerMenu42 = cmdMenu
            ElseIf z_explorerMenu43 Is Nothing = True Then
                cmdMenu.Tag = "SS:43"
                z_explorerMenu43 = cmdMenu
            ElseIf z_explorerMenu44 Is Nothing = True Then
                cmdMenu.Tag = "SS:44"
                z_explorerMenu44 = cmdMenu
            ElseIf z_explorerMenu45 Is Nothing = True Then
                cmdMenu.Tag = "SS:45"
                z_explorerMenu45 = cmdMenu
            ElseIf z_explorerMenu46 Is Nothing = True Then
                cmdMenu.Tag = "SS:46"
                z_explorerMenu46 = cmdMenu
            ElseIf z_explorerMenu47 Is Nothing = True Then
                cmdMenu.Tag = "SS:47"
                z_explorerMenu47 = cmdMenu
            ElseIf z_explorerMenu48 Is Nothing = True Then
                cmdMenu.Tag = "SS:48"
                z_explorerMenu48 = cmdMenu
            ElseIf z_explorerMenu49 Is Nothing = True Then
                cmdMenu.Tag = "SS:49"
                z_explorerMenu49 = cmdMenu
            ElseIf z_explorerMenu50 Is Nothing = True Then
                cmdMenu.Tag = "SS:50"
                z_explorerMenu50 = cmdMenu
            ElseIf z_explorerMenu51 Is Nothing = True Then
                cmdMenu.Tag = "SS:51"
                z_explorerMenu51 = cmdMenu
            ElseIf z_explorerMenu52 Is Nothing = True Then
                cmdMenu.Tag = "SS:52"
                z_explorerMenu52 = cmdMenu
            ElseIf z_explorerMenu53 Is Nothing = True Then
                cmdMenu.Tag = "SS:53"
                z_explorerMenu53 = cmdMenu
            ElseIf z_explorerMenu54 Is Nothing = True Then
                cmdMenu.Tag = "SS:54"
                z_explorerMenu54 = cmdMenu
            ElseIf z_explorerMenu55 Is Nothing = True Then
                cmdMenu.Tag = "SS:55"
                z_explorerMenu55 = cmdMenu
            ElseIf z_explorerMenu56 Is Nothing = True Then
                cmdMenu.Tag = "SS:56"
                z_explorerMenu56 = cmdMenu
            ElseIf z_explorerMenu57 Is Nothing = True Then
                cmdMenu.Tag = "SS:57"
                z_explorerMenu57 = cmdMenu
            ElseIf z_explorerMenu58 Is Nothing = True Then
                cmdMenu.Tag = "SS:58"
                z_explorerMenu58 = cmdMenu
            ElseIf z_explorerMenu59 Is Nothing = True Then
                cmdMenu.Tag = "SS:59"
                z_explorerMenu59 = cmdMenu
            ElseIf z_explorerMenu60 Is Nothing = True Then
                cmdMenu.Tag = "SS:60"
                z_explorerMenu60 = cmdMenu
            ElseIf z_explorerMenu61 Is Nothing = True Then
                cmdMenu.Tag = "SS:61"
                z_explorerMenu61 = cmdMenu
            ElseIf z_explorerMenu62 Is Nothing = True Then
                cmdMenu.Tag = "SS:62"
                z_explorerMenu62 = cmdMenu
            ElseIf z_explorerMenu63 Is Nothing = True Then
                cmdMenu.Tag = "SS:63"
                z_explorerMenu63 = cmdMenu
            ElseIf z_explorerMenu64 Is Nothing = True Then
                cmdMenu.Tag = "SS:64"
                z_explorerMenu64 = cmdMenu
            ElseIf z_explorerMenu65 Is Nothing = True Then
                cmdMenu.Tag = "SS:65"
                z_explorerMenu65 = cmdMenu
            ElseIf z_explorerMenu66 Is Nothing = True Then
                cmdMenu.Tag = "SS:66"
                z_explorerMenu66 = cmdMenu
            ElseIf z_explorerMenu67 Is Nothing = True Then
                cmdMenu.Tag = "SS:67"
                z_explorerMenu67 = cmdMenu
            ElseIf z_explorerMenu68 Is Nothing = True Then
                cmdMenu.Tag = "SS:68"
                z_explorerMenu68 = cmdMenu
            ElseIf z_explorerMenu69 Is Nothing = True Then
                cmdMenu.Tag = "SS:69"
                z_explorerMenu69 = cmdMenu
            ElseIf z_explorerMenu70 Is Nothing = True Then
                cmdMenu.Tag = "SS:70"
                z_explorerMenu70 = cmdMenu
            ElseIf z_explorerMenu71 Is Nothing = True Then
                cmdMenu.Tag = "SS:71"
                z_explorerMenu71 = cmdMenu
            ElseIf z_explorerMenu72 Is Nothing = True Then
                cmdMenu.Tag = "SS:72"
                z_explorerMenu72 = cmdMenu
            ElseIf z_explorerMenu73 Is Nothing = True Then
                cmdMenu.Tag = "SS:73"
                z_explorerMenu73 = cmdMenu
            ElseIf z_explorerMenu74 Is Nothing = True Then
                cmdMenu.Tag = "SS:74"
                z_explorerMenu74 = cmdMenu
            ElseIf z_explorerMenu75 Is Nothing = True Then
                cmdMenu.Tag = "SS:75"
                z_explorerMenu75 = cmdMenu
            ElseIf z_explorerMenu76 Is Nothing = True Then
                cmdMenu.Tag = "SS:76"
                z_explorerMenu76 = cmdMenu
            ElseIf z_explorerMenu77 Is Nothing = True Then
                cmdMenu.Tag = "SS:77"
                z_explorerMenu77 = cmdMenu
            ElseIf z_explorerMenu78 Is Nothing = True Then
                cmdMenu.Tag = "SS:78"
                z_explorerMenu78 = cmdMenu
            ElseIf z_explorerMenu79 Is Nothing = True Then
                ' Slot 79 is the last one. Once it is held, every later call goes to the Else
                ' branch until some slot is freed.
                cmdMenu.Tag = "SS:79"
                z_explorerMenu79 = cmdMenu
            Else
                ' no button is free
                z_explorerMenu1 = Nothing
                ' Slot 1 now holds the new button in place of the button that held it before. The
                ' new button's Tag is left as it was. The displaced button still reads "SS:1", so
                ' a later UnmapExplorerMenu with "SS:1" clears the single slot-1 field, whichever
                ' of the two buttons the call comes from.
                z_explorerMenu1 = cmdMenu

                ' Reached only when all 79 slots are held. In this branch the button gets no
                ' "SS:n" tag.
                CYSUtil.YSUtil_MsgBox("Error occurred: Out of Menu space", , "ElnetoSoftware.MapExplorerMenu")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Frees the slot named by the tag so MapExplorerMenu can hand it to the next button. A value
    ''' that matches none of "SS:1" to "SS:79" falls through the Select and leaves every slot as it
    ''' was. Freeing a slot that is already empty only sets Nothing again, so calling this twice for
    ''' one window does no harm.
    ''' </summary>
    Private Sub UnmapExplorerMenu(ByVal cmdTag As String)
        ' The Select below tests the value Supplement.ExtractTagId returns for cmdTag, not cmdTag
        ' itself. cmdTag may therefore carry more than the slot id, as long as the extracted value
        ' is exactly "SS:n".
        Dim strMenuTag As String

        ' The Select compares the whole extracted string against the exact texts MapExplorerMenu
        ' writes, so both methods must keep the same format. For example, "SS:7" frees slot 7, but
        ' "SS:07" or "SS:7 " matches no Case and frees nothing.
        strMenuTag = Supplement.ExtractTagId(cmdTag)
        ' release menu by tag Id
        Select Case strMenuTag
            ' Each Case clears only the slot its number names. The button itself is not touched,
            ' so its Tag still reads "SS:n" after the slot is freed.
            Case "SS:1"
                z_explorerMenu1 = Nothing
            Case "SS:2"
                z_explorerMenu2 = Nothing
            Case "SS:3"
                z_explorerMenu3 = Nothing
            Case "SS:4"
                z_explorerMenu4 = Nothing
            Case "SS:5"
                z_explorerMenu5 = Nothing
            Case "SS:6"
                z_explorerMenu6 = Nothing
            Case "SS:7"
                z_explorerMenu7 = Nothing
            Case "SS:8"
                z_explorerMenu8 = Nothing
            Case "SS:9"
                z_explorerMenu9 = Nothing
            ' Each Case compares the whole value, so "SS:10" clears only slot 10 and never slot 1,
            ' even though "SS:1" is its first four characters.
            Case "SS:10"
                z_explorerMenu10 = Nothing
            Case "SS:11"
                z_explorerMenu11 = Nothing
            Case "SS:12"
                z_explorerMenu12 = Nothing
            Case "SS:13"
                z_explorerMenu13 = Nothing
            Case "SS:14"
                z_explorerMenu14 = Nothing
            Case "SS:15"
                z_explorerMenu15 = Nothing
            Case "SS:16"
                z_explorerMenu16 = Nothing
            Case "SS:17"
                z_explorerMenu17 = Nothing
            Case "SS:18"
                z_explorerMenu18 = Nothing
            Case "SS:19"
                z_explorerMenu19 = Nothing
            Case "SS:20"
                z_explorerMenu20 = Nothing
            Case "SS:21"
                z_explorerMenu21 = Nothing
            Case "SS:22"
                z_explorerMenu22 = Nothing
            Case "SS:23"
                z_explorerMenu23 = Nothing
            Case "SS:24"
                z_explorerMenu24 = Nothing
            Case "SS:25"
                z_explorerMenu25 = Nothing
            Case "SS:26"
                z_explorerMenu26 = Nothing
            Case "SS:27"
                z_explorerMenu27 = Nothing
            Case "SS:28"
                z_explorerMenu28 = Nothing
            Case "SS:29"
                z_explorerMenu29 = Nothing
            Case "SS:30"
                z_explorerMenu30 = Nothing
            Case "SS:31"
                z_explorerMenu31 = Nothing
            Case "SS:32"
                z_explorerMenu32 = Nothing
            Case "SS:33"
                z_explorerMenu33 = Nothing
            Case "SS:34"
                z_explorerMenu34 = Nothing
            Case "SS:35"
                z_explorerMenu35 = Nothing
            Case "SS:36"
                z_explorerMenu36 = Nothing
            Case "SS:37"
                z_explorerMenu37 = Nothing
            Case "SS:38"
                z_explorerMenu38 = Nothing
            Case "SS:39"
                z_explorerMenu39 = Nothing
            Case "SS:40"
                z_explorerMenu40 = Nothing
            Case "SS:41"
                z_explorerMenu41 = Nothing
            Case "SS:42"
                z_explorerMenu42 = Nothing
            Case "SS:43"
                z_explorerMenu43 = Nothing
            Case "SS:44"
                z_explorerMenu44 = Nothing
            Case "SS:45"
                z_explorerMenu45 = Nothing
            Case "SS:46"
                z_explorerMenu46 = Nothing
            Case "SS:47"
                z_explorerMenu47 = Nothing
            Case "SS:48"
                z_explorerMenu48 = Nothing
            Case "SS:49"
                z_explorerMenu49 = Nothing
            Case "SS:50"
                z_explorerMenu50 = Nothing
            Case "SS:51"
                z_explorerMenu51 = Nothing
            Case "SS:52"
                z_explorerMenu52 = Nothing
            Case "SS:53"
                z_explorerMenu53 = Nothing
            Case "SS:54"
                z_explorerMenu54 = Nothing
            Case "SS:55"
                z_explorerMenu55 = Nothing
            Case "SS:56"
                z_explorerMenu56 = Nothing
            Case "SS:57"
                z_explorerMenu57 = Nothing
            Case "SS:58"
                z_explorerMenu58 = Nothing
            Case "SS:59"
                z_explorerMenu59 = Nothing
            Case "SS:60"
                z_explorerMenu60 = Nothing
            Case "SS:61"
                z_explorerMenu61 = Nothing
            Case "SS:62"
                z_explorerMenu62 = Nothing
            Case "SS:63"
                z_explorerMenu63 = Nothing
            Case "SS:64"
                z_explorerMenu64 = Nothing
            Case "SS:65"
                z_explorerMenu65 = Nothing
            Case "SS:66"
                z_explorerMenu66 = Nothing
            Case "SS:67"
                z_explorerMenu67 = Nothing
            Case "SS:68"
                z_explorerMenu68 = Nothing
            Case "SS:69"
                z_explorerMenu69 = Nothing
            Case "SS:70"
                z_explorerMenu70 = Nothing
            Case "SS:71"
                z_explorerMenu71 = Nothing
            Case "SS:72"
                z_explorerMenu72 = Nothing
            Case "SS:73"
                z_explorerMenu73 = Nothing
            Case "SS:74"
                z_explorerMenu74 = Nothing
            Case "SS:75"
                z_explorerMenu75 = Nothing
            Case "SS:76"
                z_explorerMenu76 = Nothing
            Case "SS:77"
                z_explorerMenu77 = Nothing
            Case "SS:78"
                z_explorerMenu78 = Nothing
            Case "SS:79"
                z_explorerMenu79 = Nothing

        End Select

    End Sub

#End Region

End Class
