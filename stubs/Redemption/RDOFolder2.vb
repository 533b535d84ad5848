' Stand-in for the Redemption MAPI library (Interop.Redemption): a folder of the Outlook
' stand-in, its items (with the ItemAdd event) and a message.
Namespace Redemption

    Public Class RDOFolder2

        Public ReadOnly Property FolderPath As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

    Public Class RDOItems

        Public Event ItemAdd(ByVal Item As RDOMail)

    End Class

    Public Class RDOMail

        Public ReadOnly Property EntryID As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Throw New NotImplementedException()
            End Get
        End Property

    End Class

End Namespace
