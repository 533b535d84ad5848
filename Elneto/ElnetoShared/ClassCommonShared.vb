Namespace ElnetoShared

    ''' <summary>
    ''' Declares no members, fields or methods and holds no state.
    ''' </summary>
    Public Class ClassCommonShared
    End Class

End Namespace
