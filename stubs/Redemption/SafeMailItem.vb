' Stand-in for the Redemption MAPI library (Interop.Redemption): SafeMailItem, created by
' CreateObject("SSOutlook.SSSafeMailItem"), reads and writes the Outlook stand-in's item it is
' given through Item (the host shows no security prompts, so every call goes straight to the item).
Imports System.Runtime.InteropServices

Namespace Redemption

    <ComVisible(True), ProgId("SSOutlook.SSSafeMailItem")>
    Public Class SafeMailItem

        Private m_item As Object

        Public Property Item As Object
            Get
                Return m_item
            End Get
            Set(value As Object)
                m_item = value
            End Set
        End Property

        Public Property Subject As String
            Get
                Return TheItem.Subject
            End Get
            Set(value As String)
                TheItem.Subject = value
            End Set
        End Property

        Public Property Body As String
            Get
                Return TheItem.Body
            End Get
            Set(value As String)
                TheItem.Body = value
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Return TheItem.HTMLBody
            End Get
            Set(value As String)
                TheItem.HTMLBody = value
            End Set
        End Property

        Public Property RTFBody As String
            Get
                Return TheItem.RTFBody
            End Get
            Set(value As String)
                ' This stub reads and sets the host item's own RTFBody with no conversion of its
                ' own, whereas Redemption's SafeMailItem.RTFBody is RTF text and Outlook's
                ' MailItem.RTFBody is a byte array.
                TheItem.RTFBody = value
            End Set
        End Property

        Public Property DeleteAfterSubmit As Boolean
            Get
                Return TheItem.DeleteAfterSubmit
            End Get
            Set(value As Boolean)
                TheItem.DeleteAfterSubmit = value
            End Set
        End Property

        ''' <summary>The item's recipients: Add(name) gives a recipient to Resolve.</summary>
        Public ReadOnly Property Recipients As Object
            Get
                Return TheItem.Recipients
            End Get
        End Property

        Public Sub Save()
            TheItem.Save()
        End Sub

        Public Sub Send()
            TheItem.Send()
        End Sub

        Public Sub Display()
            TheItem.Display()
        End Sub

        Private ReadOnly Property TheItem As Object
            Get
                If m_item Is Nothing Then
                    Throw New InvalidOperationException("SafeMailItem.Item is not set")
                End If
                Return m_item
            End Get
        End Property

    End Class

End Namespace
