' Licence stand-in for the maker's licence library (ElnetoRegistration): the in-process security
' check of a module. It always refuses.
Namespace ElnetoRegistration

    Public Class frmSecurity
        Inherits System.Windows.Forms.Form

        Public Property AddInId As Integer

        Public Function ModuleCanRun(ByVal engine As Object, ByVal friendlyName As String, ByVal section As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
