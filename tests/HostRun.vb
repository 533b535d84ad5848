Imports System.IO

' Host runs and the windows share one X display: one test at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Runs the add-in folder's Outlook.exe (the host stand-in) as its own process, as the README
' starts it, with the commands on standard input, a home folder of its own (settings and logs)
' and a copy of the add-in folder that a test may change.
Public Class HostRun
    Public ReadOnly AddInFolder As String
    Public ReadOnly HomeFolder As String

    Public Sub New(Optional withTutis As Boolean = False)
        Dim root As String = Path.Combine(Path.GetTempPath(), "beldevo-test-" & Guid.NewGuid().ToString("N"))
        AddInFolder = Path.Combine(root, "addin")
        HomeFolder = Path.Combine(root, "home")
        Directory.CreateDirectory(HomeFolder)
        Dim source As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "bin"))
        For Each dir As String In Directory.GetDirectories(source, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(dir.Replace(source, AddInFolder))
        Next
        Directory.CreateDirectory(AddInFolder)
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            If Not withTutis AndAlso Path.GetFileName(file) = "Tutis.exe" Then Continue For
            System.IO.File.Copy(file, file.Replace(source, AddInFolder))
        Next
    End Sub

    ' The engine's log of the runs so far.
    Public ReadOnly Property Log As String
        Get
            Dim file As String = Path.Combine(HomeFolder, ".config", "ElnetoSoftware", "ElnetoSoftwareLog.txt")
            Return If(System.IO.File.Exists(file), System.IO.File.ReadAllText(file), "")
        End Get
    End Property

    ' A setting of the host's profile ("Outlook"), as SaveSetting keeps it under Mono, for the
    ' next run to read.
    Public Sub SaveSetting(section As String, key As String, value As String)
        Dim folder As String = Path.Combine(HomeFolder, ".mono", "registry", "CurrentUser", "software", "vb and vba program settings", "elnetosoftware - outlook", section.ToLowerInvariant())
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, "values.xml")
        Dim values As XElement = If(System.IO.File.Exists(file), XElement.Load(file), New XElement("values"))
        values.Elements("value").Where(Function(v) v.@name = key).Remove()
        values.Add(<value name=<%= key %> type="string"><%= value %></value>)
        values.Save(file)
    End Sub

    ' Runs the host with these command lines and answers what it printed.
    Public Function Run(ParamArray commands() As String) As String
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AddInFolder, "Outlook.exe") & """ BeldeVo.Connect")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.EnvironmentVariables("HOME") = HomeFolder
        ' Its own temp folder keeps other runs' channel messages (XDMessaging) out.
        info.EnvironmentVariables("TMPDIR") = HomeFolder
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using proc As Process = Process.Start(info)
            Dim output = proc.StandardOutput.ReadToEndAsync()
            Dim errors = proc.StandardError.ReadToEndAsync()
            For Each command As String In commands
                proc.StandardInput.WriteLine(command)
            Next
            proc.StandardInput.Close()
            ' A run still going after two minutes is ended (a message box that nothing clicks holds it).
            If Not proc.WaitForExit(120000) Then proc.Kill()
            Return output.Result & errors.Result
        End Using
    End Function
End Class
