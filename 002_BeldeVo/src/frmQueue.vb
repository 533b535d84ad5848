' Shows three read-only grids: events in processing followed by waiting events, the event history,
' and each add-in subscription with its folders. The public collections are filled elsewhere; the
' form only reads them. Load builds the three DataTables once, and GetQueueUpdate clears and
' refills only the table behind the selected tab. Refreshes are driven by the UpdateNeeded flag,
' which the timer consumes and which a tab change sets. On closing, the form records whether it
' should be shown again.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports C1.Win.C1Command
Imports ElnetoEngineInterface
Imports ElnetoShared

Public Class frmQueue
    Public ListOfSubscribers As ObservableCollection(Of CSubscription)
    ''' <summary>
    ''' Waiting events. GetQueueUpdate reads them through ToArray, which takes a snapshot in dequeue
    ''' order, so the oldest waiting event is listed first.
    ''' </summary>
    Public ListOfQueuedEvents As Concurrent.ConcurrentQueue(Of CQueuedEvent)
    ''' <summary>
    ''' Event history. ToArray on a ConcurrentStack returns items in pop order, so the most recently
    ''' pushed event appears first in the history grid.
    ''' </summary>
    Public ListOfQueuedHistory As Concurrent.ConcurrentStack(Of CQueuedEvent)
    Public ListOfQueueProcessing As ObservableCollection(Of CQueuedEvent)
    ''' <summary>
    ''' Refresh request flag. It is public, so any code holding the form can set it.
    ''' UpdateTimer_Tick clears it and refreshes the selected tab.
    ''' </summary>
    Public UpdateNeeded As Boolean

    ''' <summary>
    ''' These tables are created once in CreateDataSets and reused. GetQueueUpdate clears and
    ''' refills them, so they must exist before the first refresh.
    ''' </summary>
    Private QueueTable As DataTable
    Private QueueHistoryTable As DataTable
    Private AddinTable As DataTable

    Private Sub frmQueue_Load(sender As Object, e As EventArgs) Handles Me.Load
        CYSUtil.YSUtil_SetTheme(Me)

        'Set the settings for the datagrids
        DataGridViewSettings(DataGridViewQueue)
        DataGridViewSettings(DataGridViewQueueHistory)
        DataGridViewSettings(DataGridViewAddinStatus)
        'Create the data sets
        CreateDataSets()
        'Call the queue update first
        GetQueueUpdate()
    End Sub

    ''' <summary>
    ''' Applies the same colours, borders and read-only behaviour to each grid. Any failure is shown
    ''' in a message box instead of being thrown to Load.
    ''' </summary>
    Private Sub DataGridViewSettings(dataGridView As DataGridView)
        'Don't allow updating
        Try
            dataGridView.EnableHeadersVisualStyles = False
            'Color the headers
            dataGridView.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            dataGridView.ColumnHeadersDefaultCellStyle.BackColor = ColorTranslator.FromHtml("#d3daec")
            dataGridView.RowHeadersDefaultCellStyle.BackColor = ColorTranslator.FromHtml("#d3daec")
            dataGridView.RowsDefaultCellStyle.BackColor = Color.White
            dataGridView.AlternatingRowsDefaultCellStyle.BackColor = ColorTranslator.FromHtml("#d3daec")
            dataGridView.DefaultCellStyle.SelectionBackColor = ColorTranslator.FromHtml("#28375D")
            dataGridView.DefaultCellStyle.SelectionForeColor = Color.White

            Try
                ' DoubleBuffered is not public on DataGridView, so it is set through reflection
                ' with NonPublic. It reduces flicker on repeated refills. A failure is ignored
                ' because it only affects drawing.
                dataGridView.GetType().InvokeMember(
                    "DoubleBuffered", BindingFlags.Instance Or
                    BindingFlags.NonPublic Or BindingFlags.SetProperty, Nothing, dataGridView, New Object() {True})
            Catch ex As Exception

            End Try

            dataGridView.BorderStyle = BorderStyle.None
            dataGridView.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
            dataGridView.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            dataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ' Together with ReadOnly below, users cannot edit the cells; the grids only display
            ' the tables.
            dataGridView.EditMode = DataGridViewEditMode.EditProgrammatically
            dataGridView.EnableHeadersVisualStyles = False
            dataGridView.ReadOnly = True
            dataGridView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            dataGridView.ShowCellToolTips = True
            dataGridView.AllowUserToResizeColumns = True
            dataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Catch ex As Exception
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.CmdViewQueue")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds only the table for the selected tab (0 queue, 1 history, 2 add-ins). Other tabs
    ''' stay stale until they are selected, which sets UpdateNeeded. Any other index does nothing.
    ''' </summary>
    Sub GetQueueUpdate()
        Dim tabPage As Integer = DockingTabQueue.SelectedIndex

        Select Case tabPage
            Case 0 'Queue
                Try
                    ' Clear removes the rows but keeps the columns built in CreateDataSets.
                    QueueTable.Clear()
                    'First get the events in processing
                    For Each queued As CQueuedEvent In ListOfQueueProcessing
                        Dim row As DataRow = QueueTable.NewRow()
                        row("Add-in") = queued.theModuleName

                        ' If the received time cannot be stored in the DateTime column, the row
                        ' gets the current time instead of aborting the whole refresh.
                        Try
                            row("Recieved Date") = queued.ReceivedTime
                        Catch ex As Exception
                            row("Recieved Date") = DateTime.Now 'Set to now
                        End Try

                        row("Status") = queued.Status
                        row("Email Subject") = queued.Subject
                        ' The Guid column is typed System.Guid. A value that cannot be converted
                        ' throws here, and the outer Catch stops the refresh for this tab.
                        row("Guid") = queued.EmailGUID

                        QueueTable.Rows.Add(row)
                    Next

                    'Then get the queued events
                    Dim eventArr() As CQueuedEvent = ListOfQueuedEvents.ToArray()

                    For Each queued As CQueuedEvent In eventArr
                        Dim row As DataRow = QueueTable.NewRow()
                        row("Add-in") = queued.theModuleName

                        Try
                            row("Recieved Date") = queued.ReceivedTime
                        Catch ex As Exception
                            row("Recieved Date") = DateTime.Now 'Set to now
                        End Try

                        row("Status") = queued.Status
                        row("Email Subject") = queued.Subject
                        row("Guid") = queued.EmailGUID

                        QueueTable.Rows.Add(row)
                    Next

                    ' The grid is rebound to the same table instance on every refresh.
                    Me.DataGridViewQueue.DataSource = QueueTable
                Catch ex As Exception
                    CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.GetQueueUpdate.Queue")
                End Try
            Case 1 'Queue history
                Try
                    QueueHistoryTable.Clear()
                    Dim eventArr() As CQueuedEvent = ListOfQueuedHistory.ToArray()

                    For Each queued As CQueuedEvent In eventArr
                        Dim row As DataRow = QueueHistoryTable.NewRow()
                        row("Add-in") = queued.theModuleName

                        Try
                            row("Recieved Date") = queued.ReceivedTime
                        Catch ex As Exception
                            row("Recieved Date") = DateTime.Now 'Set to now
                        End Try

                        row("Status") = queued.Status
                        row("Email Subject") = queued.Subject
                        row("Guid") = queued.EmailGUID

                        QueueHistoryTable.Rows.Add(row)
                    Next

                    Me.DataGridViewQueueHistory.DataSource = QueueHistoryTable
                Catch ex As Exception
                    CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.GetQueueUpdate.QueueHistory")
                End Try
            Case 2 'Add-in
                Try
                    AddinTable.Clear()

                    For Each subscription As CSubscription In ListOfSubscribers
                        Dim row As DataRow = AddinTable.NewRow()
                        row("Add-in") = subscription.Subscriber.RegistryName
                        row("Status") = subscription.Status
                        ' The count is stored as text because the column is a String. Sorting the
                        ' column is therefore textual, so "10" sorts before "9".
                        row("Folder Count") = subscription.m_list.Count.ToString()

                        'Add directories
                        Dim folderList As String = String.Empty
                        For Each folder As CFolder In subscription.m_list
                            ' Every name gets a "; " suffix, the last one included. For example,
                            ' folders A and B give "A; B; ", and no folders give an empty string.
                            folderList &= folder.Name & "; "
                        Next

                        row("Folder Names") = folderList

                        AddinTable.Rows.Add(row)
                    Next

                    Me.DataGridViewAddinStatus.DataSource = AddinTable
                Catch ex As Exception
                    CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.GetQueueUpdate.Add-in")
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' The return value starts as False and is never set otherwise. Load ignores it.
    ''' </summary>
    Private Function CreateDataSets() As Boolean
        CreateDataSets = False
        Try
            QueueTable = New DataTable("Queue")
            QueueTable.Columns.Add("Add-in", System.Type.GetType("System.String"))
            QueueTable.Columns.Add("Recieved Date", System.Type.GetType("System.DateTime"))
            QueueTable.Columns.Add("Status", System.Type.GetType("System.String"))
            QueueTable.Columns.Add("Email Subject", System.Type.GetType("System.String"))
            ' The column types set here decide which assignments in GetQueueUpdate can throw.
            QueueTable.Columns.Add("Guid", System.Type.GetType("System.Guid"))

            QueueHistoryTable = New DataTable("QueueHistory")
            QueueHistoryTable.Columns.Add("Add-in", System.Type.GetType("System.String"))
            QueueHistoryTable.Columns.Add("Recieved Date", System.Type.GetType("System.DateTime"))
            QueueHistoryTable.Columns.Add("Status", System.Type.GetType("System.String"))
            QueueHistoryTable.Columns.Add("Email Subject", System.Type.GetType("System.String"))
            QueueHistoryTable.Columns.Add("Guid", System.Type.GetType("System.Guid"))

            AddinTable = New DataTable("Addin")
            AddinTable.Columns.Add("Add-in", System.Type.GetType("System.String"))
            AddinTable.Columns.Add("Status", System.Type.GetType("System.String"))
            ' Declared as a String, so the folder count is shown and sorted as text.
            AddinTable.Columns.Add("Folder Count", System.Type.GetType("System.String"))
            AddinTable.Columns.Add("Folder Names", System.Type.GetType("System.String"))

        Catch ex As Exception
            CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.CreateDataSets")
        End Try

    End Function

    ''' <summary>
    ''' The flag is cleared before refreshing, so a request raised while the refresh runs is not
    ''' lost and is handled on the next tick.
    ''' </summary>
    Private Sub UpdateTimer_Tick(sender As Object, e As EventArgs) Handles UpdateTimer.Tick
        If (UpdateNeeded) Then
            UpdateNeeded = False
            GetQueueUpdate()
        End If
    End Sub

    Private Sub DockingTabQueue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DockingTabQueue.SelectedIndexChanged
        ' Switching tabs only marks a refresh. The newly shown table is filled on the next timer
        ' tick, up to one timer interval later.
        UpdateNeeded = True
    End Sub

    ''' <summary>
    ''' Saves "True" under ShowQueue when the form closes because m_shuttingDown is set, and "False"
    ''' when it is closed on its own. The setting is kept under the application title and the
    ''' "ElnetoSoftware" section.
    ''' </summary>
    Private Sub frmQueue_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If (m_shuttingDown) Then
            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "ShowQueue", "True")
        Else
            SaveSetting(CYSUtil.YSUtil_GetAppTitle, "ElnetoSoftware", "ShowQueue", "False")
        End If
    End Sub

End Class
