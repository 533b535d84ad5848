' Stand-in for the Redemption MAPI library (Interop.Redemption): RDOSession, created by
' CreateObject("SSOutlook.SSRDOSession"), working on the Outlook stand-in's session, whose
' MAPIOBJECT is handed to it.
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession

        ' Outlook releases from 2010 (14) on close their add-ins with a fast shutdown.
        Private Const m_firstFastShutdownVersion As Integer = 14

        Private m_namespace As Outlook.NameSpace

        ''' <summary>The MAPI session shared with Outlook: setting it logs this session on to it.</summary>
        Public Property MAPIOBJECT As Object
            Get
                Return LoggedOnNamespace.MAPIOBJECT
            End Get
            Set(value As Object)
                Dim theNamespace As Outlook.NameSpace = TryCast(value, Outlook.NameSpace)
                If theNamespace Is Nothing Then
                    Throw New ArgumentException("MAPIOBJECT is not a MAPI session of the host")
                End If
                m_namespace = theNamespace
            End Set
        End Property

        Public ReadOnly Property ProfileName As String
            Get
                Return LoggedOnNamespace.CurrentProfileName
            End Get
        End Property

        Public ReadOnly Property FastShutdownSupported As Boolean
            Get
                Dim version As New Version(LoggedOnNamespace.Application.Version)
                Return version.Major >= m_firstFastShutdownVersion
            End Get
        End Property

        Public ReadOnly Property Offline As Boolean
            Get
                Return LoggedOnNamespace.Offline
            End Get
        End Property

        Public ReadOnly Property Stores As RDOStores
            Get
                Return New RDOStores(Me)
            End Get
        End Property

        Public ReadOnly Property Accounts As RDOAccounts
            Get
                Return New RDOAccounts(Me)
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Dim theUser As Outlook.Recipient = LoggedOnNamespace.CurrentUser
                If theUser Is Nothing Then Return Nothing
                Return New RDOAddressEntry(theUser.Name, theUser.Address)
            End Get
        End Property

        ''' <summary>The RDO object for an Outlook folder; a session not yet logged on takes the folder's session.</summary>
        Public Function GetRDOObjectFromOutlookObject(ByVal OutlookObject As Object) As Object
            Dim theFolder As Outlook.MAPIFolder = TryCast(OutlookObject, Outlook.MAPIFolder)
            If theFolder Is Nothing Then
                Throw New ArgumentException("The object is not an Outlook folder")
            End If
            If m_namespace Is Nothing Then m_namespace = theFolder.Session
            Return New RDOFolder2(Me, theFolder)
        End Function

        Public Function GetFolderFromID(ByVal EntryIDFolder As String) As RDOFolder2
            Return New RDOFolder2(Me, LoggedOnNamespace.GetFolderFromID(EntryIDFolder))
        End Function

        Friend ReadOnly Property LoggedOnNamespace As Outlook.NameSpace
            Get
                If m_namespace Is Nothing Then
                    Throw New InvalidOperationException("The session is not logged on: set MAPIOBJECT first")
                End If
                Return m_namespace
            End Get
        End Property

        ''' <summary>The profile's account whose mail is delivered to the store, or Nothing.</summary>
        Friend Function AccountOfStore(ByVal theStore As Outlook.Store) As Outlook.Account
            Dim theAccounts As Outlook.Accounts = LoggedOnNamespace.Accounts
            For i As Integer = 1 To theAccounts.Count
                Dim theAccount As Outlook.Account = theAccounts.Item(i)
                If theAccount.DeliveryStore IsNot Nothing AndAlso
                   m_namespace.CompareEntryIDs(theAccount.DeliveryStore.StoreID, theStore.StoreID) Then
                    Return theAccount
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Whether the profile works against an Exchange server (else its stores are data files).</summary>
        Friend ReadOnly Property UsesExchange As Boolean
            Get
                Return LoggedOnNamespace.ExchangeConnectionMode <> Outlook.OlExchangeConnectionMode.olNoExchange
            End Get
        End Property

    End Class

End Namespace
