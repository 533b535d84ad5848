' Stand-in for ComponentOne's C1.Win.C1Themes (C1ThemePicker, C1ThemeController), with only the
' members that the engine's forms use. The themes it knows are those registered with it (the
' maker's library registers its own, with their colors).
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace C1.Win.C1Themes

    ''' <summary>
    ''' A ComboBox that the Preferences window fills with theme names.
    ''' </summary>
    Public Class C1ThemePicker
        Inherits ComboBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub
    End Class

    Public Class C1ThemeController
        Inherits Component

        Private Shared ReadOnly m_registeredThemes As New List(Of String)

        ''' <summary>
        ''' Makes a theme available by its name; a name registered again is listed once.
        ''' </summary>
        Public Shared Sub RegisterTheme(ByVal themeName As String)
            If Not m_registeredThemes.Contains(themeName) Then m_registeredThemes.Add(themeName)
        End Sub

        ''' <summary>
        ''' The names of the themes available, in name order.
        ''' </summary>
        Public Shared Function GetThemes() As String()
            Dim themes As New List(Of String)(m_registeredThemes)
            themes.Sort(StringComparer.OrdinalIgnoreCase)
            Return themes.ToArray()
        End Function
    End Class

End Namespace
