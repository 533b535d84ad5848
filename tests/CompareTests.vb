Imports Xunit
Imports BeldeVo

' Connect.Compare decides whether a profile (or a tooltip) matches a licence pattern list.
Public Class CompareTests
    ''' <summary>
    ''' Each case expects a match: either entry of a list split by ";" or ",", the wildcards * and
    ''' ?, a regular expression, and a name that differs only in case or surrounding spaces.
    ''' </summary>
    <Theory>
    <InlineData("Work", "Home;Work")>
    <InlineData("Work", "Home,Work")>
    <InlineData("Outlook Work", "Outlook*")>
    <InlineData("Work1", "Work?")>
    <InlineData("Profile-42", ".*-[0-9]+")>
    <InlineData("WORK", "work")>
    <InlineData(" Work ", "Work")>
    Public Sub MatchesAnswerOne(find As String, pattern As String)
        Assert.Equal(1, Connect.Compare(find, pattern))
    End Sub

    ''' <summary>
    ''' Each case expects no match; "Workplace" against "Work" shows that the whole name must match,
    ''' not just its start.
    ''' </summary>
    <Theory>
    <InlineData("Work", "Home;Office")>
    <InlineData("Home", "Wo?k")>
    <InlineData("axb", "a.b*")>
    <InlineData("Workplace", "Work")>
    <InlineData("a.b", "a?c")>
    Public Sub NoMatchAnswersZero(find As String, pattern As String)
        ' Compare answers 0, not a negative number, when nothing matches.
        Assert.Equal(0, Connect.Compare(find, pattern))
    End Sub
End Class
