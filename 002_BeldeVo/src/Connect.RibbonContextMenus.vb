' Builds the Outlook ribbon customUI XML for a ribbon ID by gathering context-menu XML fragments
' from files in the application folder and wrapping them in a contextMenus element. The explorer
' ribbon reads RibbonExplorer*.xml files, while the mail compose and read ribbons read Ribbon*.xml
' files without "Explorer" in the name. Any other ribbon ID gets an empty string. Logging records
' each step, and errors are reported with a progress marker.
Imports Extensibility
Imports Microsoft.Office.Core
Imports ElnetoShared

Partial Public Class Connect

#Region " Private Methods "

    ''' <summary>
    ''' Fragment files are appended raw, with no separator, in the order CFileList returns them.
    ''' Each file must therefore hold only complete contextMenu elements.
    ''' </summary>
    Private Function AddContextMenus(ByVal RibbonID As String) As String

        On Error GoTo ErrorHandler

        ' Set before any work so that a failure handled below makes the function return an empty
        ' string.
        AddContextMenus = ""
        Dim ContextMenuFileName As String
        Dim file As Short
        Dim RibbonStart As String
        Dim RibbonEnd As String
        Dim fileIndex As Integer
        Dim RibbonContextMenus As String
        Dim currentLine As Long
        Dim QuoteChar As String

        If RibbonID = "Microsoft.Outlook.Explorer" Then

            QuoteChar = Chr(34)
            RibbonStart = "<customUI xmlns=" & QuoteChar & "http://schemas.microsoft.com/office/2009/07/customui" & QuoteChar & vbCrLf & _
                          "  onLoad=" & QuoteChar & "Ribbon_OnLoad" & QuoteChar & ">" & vbCrLf
            RibbonStart = CapitalizeTabName(RibbonStart)

            ' currentLine is only a progress marker for the error message: 5 means setup, and 6
            ' means the failure happened while a fragment file was being read.
            currentLine = 5

            Dim ExplorerFiles As New CFileList
            ExplorerFiles.FileNameMask = "RibbonExplorer*.xml"
            ExplorerFiles.FolderName = My.Application.Info.DirectoryPath

            WriteToLog("AddContextMenus", "Starting in " & My.Application.Info.DirectoryPath, "Engine")

            RibbonContextMenus = ""

            ' Now go through all of the other files with ContextMenus in the name and add them together, as they appear
            For fileIndex = 0 To ExplorerFiles.FileCount - 1
                currentLine = 6
                ContextMenuFileName = My.Application.Info.DirectoryPath & "\" & ExplorerFiles.FileName(fileIndex)
                Dim ContextMenuFileNameNoExt As String = System.IO.Path.GetFileNameWithoutExtension(ContextMenuFileName)
                WriteToLog("AddContextMenus", "Considering " & ContextMenuFileName, "Engine")
                ' Start and end files are skipped explicitly. Beyond that, only names containing
                ' "ContextMenus" are read, so RibbonExplorerContextMenus.xml is included and
                ' RibbonExplorerTab.xml is ignored.
                If ContextMenuFileNameNoExt = "RibbonExplorerStart" Or ContextMenuFileNameNoExt = "RibbonExplorerEnd" Then
                    WriteToLog("AddContextMenus", "Information: skipping " & ContextMenuFileName, "Engine")
                ElseIf ContextMenuFileNameNoExt.Contains("ContextMenus") Then
                    file = FreeFile()
                    FileOpen(file, ContextMenuFileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

                    ' Add the line
                    RibbonContextMenus &= InputString(file, CInt(LOF(file)))
                    FileClose(file)
                End If

            Next

            ' RibbonEnd holds only the closing tag unless fragments were found, so with no
            ' matching files the result is the start element followed directly by "</customUI>".
            RibbonEnd = "</customUI>"

            ' Now build the context menus
            If RibbonContextMenus <> "" Then

                ' The wrapped block carries its own closing customUI tag, so the Replace below
                ' swaps one closing tag for another and the document still ends exactly once.
                RibbonContextMenus = "    <contextMenus>" & vbCrLf & RibbonContextMenus & vbCrLf & "    </contextMenus>" & vbCrLf & "</customUI>"
                RibbonEnd = RibbonEnd.Replace("</customUI>", RibbonContextMenus)

            End If

            WriteToLog("AddContextMenus", "XML: " & RibbonStart & RibbonEnd, "Engine")
            Return RibbonStart & RibbonEnd

        ElseIf RibbonID = "Microsoft.Outlook.Mail.Compose" Or RibbonID = "Microsoft.Outlook.Mail.Read" Then

            Dim ItemQuoteChar As String = Chr(34)
            RibbonStart = "<customUI xmlns=" & ItemQuoteChar & "http://schemas.microsoft.com/office/2009/07/customui" & ItemQuoteChar & vbCrLf & _
                          "  onLoad=" & ItemQuoteChar & "Ribbon_OnLoad" & ItemQuoteChar & ">" & vbCrLf
            RibbonStart = CapitalizeTabName(RibbonStart)

            currentLine = 5

            Dim RibbonFiles As New CFileList
            RibbonFiles.FileNameMask = "Ribbon*.xml"
            RibbonFiles.FolderName = My.Application.Info.DirectoryPath

            WriteToLog("AddContextMenus", "Starting in " & My.Application.Info.DirectoryPath, "Engine")

            RibbonContextMenus = ""

            ' Now go through all of the other files with ContextMenu(s) in the name and add them together, as they appear
            For fileIndex = 0 To RibbonFiles.FileCount - 1
                currentLine = 6
                ContextMenuFileName = My.Application.Info.DirectoryPath & "\" & RibbonFiles.FileName(fileIndex)
                Dim ItemFileNameNoExt As String = System.IO.Path.GetFileNameWithoutExtension(ContextMenuFileName)
                ' Both mail ribbons share the same fragments. Excluding "Explorer" keeps explorer
                ' menus out, so RibbonExplorerContextMenus.xml is skipped while
                ' RibbonMailContextMenus.xml is read.
                If Not ItemFileNameNoExt.Contains("Explorer") AndAlso ItemFileNameNoExt.Contains("ContextMenus") Then
                    WriteToLog("AddContextMenus", "Considering " & ContextMenuFileName, "Engine")
                    file = FreeFile()
                    FileOpen(file, ContextMenuFileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)

                    ' Add the line
                    RibbonContextMenus &= InputString(file, CInt(LOF(file)))
                    FileClose(file)
                End If

            Next

            RibbonEnd = "</customUI>"

            ' Now build the context menus
            If RibbonContextMenus <> "" Then

                ' Same wrapping as the explorer branch: the fragments sit between contextMenus
                ' tags, followed by the closing customUI tag.
                RibbonContextMenus = "    <contextMenus>" & vbCrLf & RibbonContextMenus & vbCrLf & "    </contextMenus>" & vbCrLf & "</customUI>"
                RibbonEnd = RibbonEnd.Replace("</customUI>", RibbonContextMenus)

            End If

            WriteToLog("AddContextMenus", "XML: " & RibbonStart & RibbonEnd, "Engine")
            Return RibbonStart & RibbonEnd

        Else

            ' Else, always behave as a 2003 style XML display and return nothing
            Return ""

        End If

ErrorHandler:
        ' Shows the progress marker and the error text in a message box. Execution then falls out
        ' of the function, which returns the empty string set at the start.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(currentLine) & ".  Reason: " & Err.Description, , "ElnetoSoftware.AddContextMenus")
        ' A read that failed left its file open; closing a number that is not open does nothing.
        FileClose(file)

    End Function

#End Region

End Class
