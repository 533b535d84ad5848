' Stand-in for the Redemption MAPI library (Interop.Redemption): the enumerations its callers read.
Namespace Redemption

    Public Enum TxStoreKind
        skPstUnicode
        skPrimaryExchangeMailbox
        skDelegateExchangeMailbox
        skPublicFolders
        skEAS
    End Enum

    Public Enum rdoDefaultFolders
        olFolderInbox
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
