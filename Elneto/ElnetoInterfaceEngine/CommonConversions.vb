Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' Connect imports this class, but it declares no shared members to use.
    ''' </summary>
    Public Class CommonConversions
    End Class

End Namespace
