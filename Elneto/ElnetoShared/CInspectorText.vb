Imports System.Text
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace ElnetoShared

    ''' <summary>Text put into the item of an open Outlook window.</summary>
    Public Class CInspectorText

        ' The line that starts the quoted earlier message in a reply or forward.
        Private Const m_emailHeader As String = "-----Original Message"

        ''' <summary>
        ''' Puts the text into the inspector's item before the quoted earlier message, or at the
        ''' end when there is none, in the item's own body format: HTML before &lt;/body&gt;, RTF
        ''' before the closing brace, plain text after the body. True when it did.
        ''' </summary>
        Public Function InsertTextBeforeNextEmailHeader(ByVal inspector As Outlook.Inspector, ByVal theText As String) As Boolean
            If inspector Is Nothing Then Return False
            Dim theInspector As Object = inspector
            Dim item As Object = theInspector.CurrentItem
            If item Is Nothing Then Return False

            Select Case New CEditorFormat().GetEditorFormat(item)
                Case "HTML"
                    item.HTMLBody = InsertHTML(CStr(item.HTMLBody), theText)
                Case "RTF"
                    ' The RTF text of an item is read and written through a SafeMailItem.
                    Dim safeItem As Object = CreateObject("SSOutlook.SSSafeMailItem")
                    safeItem.Item = item
                    safeItem.RTFBody = InsertRTF(CStr(safeItem.RTFBody), theText)
                Case Else
                    item.Body = InsertPlain(CStr(item.Body), theText)
            End Select
            Return True
        End Function

        Private Function InsertPlain(ByVal body As String, ByVal theText As String) As String
            body = If(body, "")
            Dim position As Integer = body.IndexOf(m_emailHeader, StringComparison.Ordinal)
            If position >= 0 Then
                Return body.Substring(0, position) & theText & vbCrLf & body.Substring(position)
            End If
            If body <> "" AndAlso Not body.EndsWith(vbLf) Then body &= vbCrLf
            Return body & theText
        End Function

        Private Function InsertHTML(ByVal body As String, ByVal theText As String) As String
            body = If(body, "")
            Dim html As String = ToHTML(theText)
            Dim position As Integer = body.IndexOf(m_emailHeader, StringComparison.Ordinal)
            If position < 0 Then position = body.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
            If position < 0 Then Return body & html
            Return body.Substring(0, position) & html & body.Substring(position)
        End Function

        Private Function InsertRTF(ByVal body As String, ByVal theText As String) As String
            body = If(body, "")
            Dim rtf As String = ToRTF(theText)
            Dim position As Integer = body.IndexOf(m_emailHeader, StringComparison.Ordinal)
            If position >= 0 Then Return body.Substring(0, position) & rtf & body.Substring(position)
            ' At the end the text starts a paragraph of its own, before the closing brace.
            position = body.LastIndexOf("}"c)
            If position < 0 Then Return body & "\par" & vbCrLf & rtf
            Return body.Substring(0, position) & "\par" & vbCrLf & rtf & body.Substring(position)
        End Function

        ' The text as HTML: its special characters escaped and each line ending a <br>.
        Private Function ToHTML(ByVal theText As String) As String
            Dim html As String = System.Net.WebUtility.HtmlEncode(theText)
            Return html.Replace(vbCrLf, vbLf).Replace(vbLf, "<br>" & vbCrLf)
        End Function

        ' The text as RTF: backslashes and braces escaped, each line ending a \par, and
        ' characters beyond ASCII written as \u escapes.
        Private Function ToRTF(ByVal theText As String) As String
            Dim rtf As New StringBuilder()
            For Each c As Char In theText.Replace(vbCrLf, vbLf)
                Select Case c
                    Case "\"c, "{"c, "}"c
                        rtf.Append("\"c).Append(c)
                    Case ControlChars.Lf
                        rtf.Append("\par" & vbCrLf)
                    Case Else
                        If AscW(c) > 127 Then
                            rtf.Append("\u" & CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0)) & "?")
                        Else
                            rtf.Append(c)
                        End If
                End Select
            Next
            Return rtf.ToString()
        End Function

    End Class

End Namespace
