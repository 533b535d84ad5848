' Stand-in for the Outlook object model and the Office library: what their collections share,
' a Count and a 1-based Item (or, where a collection names its members, Item by name).
Imports System.Collections.Generic

Namespace Microsoft.Office.Interop.Outlook

    Public MustInherit Class OutlookCollection(Of T)
        Protected ReadOnly m_list As New List(Of T)
        Private ReadOnly m_nameOf As Func(Of T, String)
        Private ReadOnly m_kind As String

        ''' <summary>With memberName, a string Index finds the member of that name (kind tells what it is).</summary>
        Protected Sub New(Optional memberName As Func(Of T, String) = Nothing, Optional kind As String = "")
            m_nameOf = memberName
            m_kind = kind
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                If m_nameOf IsNot Nothing AndAlso TypeOf Index Is String Then
                    For Each member As T In m_list
                        If String.Equals(m_nameOf(member), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return member
                    Next
                    Throw New ArgumentException("No " & m_kind & " " & CStr(Index))
                End If
                Return m_list(CInt(Index) - 1)
            End Get
        End Property

        Friend ReadOnly Property All As List(Of T)
            Get
                Return m_list
            End Get
        End Property
    End Class

End Namespace
