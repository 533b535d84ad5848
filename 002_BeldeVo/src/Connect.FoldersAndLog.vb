#Region "Imports"
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports ElnetoRegistration
Imports ElnetoEngineInterface
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports ElnetoTimers
Imports System.Diagnostics
Imports ElnetoRegistration.Registration
Imports Microsoft.Office.Interop
#End Region

Partial Public Class Connect

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns Nothing when the input is not an olFolder. Any error also jumps to ErrHandler
    ''' before YSFolderPath is assigned, so the caller gets Nothing rather than a partial path.
    ''' </summary>
    Public Function YSFolderPath(ByRef olFolderItem As Object) As String
        On Error GoTo ErrHandler
        'This function recursively loops, accumulating folder names backwards in a string, until
        '   the string is completed from folder to parent folder to grandparent folder etc.
        'Pre-- Outlook folder object must be passed in
        'Post-- The full string is returned to the caller and the folder object is unchanged

        Dim strPath As String           'this is the string that is built and passed to outer procedures
        Dim parentPath As String        'this is the string grabbed from the parent object so it is recursed properly

        Debug.Assert(TypeOf olFolderItem Is Microsoft.Office.Interop.Outlook.Folder)
        If olFolderItem.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then
            ' Only version strings whose first character is "1" take the FolderPath shortcut.
            ' Every other version builds the path by walking up through the parents.
            If Left(Me.m_olApp.Version(), 1) = "1" Then
                strPath = olFolderItem.FolderPath
                ' FolderPath begins with a double backslash, so one pass is not enough. For
                ' example "\\Mailbox\Inbox" becomes "Mailbox\Inbox", the same root-first form
                ' the recursive branch produces. Names on this branch are not normalized.
                While Left(strPath, 1) = "\"
                    strPath = Right(strPath, Len(strPath) - 1) 'chop off the leading slash
                End While
            ElseIf olFolderItem.Parent.Class = Microsoft.Office.Interop.Outlook.OlObjectClass.olFolder Then 'true if we are not at the root level
                ' The parent's path is built first and the child is appended after it, so the
                ' result reads root-first, e.g. "Root\Inbox\Sub".
                parentPath = YSFolderPath(olFolderItem.Parent) 'the recursive call
                If parentPath Is Nothing Then Exit Function
                strPath = parentPath & "\" & ElnetoShared.CYSUtil.YSUtil_NormalizePath(olFolderItem.Name, "-")
            Else 'we must be at the root level, so recursion is over--note that even if a root folder is a slash or other folder delimiter, it gets chomped up in the normalization
                strPath = ElnetoShared.CYSUtil.YSUtil_NormalizePath(olFolderItem.Name, "-")
            End If
            YSFolderPath = strPath
        End If
        Exit Function
ErrHandler:

    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    Private Function ElnetoInterfaceEngine_IEngineAPI_YSDeleteFromOutlookFolder(ByRef outlookFolderId As Microsoft.Office.Interop.Outlook.OlDefaultFolders, ByRef subject As String) As Integer Implements ElnetoInterfaceEngine.IEngineAPI.YSDeleteFromOutlookFolder
        On Error GoTo LocalError
        ' Preset so that an error, which falls into LocalError without assigning a result,
        ' returns -1. Success returns 0.
        ElnetoInterfaceEngine_IEngineAPI_YSDeleteFromOutlookFolder = -1
        Dim itmOutlookItem As Object
        Dim nmspMapi As Microsoft.Office.Interop.Outlook.NameSpace = Me.m_olApp.GetNamespace("MAPI")
        Dim fldrOutlookFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = nmspMapi.GetDefaultFolder(outlookFolderId)
        Dim fldrItems As Outlook.Items = fldrOutlookFolder.Items
        Dim i As Integer

        ' The Nothing check exists only on this single-item branch. A Nothing item in the loop
        ' raises an error, which goes to LocalError.
        If fldrItems.Count = 1 Then
            itmOutlookItem = fldrItems.Item(1)
            If Not itmOutlookItem Is Nothing Then
                ' LCase on both sides makes the match case-insensitive. Every matching item is
                ' deleted, not just the first one.
                If LCase(itmOutlookItem.subject) = LCase(subject) Then
                    itmOutlookItem.Delete()
                End If
            End If
            itmOutlookItem = Nothing
        Else
            ' Counting down keeps the loop correct while deleting. Delete removes the item
            ' from the Items collection and shifts later indexes, so a forward loop would skip
            ' the item after each deletion.
            For i = fldrItems.Count To 1 Step -1
                itmOutlookItem = fldrItems.Item(i)
                If LCase(itmOutlookItem.subject) = LCase(subject) Then
                    itmOutlookItem.Delete()
                End If
                itmOutlookItem = Nothing
            Next i
        End If
        fldrItems = Nothing
        ' Returning here keeps the success path out of LocalError, which starts directly
        ' below.
        Return 0

LocalError:
        WriteToLog("ElnetoSoftware.DeleteFromOutlookFolder", "Error occurred.  Reason: " & Err.Description)
        Err.Clear()
        fldrItems = Nothing
    End Function



    ''' <summary>
    ''' Forwards functionName as the log title and msg as the message, under the module's
    ''' RegistryName. There is no error handler, so a YSModule that does not implement
    ''' IModuleAPI raises an exception to the caller. No result is assigned, so this returns 0.
    ''' </summary>
    Private Function ElnetoInterfaceEngine_IEngineAPI_WriteToLog(ByRef YSModule As Object, ByRef functionName As String, ByRef msg As String) As Integer Implements ElnetoInterfaceEngine.IEngineAPI.WriteToLog
        With CType(YSModule, IModuleAPI)
            WriteToLog(functionName, msg, .RegistryName)
        End With
    End Function



    'Service routine to write to Log
    'Modified 05262011 - set moduleName = "Engine" to default.  Corrects error at line 4 when WriteToLog is called before Registration Instantiated
    Private Sub WriteToLog(ByVal title As String, ByVal msg As String, Optional ByVal moduleName As String = "Engine")
        Dim errLine As Integer
        Dim objLog As CLog

        On Error GoTo LocalError
        ' errLine records the last step that completed, and the message box reports it. A
        ' failure in New CLog reports 2, and a failure in SaveMessage reports 4.
        errLine = 2

        objLog = New CLog
        errLine = 4

        objLog.SaveMessage(moduleName, title, msg, False)
        errLine = 6

        Exit Sub

LocalError:
        MsgBox("Error occurred at line " & CStr(errLine) & ".  Reason: " & Err.Description,
               , "ElnetoSoftware.WriteToLog")
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ' Send String Window Message Structure
    <StructLayout(LayoutKind.Sequential)>
    Private Structure COPYDATASTRUCT
        ''' <summary>
        ''' Sequential layout matches the Win32 COPYDATASTRUCT sent with WM_COPYDATA. The field
        ''' order and types must stay exactly as they are.
        ''' </summary>
        Public dwData As IntPtr
        Public cbData As Integer
        ''' <summary>
        ''' Marshalled as a pointer to a null-terminated ANSI string. cbData is the byte size of
        ''' the data lpData points to.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public lpData As String
    End Structure
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
