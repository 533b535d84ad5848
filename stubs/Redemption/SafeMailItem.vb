' Stand-in for the Redemption MAPI library (Interop.Redemption): SafeMailItem over an item of the
' Outlook stand-in, created by CreateObject("SSOutlook.SSSafeMailItem").
Imports System.Runtime.InteropServices

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSSafeMailItem")>
    Public Class SafeMailItem

        Public Property Item As Object
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Object)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property Subject As String
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property Body As String
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property RTFBody As String
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As String)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Property DeleteAfterSubmit As Boolean
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Boolean)
                Throw New NotImplementedException()
            End Set
        End Property

        Public ReadOnly Property Recipients As SafeRecipients
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Sub Save()
            Throw New NotImplementedException()
        End Sub

        Public Sub Send()
            Throw New NotImplementedException()
        End Sub

        Public Sub Display()
            Throw New NotImplementedException()
        End Sub

    End Class

    Public Class SafeRecipients

        Public Function Add(ByVal Name As String) As SafeRecipient
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class SafeRecipient

        Public Function Resolve() As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
