' Licence stand-in for the maker's licence library (ElnetoRegistration): volume licence files
' (*.licx). There is no decoder here: DecryptXMLFile reports that it could not read the file.
Imports ElnetoShared.CYSUtil

Namespace ElnetoRegistration

    Public Class CVolumeLicenses

        Public Class XML_Settings
            Public Password As String
            Public LicenseExpires As Integer
            Public AllowedToRunOffline As Boolean
            Public OfflineExpires As String
            Public UserAllowedToRunEmailAdresses As List(Of String)
            Public UserAllowedToRunProfiles As List(Of String)
            Public LicensedAddins As List(Of String)
            Public StartUpEnableAddins As List(Of String)
            Public StartUpDisableAddins As List(Of String)
            Public AddInsStateDisableStartUps As Boolean
            Public AddInsStateDisableStartUpsAndDisable As Boolean
        End Class

        Public Function DecryptXMLFile(ByRef settings As XML_Settings, ByVal fileName As String) As Boolean
            YSUtil_MsgBox("Error occurred.  Reason: The volume license file (" & fileName & ") could not be read.", MsgBoxStyle.OkOnly, "ElnetoRegistration.DecryptXMLFile")
            Return False
        End Function

    End Class

End Namespace
