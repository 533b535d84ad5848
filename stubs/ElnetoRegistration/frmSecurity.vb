' Licence stand-in for the maker's licence library (ElnetoRegistration): the in-process security
' check of a module. It always refuses.
Namespace ElnetoRegistration

    Public Class frmSecurity
        Inherits System.Windows.Forms.Form

        Private m_addInId As Integer

        Public Property AddInId As Integer
            Get
                Return m_addInId
            End Get
            Set(value As Integer)
                m_addInId = value
            End Set
        End Property

        Public Function ModuleCanRun(ByVal engine As Object, ByVal friendlyName As String, ByVal section As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
