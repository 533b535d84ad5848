Namespace ElnetoEngineInterface

    ''' <summary>
    ''' What the engine offers CTutis, its link to the Tutis process: the details Tutis is sent,
    ''' and the commands Tutis sends back (disable a module, a message to a module, a mail).
    ''' </summary>
    Public Interface ITutis

        Function TestCallToAddIn() As Integer
        Function DecryptBase64(ByVal key As String) As String
        Function EncryptBase64(ByVal rawKey As String) As String
        Function FetchEngineVersion() As String
        Function FetchModuleDetails(Optional ByVal moduleName As String = "") As String
        Function DisableOneModule(theModuleName As String) As Boolean
        Function SendEmail(ByVal emailTo As String, ByVal emailSubject As String, ByVal emailBody As String, Optional ByVal displayWanted As Boolean = False) As Boolean
        Function SendMessageToModule(ByVal moduleRegistryName As String, ByVal theMessage As String) As String

    End Interface

End Namespace
