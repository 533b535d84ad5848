' Stand-in for ComponentOne's C1.Win.C1Input controls (C1Button, C1TextBox), as plain WinForms
' subclasses with only the members that the engine's forms use. Visual styles only hold their value.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Office2007Blue = 2
        Office2010Blue = 3
    End Enum

    ''' <summary>
    ''' A Button.
    ''' </summary>
    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub
    End Class

    ''' <summary>
    ''' A TextBox whose Value is its text.
    ''' </summary>
    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize

        ''' <summary>
        ''' The text; set to Nothing it is empty.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    Text = ""
                Else
                    Text = value.ToString()
                End If
            End Set
        End Property

        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
        Public Property BorderColor As Color = SystemColors.WindowFrame
        Public Property DisabledForeColor As Color = SystemColors.GrayText

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub
    End Class

End Namespace
