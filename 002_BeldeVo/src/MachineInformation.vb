' Writes a diagnostic snapshot of the machine and the Outlook profile to the log. The snapshot
' covers the OS, culture, special folders, Outlook version and trust, network and Exchange
' connectivity, the Exchange connection mode, details for each store and account, rule counts for
' each store, and the COM add-ins. LogMachineInformation drives the whole sequence and calls the
' three private Get helpers in a fixed order. It takes the Outlook application either from its
' argument or from the module field m_olApp, which a call with an argument seeds and
' TerminateInformation clears. A call with no argument therefore needs an earlier seeding call;
' otherwise the first access to olApp throws and control goes to the catch. Each message passes
' through WriteToLog, and failures are reported in message boxes rather than in the log.
Imports Microsoft.Office.Interop
Imports ElnetoShared

Module MachineInformation
#Region "CLASS MEMBERS"
    ''' <summary>
    ''' Shared fallback application for later calls to LogMachineInformation that pass no argument;
    ''' it is set only while it is still Nothing, so the first application passed in stays until
    ''' TerminateInformation runs.
    ''' </summary>
    Dim m_olApp As Outlook.Application
#End Region

#Region "PUBLIC METHODS"
    ''' <summary>
    ''' Only clears the module's reference. A later call to LogMachineInformation without an
    ''' argument will then fail at its first use of the application.
    ''' </summary>
    Public Sub TerminateInformation()
        m_olApp = Nothing
    End Sub

    ''' <summary>
    ''' theApp is only read and never reassigned, so ByRef has no effect on the caller here. When
    ''' theApp is omitted, the method relies on m_olApp having been seeded by an earlier call.
    ''' </summary>
    Public Sub LogMachineInformation(Optional ByRef theApp As Outlook.Application = Nothing)
        Dim olNamespace As Outlook.NameSpace
        Dim olApp As Outlook.Application
        Dim i As Integer
        Dim errLine As Integer
        Dim osSuffix As String
        Dim exchangeConnected As Boolean

        Try
            errLine = 2
            If theApp Is Nothing Then
                olApp = m_olApp
            Else
                olApp = theApp
                ' Seeds the fallback only once. A second call with a different application uses
                ' that application for this run but leaves m_olApp pointing at the first one.
                If m_olApp Is Nothing Then m_olApp = theApp
            End If
            errLine = 4
            Dim windowsVersion As String
            ' Failures from OSFullName are contained here. The method logs a message, substitutes
            ' "Unknown", and continues, so a missing component does not abort the rest of the
            ' snapshot.
            Try
                windowsVersion = My.Computer.Info.OSFullName
            Catch ex As Exception
                Call WriteToLog(title:="MachineInformation",
                                msg:="Error occurred.  Missing component WMI on this machine.")
                windowsVersion = "Unknown"
            End Try
            errLine = 5
            If IntPtr.Size = 8 Then
                osSuffix = " (64-bit)"
            Else
                osSuffix = " (32-bit)"
            End If
            Call WriteToLog(title:="MachineInformation",
                            msg:="WindowsVersion: " & windowsVersion)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Culture: " & System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
            errLine = 7
            Call WriteToLog(title:="MachineInformation",
                            msg:="MyDocuments: " & Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            Call WriteToLog(title:="MachineInformation",
                            msg:="AppDataFolder: " & CYSUtil.YSUtil_GetAppDataFolder(False))
            Call WriteToLog(title:="MachineInformation",
                            msg:="UserTempFolder: " & CYSUtil.YSUtil_GetUserTempFolder(False))
            errLine = 6
            ' Reports the bitness of the running process, not of Windows. For example, a 32-bit
            ' process on 64-bit Windows gets " (32-bit)" appended to the Outlook version.
            If Environment.Is64BitProcess Then
                osSuffix = " (64-bit)"
            Else
                osSuffix = " (32-bit)"
            End If
            Call WriteToLog(title:="MachineInformation",
                            msg:="OutlookVersion: " & olApp.Version & osSuffix)
            Call WriteToLog(title:="MachineInformation",
                            msg:="IsTrusted: " & olApp.IsTrusted)
            Call WriteToLog(title:="MachineInformation",
                            msg:="EngineVersion: " & My.Application.Info.Version.ToString)
            ' The helper object is used only for the single Exchange-connectivity check below.
            Dim exMAPI As New CExtendedMAPIProperties
            '* check network connection status
            errLine = 21
            ' IsAvailable reflects whether any network interface is up; it does not prove that the
            ' internet itself can be reached.
            Call WriteToLog(title:="MachineInformation",
                            msg:="ConnectedToInternet: " & My.Computer.Network.IsAvailable)
            errLine = 22
            exchangeConnected = exMAPI.IsOutlookConnectedToExchange(olApp)
            errLine = 23
            Call WriteToLog(title:="MachineInformation",
                            msg:="ConnectedToExchange: " & exchangeConnected)
            errLine = 30
            olNamespace = olApp.GetNamespace("MAPI")
            '* check exchange connection mode
            If olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olCachedConnectedDrizzle Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olCachedConnectedDrizzle")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olCachedConnectedFull Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olCachedConnectedFull")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olCachedConnectedHeaders Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olCachedConnectedHeaders")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olCachedDisconnected Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olCachedDisconnected")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olCachedOffline Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olCachedOffline")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olDisconnected Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olDisconnected")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olNoExchange Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olNoExchange")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olOffline Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olOffline")
            ElseIf olNamespace.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olOnline Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: olOnline")
            Else
                Call WriteToLog(title:="MachineInformation",
                                msg:="ExchangeConnectionMode: " & olNamespace.ExchangeConnectionMode)
            End If
            ' Offline is logged separately from the connection mode, so both the mode and the
            ' offline flag appear in the snapshot.
            Call WriteToLog(title:="MachineInformation",
                                msg:="WorkingOffline: " & olNamespace.Offline)
            ' Each of the three helpers has its own error handling. A failure inside one shows a
            ' message or logs an error and returns, and execution then continues with the next
            ' helper and the add-in listing.
            Call GetStoreInformation(olNamespace)
            Call GetAccountInformation(olNamespace)
            Call GetRulesInformation(olNamespace)
            olNamespace = Nothing
            errLine = 50
            Call WriteToLog(title:="MachineInformation",
                                msg:="AddInCount: " & olApp.COMAddIns.Count)
            ' COMAddIns is indexed from 1. The upper bound is read once when the loop starts, and
            ' each entry is fetched again for every property that is logged.
            For i = 1 To olApp.COMAddIns.Count
                Call WriteToLog(title:="MachineInformation",
                                msg:="AddIn.Description: " & olApp.COMAddIns.Item(i).Description)
                Call WriteToLog(title:="MachineInformation",
                                msg:="AddIn.ProgId: " & olApp.COMAddIns.Item(i).ProgId)
                Call WriteToLog(title:="MachineInformation",
                                msg:="AddIn.Connect: " & olApp.COMAddIns.Item(i).Connect)
            Next
        Catch eConfig As System.Configuration.ConfigurationException
            Call CYSUtil.YSUtil_MsgBox("ConfigurationException: Error occurred at line " & errLine & ".  Reason: " & eConfig.Message, MsgBoxResult.Ok, "ElnetoSoftware.LogMachineInformation")
            Call CYSUtil.YSUtil_MsgBox("ConfigurationException: Error Filename: " & eConfig.Filename, MsgBoxResult.Ok, "ElnetoSoftware.LogMachineInformation")
            If eConfig.InnerException IsNot Nothing Then Call CYSUtil.YSUtil_MsgBox("ConfigurationException: Error InnerException: " & eConfig.InnerException.Message, MsgBoxResult.Ok, "ElnetoSoftware.LogMachineInformation")
        Catch ex As Exception
            ' Catches everything else, including a Nothing application. The handler shows the last
            ' step marker, plus the inner exception message when there is one.
            Call CYSUtil.YSUtil_MsgBox("Error occurred at line " & errLine & ".  Reason: " & ex.Message, MsgBoxResult.Ok, "ElnetoSoftware.LogMachineInformation")
            If ex.InnerException IsNot Nothing Then Call CYSUtil.YSUtil_MsgBox("Error InnerException: " & ex.InnerException.Message, MsgBoxResult.Ok, "ElnetoSoftware.LogMachineInformation")
        End Try
    End Sub
#End Region

#Region "PRIVATE METHODS"
    ''' <summary>
    ''' Logs name, kind, default flag, account, inbox path and, where applicable, Exchange or EAS
    ''' owner details for every store in the profile. Any error jumps to _errH, which shows a single
    ''' message box and leaves the sub, so the stores after the failing one are not logged.
    ''' </summary>
    Private Sub GetStoreInformation(ByVal olNamespace As Outlook.NameSpace)
        On Error GoTo _errH
        Dim i As Integer
        Dim errLine As Integer
        Dim rdoSession As Redemption.RDOSession
        Dim rdoStores As Redemption.RDOStores
        Dim rdoStore As Redemption.RDOStore
        Dim rdoExchangeStore As Redemption.RDOExchangeMailboxStore
        Dim rdoEASStore As Redemption.RDOEASStore
        Dim rdoAddressEntry As Redemption.RDOAddressEntry
        Dim rdoDefaultFolder As Redemption.RDOFolder2

        errLine = 2
        ' Creates a Redemption session by ProgID and attaches it to Outlook's existing MAPI
        ' session through MAPIOBJECT. This way it sees the same profile without a separate logon.
        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        rdoSession.MAPIOBJECT = olNamespace.MAPIOBJECT
        rdoStores = rdoSession.Stores
        For i = 1 To rdoStores.Count
            errLine = 4
            rdoStore = rdoStores.Item(i)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Store: " & i)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Store Name: " & rdoStore.Name)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Store Kind: " & rdoStore.StoreKind.ToString)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Store Default: " & rdoStore.Default)
            errLine = 6
            ' StoreAccount can be Nothing, so the account name is logged only when the store is
            ' linked to an account.
            If rdoStore.StoreAccount IsNot Nothing Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="Store Account: " & rdoStore.StoreAccount.Name)
            End If
            errLine = 8
            ' Public folder stores are skipped, and a store without an IPM root folder is also
            ' skipped, before the inbox lookup.
            If rdoStore.StoreKind <> Redemption.TxStoreKind.skPublicFolders Then
                If rdoStore.IPMRootFolder IsNot Nothing Then
                    Dim path As String
                    rdoDefaultFolder = rdoStore.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
                    If rdoDefaultFolder IsNot Nothing Then
                        path = rdoDefaultFolder.FolderPath
                        Call WriteToLog(title:="MachineInformation",
                                            msg:="Store Inbox: " & path)
                    End If
                    rdoDefaultFolder = Nothing

                End If
            End If
            errLine = 10
            ' Only primary and delegate Exchange mailboxes are cast to the Exchange mailbox
            ' interface, because only those kinds expose server name, version and cached state.
            If rdoStore.StoreKind = Redemption.TxStoreKind.skPrimaryExchangeMailbox Or
                rdoStore.StoreKind = Redemption.TxStoreKind.skDelegateExchangeMailbox Then
                errLine = 12
                rdoExchangeStore = rdoStore
                Call WriteToLog(title:="MachineInformation",
                                msg:="Exchange Server Name: " & rdoExchangeStore.ServerName)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Exchange Server Version: " & rdoExchangeStore.ServerVersion)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Exchange Server Mailbox Cached: " & rdoExchangeStore.IsCached)
                rdoAddressEntry = rdoExchangeStore.Owner
                If rdoAddressEntry IsNot Nothing Then
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Exchange Server Mailbox Owner Name: " & rdoAddressEntry.Name)
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Exchange Server Mailbox Owner Address: " & rdoAddressEntry.SMTPAddress)
                End If
                rdoAddressEntry = Nothing
                rdoExchangeStore = Nothing

            ElseIf rdoStore.StoreKind = Redemption.TxStoreKind.skEAS Then
                errLine = 14
                Dim rdoEASAddressEntry As Redemption.RDOAddressEntry
                rdoEASStore = rdoStore
                rdoEASAddressEntry = rdoEASStore.Owner
                If rdoEASAddressEntry IsNot Nothing Then
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Exchange Server Store Owner Name: " & rdoEASAddressEntry.Name)
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Exchange Server Store Owner Address: " & rdoEASAddressEntry.SMTPAddress)
                End If
                rdoEASStore = Nothing

            End If

        Next
        errLine = 16
        rdoStores = Nothing

        Exit Sub

