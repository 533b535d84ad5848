' Stand-in for the Redemption MAPI library (Interop.Redemption): the stores of the Outlook
' stand-in's profile, with the store events the engine handles.
Namespace Redemption

    Public Class RDOStores

        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As RDOStore
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property DefaultStore As RDOStore
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOStore

        Public Event OnMessageCreatedEx(ByVal EntryID As String, ByVal ParentEntryID As String)
        Public Event OnMessageMoved3(ByVal EntryID As String, ByVal OldParentEntryId As String, ByVal NewParentEntryID As String, ByVal OldEntryID As String)

        Public ReadOnly Property Name As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property StoreKind As TxStoreKind
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property [Default] As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property StoreAccount As RDOAccount
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IPMRootFolder As RDOFolder2
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Session As RDOSession
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Function GetDefaultFolder(ByVal FolderType As rdoDefaultFolders) As RDOFolder2
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class RDOExchangeMailboxStore
        Inherits RDOStore

        Public ReadOnly Property ServerName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property ServerVersion As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IsCached As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Owner As RDOAddressEntry
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOEASStore
        Inherits RDOStore

        Public ReadOnly Property Owner As RDOAddressEntry
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

End Namespace
