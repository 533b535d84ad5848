Imports Xunit

' The host stand-in starts the engine, which loads and starts each module of the
' add-in folder, and at quit the modules are shut down and the process ends.
Public Class StartTests
    <Fact>
    Public Sub StartLoadsModulesAndQuitShutsThemDown()
        Dim host As New HostRun()
        Dim output As String = host.Run("show", "quit")
        Assert.Contains("ribbon button ElnetoSoftware:", output)
        Assert.Contains("Outlook closed", output)
        Dim log As String = host.Log
        Assert.Matches("LoadOneModule\tLoaded Random Quotes \(v[0-9.]+\)", log)
        Assert.Contains("Started Random Quotes", log)
        Assert.Contains("RandomQuotes is stopping", log)
        Assert.Contains("Unloaded RandomQuotes", log)
        Assert.True(log.IndexOf("Loaded Random Quotes") < log.IndexOf("RandomQuotes is stopping"))
    End Sub
End Class