' Reached only through On Error GoTo. The handler reports the step marker from the store currently
' being processed and then ends the sub.
_errH:
        Dim msg As String
        msg = "Error occurred at line " & errLine & ".  reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.GetStoreInformation")


    End Sub

    ''' <summary>
    ''' Logs the common fields for every account, then type-specific server and user fields for
    ''' POP3, IMAP, HTTP, LDAP, Exchange, PST and EAS accounts. No step marker is kept, so the error
    ''' message gives only the reason, and any error ends the loop at that account.
    ''' </summary>
    Private Sub GetAccountInformation(ByVal olNamespace As Outlook.NameSpace)
        On Error GoTo _errHandler
        Dim rdoSession As Redemption.RDOSession
        Dim rdoAccounts As Redemption.RDOAccounts
        Dim rdoAccount As Redemption.RDOAccount
        Dim rdoAddressEntry As Redemption.RDOAddressEntry
        Dim i As Integer
        Dim rdoPOP3Account As Redemption.RDOPOP3Account
        Dim rdoIMAPAccount As Redemption.RDOIMAPAccount
        Dim rdoLDAPAccount As Redemption.RDOLDAPAccount
        Dim rdoHTTPAccount As Redemption.RDOHTTPAccount
        Dim rdoExchangeAccount As Redemption.RDOExchangeAccount
        Dim rdoPSTAccount As Redemption.RDOPSTAccount
        Dim rdoEASAccount As Redemption.RDOEASAccount

        ' Builds its own Redemption session on the same MAPI object instead of reusing the one
        ' from GetStoreInformation.
        rdoSession = CreateObject("SSOutlook.SSRDOSession")
        rdoSession.MAPIOBJECT = olNamespace.MAPIOBJECT
        rdoAccounts = rdoSession.Accounts
        For i = 1 To rdoAccounts.Count
            rdoAccount = rdoAccounts.Item(i)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Account: " & i)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Account Name: " & rdoAccount.Name)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Account Type: " & rdoAccount.AccountTypeStr)
            Call WriteToLog(title:="MachineInformation",
                            msg:="Account IsExchange: " & rdoAccount.IsExchange)
            ' CurrentUser can be Nothing, in which case the owner lines are omitted while the rest
            ' of the account is still logged.
            rdoAddressEntry = rdoAccount.CurrentUser
            If rdoAddressEntry IsNot Nothing Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account Owner Name: " & rdoAddressEntry.Name)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account Owner Address: " & rdoAddressEntry.SMTPAddress)
            End If
            rdoAddressEntry = Nothing

            ' The cast to a specific account interface happens only after AccountType confirms the
            ' type. An account of any type not listed gets only the common fields above.
            If rdoAccount.AccountType = Redemption.rdoAccountType.atPOP3 Then
                rdoPOP3Account = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account POP3 Server: " & rdoPOP3Account.POP3_Server)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account POP3 Name: " & rdoPOP3Account.UserName)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account POP3 SMTPAddress: " & rdoPOP3Account.SMTPAddress)
                rdoPOP3Account = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atIMAP Then
                rdoIMAPAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account IMAP Server: " & rdoIMAPAccount.IMAP_Server)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account IMAP Name: " & rdoIMAPAccount.UserName)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account IMAP SMTPAddress: " & rdoIMAPAccount.SMTPAddress)
                rdoIMAPAccount = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atHTTP Then
                rdoHTTPAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account HTTP Server: " & rdoHTTPAccount.Server)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account HTTP Name: " & rdoHTTPAccount.UserName)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account HTTP SMTPAddress: " & rdoHTTPAccount.SMTPAddress)
                rdoHTTPAccount = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atLDAP Then
                rdoLDAPAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account LDAP Server: " & rdoLDAPAccount.IMAP_Server)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account LDAP Name: " & rdoLDAPAccount.UserName)
                rdoLDAPAccount = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atExchange Then
                rdoExchangeAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account Exchange Store: " & rdoExchangeAccount.PrimaryStore.Name)
                ' The user is checked for Nothing before its name and address are read.
                ' PrimaryStore, by contrast, is read without a check.
                If rdoExchangeAccount.User IsNot Nothing Then
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Account Exchange Name: " & rdoExchangeAccount.User.Name)
                    Call WriteToLog(title:="MachineInformation",
                                    msg:="Account Exchange SMTPAddress: " & rdoExchangeAccount.User.SMTPAddress)
                End If
                rdoExchangeAccount = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atPST Then
                rdoPSTAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account PST Store Name: " & rdoPSTAccount.Store.Name)
                rdoPSTAccount = Nothing
            ElseIf rdoAccount.AccountType = Redemption.rdoAccountType.atEAS Then
                rdoEASAccount = rdoAccount
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account EAS Server: " & rdoEASAccount.Server)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account EAS Name: " & rdoEASAccount.UserDisplayName)
                Call WriteToLog(title:="MachineInformation",
                                msg:="Account EAS SMTPAddress: " & rdoEASAccount.Email)
                rdoEASAccount = Nothing
            End If
            rdoAccount = Nothing
        Next
        rdoAccounts = Nothing

        Exit Sub

_errHandler:
        Dim msg As String
        msg = "Error occurred.  reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.GetAccountInformation")

    End Sub

    ''' <summary>
    ''' Logs the rule count of every Outlook store. Under On Error Resume Next, a failing statement
    ''' is skipped and the loop continues, so one bad store does not stop the others.
    ''' </summary>
    Private Sub GetRulesInformation(ByVal olNamespace As Outlook.NameSpace)
        On Error Resume Next
        Dim olStores As Outlook.Stores
        Dim olStore As Outlook.Store
        Dim olRules As Outlook.Rules
        Dim i As Integer
        olStores = olNamespace.Stores
        For i = 1 To olStores.Count
            olStore = olStores.Item(i)
            If olStore IsNot Nothing Then
                Call WriteToLog(title:="MachineInformation",
                                msg:="Store Name: " & olStore.DisplayName)
                ' Clears Err before GetRules, so the Err.Number test below reflects only that call
                ' and not an earlier failure such as reading DisplayName.
                Err.Clear()
                olRules = olStore.GetRules
                ' When GetRules fails, olRules stays Nothing. This works because olRules is reset
                ' at the end of every pass, so the ElseIf branch logs the error for this store
                ' instead of reusing the previous store's rules.
                If olRules IsNot Nothing Then
                    Call WriteToLog(title:="MachineInformation",
                                msg:="Rule Count: " & olRules.Count)
                ElseIf Err.Number <> 0 Then
                    Call WriteToLog(title:="MachineInformation",
                                msg:="Error retrieving rule count: " & Err.Description)
                    ' Leaves Err clean for the next store; a leftover error would otherwise be
                    ' misread on the next pass.
                    Err.Clear()
                End If
                olRules = Nothing
            End If
            olStore = Nothing
        Next
        olStores = Nothing
        Exit Sub
_errHandler:
        Dim msg As String
        msg = "Error occurred.  reason: " & Err.Description
        Call CYSUtil.YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ElnetoSoftware.GetRulesInformation")

    End Sub

    ''' <summary>
    ''' Creates a new CLog for every message and passes the module name, defaulting to "Engine",
    ''' together with the title and the text. Callers pass string literals through named arguments,
    ''' which VB copies, so ByRef has no effect on them.
    ''' </summary>
    Private Sub WriteToLog(ByRef title As String, ByRef msg As String, Optional ByRef moduleName As String = "Engine")
        Dim oLog As New CLog
        oLog.SaveMessage(moduleName, title, msg, False)
    End Sub

#End Region

End Module
