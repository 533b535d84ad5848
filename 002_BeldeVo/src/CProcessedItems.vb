' Keeps an in-memory history of mail events already handed to modules, so that repeated
' notifications for the same item can be recognised. Add appends an entry, first dropping the
' oldest entry for the same event type and module once three exist. Exists scans the history for
' an entry that matches on event type, module, subject and, where supplied, item and folder entry
' IDs. Both methods ignore some event types and module names. Both read Subject and EntryId from
' the item through late binding.
#Region "Imports"
Imports System.Collections.ObjectModel
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared
#End Region

Public Class CProcessedItems
    ''' <summary>
    ''' Entries are kept in insertion order, so index 0 is the oldest. They are typed as Object, so
    ''' members read from an entry are late-bound.
    ''' </summary>
    Private m_listOfProcessedItems As Collection(Of Object)

    Public Sub New()
        MyBase.New()
        m_listOfProcessedItems = New Collection(Of Object)
    End Sub
    ''' <summary>
    ''' Any error raised in the body, such as an item with no Subject, is shown in a message box and
    ''' is not passed back to the caller.
    ''' </summary>
    Public Sub Add(ByVal currentEventSelector As EventSelectorType, ByVal currentModuleName As String, ByVal currentItem As Object,
                   Optional ByVal currentFolderEntryId As String = "", Optional ByVal currentFolderStoreId As String = "")
        Dim processedItem As CProcessedItem
        Dim count As Integer
        Dim firstIndex As Integer
        Dim foundFirst As Boolean
        On Error GoTo LocalError

        ' Unknown and delete events are never recorded. Read events are recorded, even though
        ' Exists never reports them.
        If currentEventSelector = EventSelectorType.ysEventSelectorOfUnknown Or
            currentEventSelector = EventSelectorType.ysEventSelectorOfDeleteItem Then
            Exit Sub
        End If

        ' These modules are never tracked. Exists rejects them too, along with four more module
        ' names.
        If currentModuleName = "SendIndividually" Or currentModuleName = "RecurringEmailPro" Or currentModuleName = "RecurringEmail" Then
            Exit Sub
        End If

        foundFirst = False
        count = 0

        WriteToLog("CProcessedItems.Add", "Looking for " & CInt(currentEventSelector) & ", " & currentModuleName & ", '" & currentItem.Subject & "'")
        WriteToLog("CProcessedItems.Add", "Examining list with " & m_listOfProcessedItems.Count & " items")
        'Search and destroy logic.  Count events sent for this email for this module and clean out anything after the 3rd one
        For i As Integer = 0 To m_listOfProcessedItems.Count - 1
            processedItem = CType(m_listOfProcessedItems.Item(i), CProcessedItem)
            WriteToLog("CProcessedItems.Add", CInt(processedItem.eventType) & ", " & processedItem.moduleName & ", '" & processedItem.olItemSubject & "'")
            If processedItem.eventType = currentEventSelector And (processedItem.moduleName = currentModuleName) Then
                If foundFirst = False Then
                    foundFirst = True
                    firstIndex = i
                End If
                count += 1
            End If
            processedItem = Nothing
        Next i
        'Clean up anything after 3 for this module
        If count >= 3 Then
            WriteToLog("CProcessedItems.Add", "Removing item " & firstIndex & ": " & Me.m_listOfProcessedItems.Item(firstIndex).olItemSubject)
            Me.m_listOfProcessedItems.RemoveAt(firstIndex)
        End If

        ' Appending at the end keeps the oldest-first order that the trimming above depends on.
        processedItem = New CProcessedItem
        processedItem.eventType = currentEventSelector
        processedItem.moduleName = currentModuleName
        processedItem.olItemSubject = currentItem.Subject
        processedItem.olItemEntryId = currentItem.EntryId
        processedItem.olFolderEntryId = currentFolderEntryId
        processedItem.olFolderStoreId = currentFolderStoreId
        m_listOfProcessedItems.Add(processedItem)
        WriteToLog("CProcessedItems.Add", "Adding item " & m_listOfProcessedItems.Count & ": " & currentItem.Subject)
        processedItem = Nothing
        Exit Sub
