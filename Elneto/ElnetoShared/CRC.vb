Namespace ElnetoShared

    ''' <summary>
    ''' CRC declares no members, so an instance carries no state.
    ''' </summary>
    Public Class CRC
    End Class

End Namespace
