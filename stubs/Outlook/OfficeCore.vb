' Stand-in for the Office shared library (Microsoft.Office.Core): the ribbon interfaces, the
' COMAddIn objects and the CommandBars (bars, buttons, popups) of the Outlook stand-in's windows.
Imports System.Collections.Generic

Namespace Microsoft.Office.Core

    Public Enum MsoButtonState
        msoButtonUp = 0
        msoButtonDown = -1
        msoButtonMixed = 2
    End Enum

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoControlType
        msoControlCustom = 0
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    ''' <summary>Implemented by an add-in that gives Office its ribbon XML.</summary>
    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    ''' <summary>The ribbon control handed to an add-in's callbacks.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
        ReadOnly Property Context As Object
    End Interface

    ''' <summary>The ribbon handed to an add-in's onLoad callback.</summary>
    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ControlID As String)
    End Interface

    ''' <summary>One add-in as the host lists it; Object is what the add-in offers to others.</summary>
    Public Class COMAddIn
        Public Property Description As String
        Public Property ProgId As String
        Public Property Guid As String
        Public Property Connect As Boolean
        Public Property [Object] As Object
    End Class

    Public Class COMAddIns
        Inherits Microsoft.Office.Interop.Outlook.OutlookCollection(Of COMAddIn)

        Public Sub New()
            MyBase.New(Function(a) a.ProgId, "add-in")
        End Sub

        Friend Sub Add(addIn As COMAddIn)
            m_list.Add(addIn)
        End Sub
    End Class

    ''' <summary>The command bars of one window (an Explorer or an Inspector).</summary>
    Public Class CommandBars
        Inherits Microsoft.Office.Interop.Outlook.OutlookCollection(Of CommandBar)

        Public Sub New(parent As Object)
            MyBase.New(Function(b) b.Name, "command bar")
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As Object

        Public ReadOnly Property ActiveMenuBar As CommandBar
            Get
                For Each bar As CommandBar In m_list
                    If bar.Name = "Menu Bar" Then Return bar
                Next
                Return Nothing
            End Get
        End Property

        Public Function Add(Name As String) As CommandBar
            Dim bar As New CommandBar(Name, Me.Parent)
            bar.m_owner = Me
            m_list.Add(bar)
            Return bar
        End Function

        Friend Sub Remove(bar As CommandBar)
            m_list.Remove(bar)
        End Sub
    End Class

    Public Class CommandBar
        Friend m_owner As CommandBars

        Public Sub New(name As String, parent As Object)
            Me.Name = name
            Me.Parent = parent
            Me.Controls = New CommandBarControls(Me)
            Me.Visible = True
            Me.Enabled = True
        End Sub

        Public Property Name As String
        ''' <summary>The window for a bar of a window; the popup control for the bar of a popup.</summary>
        Public ReadOnly Property Parent As Object
        Public ReadOnly Property Controls As CommandBarControls
        Public Property Visible As Boolean
        Public Property Enabled As Boolean

        ''' <summary>The first control of this bar (and of its popups) with the given type, id and tag.</summary>
        Public Function FindControl(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Tag As Object = Nothing, Optional Visible As Object = Nothing, Optional Recursive As Object = Nothing) As CommandBarControl
            For Each control As CommandBarControl In Controls.All
                If (Type Is Nothing OrElse control.Type = CType(CInt(Type), MsoControlType)) AndAlso
                   (Id Is Nothing OrElse control.Id = CInt(Id)) AndAlso
                   (Tag Is Nothing OrElse control.Tag = CStr(Tag)) Then
                    Return control
                End If
                Dim popup = TryCast(control, CommandBarPopup)
                If popup IsNot Nothing Then
                    Dim found = popup.CommandBar.FindControl(Type, Id, Tag, Visible, Recursive)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        Public Sub Delete()
            If m_owner IsNot Nothing Then m_owner.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Inherits Microsoft.Office.Interop.Outlook.OutlookCollection(Of CommandBarControl)

        Public Sub New(parent As CommandBar)
            MyBase.New(Function(c) c.Caption, "control")
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As CommandBar

        ''' <summary>A new button (or popup, for msoControlPopup) at the end, or before the 1-based Before.</summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl
            If Type IsNot Nothing AndAlso CInt(Type) = MsoControlType.msoControlPopup Then
                control = New CommandBarPopup()
            Else
                control = New CommandBarButton()
            End If
            If Id IsNot Nothing Then control.Id = CInt(Id)
            If Parameter IsNot Nothing Then control.Parameter = CStr(Parameter)
            If Before Is Nothing OrElse CInt(Before) > m_list.Count Then
                Insert(control, m_list.Count)
            Else
                Insert(control, CInt(Before) - 1)
            End If
            Return control
        End Function

        Friend Sub Insert(control As CommandBarControl, position As Integer)
            control.m_parent = Parent
            m_list.Insert(position, control)
        End Sub

        Friend Sub Remove(control As CommandBarControl)
            m_list.Remove(control)
        End Sub
    End Class

    Public MustInherit Class CommandBarControl
        Friend m_parent As CommandBar
        Private m_tooltipText As String

        Protected Sub New()
            Caption = ""
            Tag = ""
            Parameter = ""
            Visible = True
            Enabled = True
        End Sub

        Public Property Id As Integer = 1
        Public Property Caption As String
        ''' <summary>The caption without its accelerator mark unless set on its own.</summary>
        Public Property TooltipText As String
            Get
                If m_tooltipText Is Nothing Then Return Replace(Caption, "&", "")
                Return m_tooltipText
            End Get
            Set(value As String)
                m_tooltipText = value
            End Set
        End Property
        Public Property Tag As String
        Public Property Parameter As String
        Public Property BuiltIn As Boolean
        Public Property Visible As Boolean
        Public Property Enabled As Boolean
        Public Property BeginGroup As Boolean
        Public MustOverride ReadOnly Property Type As MsoControlType

        ''' <summary>The command bar that holds this control.</summary>
        Public ReadOnly Property Parent As CommandBar
            Get
                Return m_parent
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                If m_parent Is Nothing Then Return 0
                Return m_parent.Controls.All.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Delete()
            If m_parent IsNot Nothing Then m_parent.Controls.Remove(Me)
            m_parent = Nothing
        End Sub

        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ''' <summary>What the host does for a built-in button when no handler cancels it.</summary>
        Friend DefaultAction As Action

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlButton
            End Get
        End Property

        Public Property Style As MsoButtonStyle
        Public Property State As MsoButtonState
        Public Property FaceId As Integer
        Public Property ShortcutText As String
        Public Property Picture As stdole.IPictureDisp
        Public Property Mask As stdole.IPictureDisp

        ''' <summary>The image last pasted from the clipboard as the button's face.</summary>
        Public ReadOnly Property Face As System.Drawing.Image

        ''' <summary>
        ''' Office puts the clipboard contents on the button's face and has no Face property; this
        ''' stub only keeps the clipboard image in Face.
        ''' </summary>
        Public Sub PasteFace()
            _Face = System.Windows.Forms.Clipboard.GetImage()
        End Sub

        ''' <summary>Raises Click, then runs the built-in action unless a handler cancelled it.</summary>
        Public Overrides Sub Execute()
            Dim cancelDefault As Boolean = False
            RaiseEvent Click(Me, cancelDefault)
            If Not cancelDefault AndAlso DefaultAction IsNot Nothing Then DefaultAction()
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Public Sub New()
            CommandBar = New CommandBar("", Me)
        End Sub

        Public Overrides ReadOnly Property Type As MsoControlType
            Get
                Return MsoControlType.msoControlPopup
            End Get
        End Property

        Public ReadOnly Property CommandBar As CommandBar

        Public ReadOnly Property Controls As CommandBarControls
            Get
                Return CommandBar.Controls
            End Get
        End Property
    End Class

End Namespace