LocalError:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,
                           MsgBoxResult.Ok, "ElnetoSoftware.CProcessedItems.Add")
    End Sub
    ''' <summary>
    ''' Returns True at the first stored entry that matches. An empty list, an excluded event or
    ''' module, or an error all give False; an error also raises a message box.
    ''' </summary>
    Public Function Exists(ByVal currentEventSelector As EventSelectorType, ByVal currentModuleName As String, ByVal currentItem As Object,
                           Optional ByVal currentFolderEntryId As String = "", Optional ByVal currentFolderStoreId As String = "") As Boolean
        Dim itemEntryId As String
        Dim itemSubject As String
        Dim processedItem As CProcessedItem
        Dim rtnVal As Boolean
        On Error GoTo LocalError

        ' Unknown, delete and read events always report False, so callers treat them as new every
        ' time.
        If currentEventSelector = EventSelectorType.ysEventSelectorOfUnknown Or
            currentEventSelector = EventSelectorType.ysEventSelectorOfDeleteItem Or
            currentEventSelector = EventSelectorType.ysEventSelectorOfReadItem Then
            Exists = False
            Exit Function

        End If
        If currentModuleName = "SendIndividually" Or currentModuleName = "RecurringEmail" Or
            currentModuleName = "RecurringEmailPro" Or currentModuleName = "OrderProcessor" Or
              currentModuleName = "LicenseGeneratorProcessor" Or currentModuleName = "KeyRequestProcessor" Or
               currentModuleName = "ActivationRequestProcessor" Then
            Exists = False
            Exit Function
        End If
        itemSubject = currentItem.Subject

        itemEntryId = currentItem.EntryId

        For i As Integer = 0 To m_listOfProcessedItems.Count - 1
            processedItem = CType(m_listOfProcessedItems.Item(i), CProcessedItem)
            rtnVal = False
            If processedItem.eventType = currentEventSelector Then
                rtnVal = True
            Else
                rtnVal = False
            End If

            If rtnVal = True Then
                If (processedItem.moduleName = currentModuleName) Then
                    rtnVal = True
                Else
                    rtnVal = False
                End If
            End If

            If rtnVal = True Then
                If (processedItem.olItemSubject = currentItem.Subject) Then
                    rtnVal = True
                Else
                    rtnVal = False
                End If
            End If

            If rtnVal = True Then
                ' When the current item's entry ID is empty, the ID test is skipped and a match
                ' rests on event type, module and subject only.
                If itemEntryId = "" Then
                    rtnVal = True
                ElseIf (processedItem.olItemEntryId = itemEntryId) Then
                    rtnVal = True
                Else
                    rtnVal = False
                End If
            End If

            ' Folder identity counts only for created, changed and moved events, and only when a
            ' folder entry ID is supplied. The store ID takes no part in matching.
            If rtnVal = True AndAlso (currentEventSelector = EventSelectorType.ysEventSelectorOfCreatedItem Or
                            currentEventSelector = EventSelectorType.ysEventSelectorOfChangeItem Or
                            currentEventSelector = EventSelectorType.ysEventSelectorOfMovedItem) Then
                If (currentFolderEntryId = "") Then
                    rtnVal = True
                ElseIf (processedItem.olFolderEntryId = currentFolderEntryId) Then
                    rtnVal = True
                Else
                    rtnVal = False
                End If
            End If

            processedItem = Nothing

            'If we have a match, stop looking and return True
            If rtnVal Then Exit For
        Next i

        ' When nothing matched, rtnVal holds False from the last entry checked, or its default
        ' False when the list is empty.
        Return rtnVal
LocalError:
        ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,
                           MsgBoxResult.Ok, "ElnetoSoftware.CProcessedItems.Add")
    End Function

    ''' <summary>
    ''' Creates a new log object on each call and saves the message under the given module name,
    ''' which defaults to Engine.
    ''' </summary>
    Private Sub WriteToLog(ByVal title As String, ByVal msg As String, Optional ByVal moduleName As String = "Engine")
        Dim log As CLog
        log = New CLog
        log.SaveMessage(moduleName, title, msg, False)
    End Sub
End Class
