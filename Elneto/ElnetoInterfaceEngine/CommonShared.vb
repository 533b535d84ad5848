Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' Has no members, so importing it, as Connect does, adds no names.
    ''' </summary>
    Public Class CommonShared
    End Class

End Namespace
