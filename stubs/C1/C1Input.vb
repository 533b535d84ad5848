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

        Private m_visualStyleBaseStyle As VisualStyle

        Public Property VisualStyleBaseStyle As VisualStyle
            Get
                Return m_visualStyleBaseStyle
            End Get
            Set(value As VisualStyle)
                m_visualStyleBaseStyle = value
            End Set
        End Property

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

        Private m_visualStyle As VisualStyle
        Private m_visualStyleBaseStyle As VisualStyle
        Private m_borderColor As Color = SystemColors.WindowFrame
        Private m_disabledForeColor As Color = SystemColors.GrayText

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
            Get
                Return m_visualStyle
            End Get
            Set(value As VisualStyle)
                m_visualStyle = value
            End Set
        End Property

        Public Property VisualStyleBaseStyle As VisualStyle
            Get
                Return m_visualStyleBaseStyle
            End Get
            Set(value As VisualStyle)
                m_visualStyleBaseStyle = value
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return m_borderColor
            End Get
            Set(value As Color)
                m_borderColor = value
            End Set
        End Property

        Public Property DisabledForeColor As Color
            Get
                Return m_disabledForeColor
            End Get
            Set(value As Color)
                m_disabledForeColor = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub
    End Class

End Namespace
