Imports ElnetoInterfaceEngine

Namespace ElnetoShared

    ''' <summary>A module the engine has loaded, and whether it is enabled.</summary>
    Public Class CModuleRecord

        ''' <summary>
        ''' The module is held through IModuleAPI, so callers reach it only through that interface's
        ''' members. It is Nothing until ModuleInstance is set.
        ''' </summary>
        Private m_moduleInstance As IModuleAPI
        ''' <summary>
        ''' Defaults to False, so a new record counts as disabled until Enabled is set.
        ''' </summary>
        Private m_enabled As Boolean

        Public Property ModuleInstance() As IModuleAPI
            Get
                Return m_moduleInstance
            End Get
            Set(ByVal value As IModuleAPI)
                m_moduleInstance = value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
            End Set
        End Property

    End Class

End Namespace
