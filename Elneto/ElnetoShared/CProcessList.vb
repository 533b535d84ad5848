Namespace ElnetoShared

    ''' <summary>The processes running on this machine.</summary>
    Public Class CProcessList

        ''' <summary>
        ''' True when a process of that name (without ".exe", any case) is running. A program run
        ''' by a host such as mono is found by the program named on its command line.
        ''' </summary>
        Public Function IsProcessRunning(ByVal processName As String) As Boolean
            For Each candidate As Process In Process.GetProcesses()
                Try
                    If String.Compare(candidate.ProcessName, processName, StringComparison.OrdinalIgnoreCase) = 0 Then Return True
                    If CommandLineRuns(candidate.Id, processName) Then Return True
                Catch
                    ' A process that ends while it is looked at is not running.
                Finally
                    candidate.Dispose()
                End Try
            Next
            Return False
        End Function

        ' The process's command line, where the system shows it (/proc on Linux), names the
        ' program: "mono /path/Tutis.exe" runs Tutis.
        Private Function CommandLineRuns(ByVal processId As Integer, ByVal processName As String) As Boolean
            Dim commandLineFile As String = "/proc/" & processId & "/cmdline"
            If Not File.Exists(commandLineFile) Then Return False
            For Each argument As String In File.ReadAllText(commandLineFile).Split(ChrW(0))
                If argument = "" Then Continue For
                Dim fileName As String = argument.Substring(argument.LastIndexOfAny({"/"c, "\"c}) + 1)
                If String.Compare(fileName, processName & ".exe", StringComparison.OrdinalIgnoreCase) = 0 Then Return True
            Next
            Return False
        End Function

    End Class

End Namespace
