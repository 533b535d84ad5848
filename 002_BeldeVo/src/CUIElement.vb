Imports HookLibrary
Imports System.Windows.Forms

''' <summary>
''' Holds the settings for one module UI element: the owning module API, its index, two tooltip
''' texts, a hotkey and an override flag, plus the button image file and caption. It does nothing
''' beyond storing what callers set and returning it.
''' </summary>
Public Class CUIElement
    Private m_moduleAPI As ElnetoInterfaceEngine.IModuleAPI
    Private m_elementIndex As Integer
    Private m_tooltip As String
    Private m_naturalLanguageTooltip As String
    Private m_hotkey As KeyStroke
    Private m_isOverrideButton As Boolean
    Private m_isOverrideMenu As Boolean
    Private m_tag As String

    ' legacy
    Private m_buttonFileName As String
    Private m_buttonCaption As String

    Private Sub Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Calls the initializer routine, which is empty, so every field starts at its default:
    ''' Nothing, 0 or False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets the module API field to Nothing, so this element no longer refers to the module's
    ''' interface.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        m_moduleAPI = Nothing
    End Sub
    Public Property YSModuleAPI() As ElnetoInterfaceEngine.IModuleAPI
        Get
            YSModuleAPI = m_moduleAPI
        End Get
        Set(value As ElnetoInterfaceEngine.IModuleAPI)
            m_moduleAPI = value
        End Set
    End Property

    Public Property ElementIndex() As Integer
        Get
            ElementIndex = m_elementIndex
        End Get
        Set(value As Integer)
            m_elementIndex = value
        End Set
    End Property

    Public Property Tooltip() As String
        Get
            Tooltip = m_tooltip
        End Get
        Set(value As String)
            m_tooltip = value
        End Set
    End Property

    ''' <summary>
    ''' The natural-language tooltip is stored separately from Tooltip; setting one never changes
    ''' the other.
    ''' </summary>
    Public Property NaturalLanguageTooltip() As String
        Get
            NaturalLanguageTooltip = m_naturalLanguageTooltip
        End Get
        Set(value As String)
            m_naturalLanguageTooltip = value
        End Set
    End Property

    Public Property Hotkey() As KeyStroke
        Get
            Hotkey = m_hotkey
        End Get
        Set(value As KeyStroke)
            m_hotkey = value
        End Set
    End Property

    Public Property IsOverrideButton() As Boolean
        Get
            IsOverrideButton = m_isOverrideButton
        End Get
        Set(value As Boolean)
            m_isOverrideButton = value
        End Set
    End Property

    Public Property ButtonFileName() As String
        Get
            ButtonFileName = m_buttonFileName
        End Get
        Set(value As String)
            m_buttonFileName = value
        End Set
    End Property

    Public Property ButtonCaption() As String
        Get
            ButtonCaption = m_buttonCaption
        End Get
        Set(value As String)
            m_buttonCaption = value
        End Set
    End Property
End Class
