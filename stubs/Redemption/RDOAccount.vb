' Stand-in for the Redemption MAPI library (Interop.Redemption): the accounts of the Outlook
' stand-in's profile and their address entries.
Namespace Redemption

    Public Class RDOAccounts

        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOAccount
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOAccount

        Public ReadOnly Property Name As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property AccountType As rdoAccountType
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property AccountTypeStr As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IsExchange As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOPOP3Account
        Inherits RDOAccount

        Public ReadOnly Property SMTP_Server As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOIMAPAccount
        Inherits RDOAccount

        Public ReadOnly Property IMAP_Server As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOHTTPAccount
        Inherits RDOAccount

        Public ReadOnly Property Server As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOLDAPAccount
        Inherits RDOAccount

        Public ReadOnly Property IMAP_Server As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOEASAccount
        Inherits RDOAccount

        Public ReadOnly Property Server As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property UserDisplayName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Email As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOExchangeAccount
        Inherits RDOAccount

        Public ReadOnly Property PrimaryStore As RDOStore
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property User As RDOAddressEntry
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOPSTAccount
        Inherits RDOAccount

        Public ReadOnly Property Store As RDOStore
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOAddressEntry

        Public ReadOnly Property Name As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

End Namespace
