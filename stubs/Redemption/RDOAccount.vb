' Stand-in for the Redemption MAPI library (Interop.Redemption): the accounts of the Outlook
' stand-in's profile and their address entries. The stand-in's profile names no mail server (the
' host sends and delivers mail itself), so the server of an account is empty.
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Class RDOAccounts

        Private ReadOnly m_session As RDOSession

        Friend Sub New(ByVal session As RDOSession)
            m_session = session
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_session.LoggedOnNamespace.Accounts.Count
            End Get
        End Property

        ''' <summary>1-based, as Outlook's collections.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOAccount
            Get
                ' Only a 1-based number is taken here, passed on to the host's own Accounts
                ' collection, whereas Redemption's RDOAccounts.Item also accepts an account's
                ' name.
                Return RDOAccount.FromOutlookAccount(m_session, m_session.LoggedOnNamespace.Accounts.Item(Index))
            End Get
        End Property
    End Class

    Public Class RDOAccount

        Private ReadOnly m_session As RDOSession
        Private ReadOnly m_account As Outlook.Account
        Private ReadOnly m_accountType As rdoAccountType

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account, ByVal accountType As rdoAccountType)
            m_session = session
            m_account = theAccount
            m_accountType = accountType
        End Sub

        ''' <summary>An Exchange account when the profile works against Exchange, else a POP3 account.</summary>
        Friend Shared Function FromOutlookAccount(ByVal session As RDOSession, ByVal theAccount As Outlook.Account) As RDOAccount
            ' The type is chosen by whether the profile uses Exchange, not by the account itself,
            ' so this function makes only Exchange or POP3 accounts; Redemption gives each account
            ' the type it really has, such as IMAP, HTTP or PST.
            If session.UsesExchange Then Return New RDOExchangeAccount(session, theAccount)
            Return New RDOPOP3Account(session, theAccount)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_account.DisplayName
            End Get
        End Property

        ''' <summary>The account's user name (the POP3, IMAP, HTTP and LDAP accounts have it).</summary>
        Public ReadOnly Property UserName As String
            Get
                Return OutlookAccount.UserName
            End Get
        End Property

        ''' <summary>The account's address (the POP3, IMAP and HTTP accounts have it).</summary>
        Public ReadOnly Property SMTPAddress As String
            Get
                Return OutlookAccount.SmtpAddress
            End Get
        End Property

        Public ReadOnly Property AccountType As rdoAccountType
            Get
                Return m_accountType
            End Get
        End Property

        ''' <summary>The type's name without its "at" prefix ("POP3", "Exchange"...).</summary>
        Public ReadOnly Property AccountTypeStr As String
            Get
                Return m_accountType.ToString().Substring(2)
            End Get
        End Property

        Public ReadOnly Property IsExchange As Boolean
            Get
                Return m_accountType = rdoAccountType.atExchange
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Return New RDOAddressEntry(m_account.DisplayName, m_account.SmtpAddress)
            End Get
        End Property

        Friend ReadOnly Property OutlookAccount As Outlook.Account
            Get
                Return m_account
            End Get
        End Property

        ''' <summary>The store the account's mail is delivered to, or Nothing.</summary>
        Friend ReadOnly Property DeliveryStore As RDOStore
            Get
                If m_account.DeliveryStore Is Nothing Then Return Nothing
                Return RDOStore.FromOutlookStore(m_session, m_account.DeliveryStore)
            End Get
        End Property
    End Class

    Public Class RDOPOP3Account
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atPOP3)
        End Sub

        Public ReadOnly Property POP3_Server As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Public Class RDOIMAPAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atIMAP)
        End Sub

        Public ReadOnly Property IMAP_Server As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Public Class RDOHTTPAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atHTTP)
        End Sub

        Public ReadOnly Property Server As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Public Class RDOLDAPAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atLDAP)
        End Sub

        Public ReadOnly Property IMAP_Server As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Public Class RDOEASAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atEAS)
        End Sub

        Public ReadOnly Property Server As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property UserDisplayName As String
            Get
                Return OutlookAccount.DisplayName
            End Get
        End Property

        Public ReadOnly Property Email As String
            Get
                Return OutlookAccount.SmtpAddress
            End Get
        End Property
    End Class

    Public Class RDOExchangeAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atExchange)
        End Sub

        Public ReadOnly Property PrimaryStore As RDOStore
            Get
                Return DeliveryStore
            End Get
        End Property

        Public ReadOnly Property User As RDOAddressEntry
            Get
                Return CurrentUser
            End Get
        End Property
    End Class

    Public Class RDOPSTAccount
        Inherits RDOAccount

        Friend Sub New(ByVal session As RDOSession, ByVal theAccount As Outlook.Account)
            MyBase.New(session, theAccount, rdoAccountType.atPST)
        End Sub

        Public ReadOnly Property Store As RDOStore
            Get
                Return DeliveryStore
            End Get
        End Property
    End Class

    Public Class RDOAddressEntry

        Private ReadOnly m_name As String
        Private ReadOnly m_smtpAddress As String

        Friend Sub New(ByVal name As String, ByVal smtpAddress As String)
            m_name = name
            m_smtpAddress = smtpAddress
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Return m_smtpAddress
            End Get
        End Property
    End Class

End Namespace
