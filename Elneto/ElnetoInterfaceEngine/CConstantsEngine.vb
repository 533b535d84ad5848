Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' Declares no members, so it holds nothing beyond the type name.
    ''' </summary>
    Public Class CConstantsEngine
    End Class

End Namespace
