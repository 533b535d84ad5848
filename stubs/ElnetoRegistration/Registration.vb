' Licence stand-in for the maker's licence library (ElnetoRegistration): the Registration module
' that Connect.FoldersAndLog imports. Nothing of it is called, so it holds no members.
Namespace ElnetoRegistration

    Public Module Registration
    End Module

End Namespace
