' Licence stand-in for the maker's licence library (ElnetoRegistration): the activation record of
' a module. It is always in trial mode with no days left, and there is no install key.
Namespace ElnetoRegistration

    Public Class CActivation

        Private m_section As String
        Private m_addInId As Integer

        Public Sub New(ByVal section As String, ByVal addInId As Integer)
            m_section = section
            m_addInId = addInId
        End Sub

        Public Function IsInTrialMode() As Boolean
            Return True
        End Function

        Public Function DaysLeftInTrial() As Integer
            Return 0
        End Function

        Public Function FetchInstallKey(ByRef noCodeWanted As String) As String
            Return ""
        End Function

    End Class

End Namespace
