' Stand-in for the Redemption MAPI library (Interop.Redemption): RDOSession over the Outlook
' stand-in's session, created by CreateObject("SSOutlook.SSRDOSession").
Imports System.Runtime.InteropServices

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession

        Public Property MAPIOBJECT As Object
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Object)
                Throw New NotImplementedException()
            End Set
        End Property

        Public ReadOnly Property ProfileName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property FastShutdownSupported As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Offline As Boolean
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Stores As RDOStores
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Accounts As RDOAccounts
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Function GetRDOObjectFromOutlookObject(ByVal OutlookObject As Object) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetFolderFromID(ByVal EntryIDFolder As String) As RDOFolder2
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
