Imports System.Text

Namespace ElnetoShared

    ''' <summary>
    ''' The engine's log file: the LogFilePathName setting, or ElnetoSoftwareLog.txt in the
    ''' application data folder. Every message is one line with its time, module and title.
    ''' </summary>
    Public Class CLog

        ' One lock for every CLog of this process, so lines from several threads do not mix.
        Private Shared ReadOnly s_lock As New Object

        ''' <summary>
        ''' Appends the message to the log. With showMessage the message is also shown in a
        ''' message box.
        ''' </summary>
        Public Sub SaveMessage(ByVal moduleName As String, ByVal title As String, ByVal msg As String, ByVal showMessage As Boolean)
            Dim line As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab & moduleName & vbTab & title & vbTab & msg & vbCrLf
            WriteToFile(line, FileMode.Append)
            If showMessage Then MsgBox(msg, MsgBoxStyle.OkOnly, title)
        End Sub

        ''' <summary>Empties the log, so that it holds only the current session.</summary>
        Public Sub Truncate()
            WriteToFile("", FileMode.Create)
        End Sub

        ''' <summary>The full path of the log file.</summary>
        Private Function LogFilePathName() As String
            Return GetSetting(YSUtil_GetAppTitle(), CYSUtil.Section, "LogFilePathName", YSUtil_GetAppDataFolder() & CYSUtil.DefaultLogFileName)
        End Function

        Private Sub WriteToFile(ByVal text As String, ByVal mode As FileMode)
            Dim fileName As String = LogFilePathName()
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(text)
            SyncLock s_lock
                Dim folder As String = Path.GetDirectoryName(fileName)
                If folder <> "" AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                ' Another process (Tutis) may be writing the same log: a few short retries.
                For attempt As Integer = 1 To 5
                    Try
                        Using stream As New FileStream(fileName, mode, FileAccess.Write, FileShare.ReadWrite)
                            stream.Write(bytes, 0, bytes.Length)
                        End Using
                        Exit For
                    Catch ex As IOException When attempt < 5
                        Threading.Thread.Sleep(20)
                    End Try
                Next
            End SyncLock
        End Sub

    End Class

End Namespace
