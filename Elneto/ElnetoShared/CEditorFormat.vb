Namespace ElnetoShared

    ''' <summary>The body format of a mail item.</summary>
    Public Class CEditorFormat

        ' Outlook's OlBodyFormat values.
        Private Const m_olFormatHTML As Integer = 2
        Private Const m_olFormatRichText As Integer = 3

        ''' <summary>
        ''' "HTML", "RTF" or "Plain", from the item's BodyFormat. The item may be an Outlook item
        ''' or a SafeMailItem wrapped around one.
        ''' </summary>
        Public Function GetEditorFormat(ByVal theItem As Object) As String
            Dim outlookItem As Object = theItem
            If TypeName(theItem) = "SafeMailItem" Then outlookItem = theItem.Item
            Select Case CInt(outlookItem.BodyFormat)
                Case m_olFormatHTML
                    Return "HTML"
                Case m_olFormatRichText
                    Return "RTF"
                Case Else
                    Return "Plain"
            End Select
        End Function

    End Class

End Namespace
