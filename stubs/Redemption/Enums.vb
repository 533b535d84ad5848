' Stand-in for the Redemption MAPI library (Interop.Redemption): the enumerations its callers read.
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Enum TxStoreKind
        skPstUnicode
        skPrimaryExchangeMailbox
        skDelegateExchangeMailbox
        skPublicFolders
        skEAS
    End Enum

    ' The values are Outlook's own, so that a folder type passes straight to the host.
    Public Enum rdoDefaultFolders
        olFolderInbox = Outlook.OlDefaultFolders.olFolderInbox
    End Enum

    Public Enum rdoAccountType
        atPOP3
        atIMAP
        atHTTP
        atLDAP
        atExchange
        atPST
        atEAS
    End Enum

End Namespace
