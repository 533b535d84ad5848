Namespace ElnetoEngineInterface

    ''' <summary>
    ''' An empty public class that declares no constants, fields or methods.
    ''' </summary>
    Public Class TutisConstants
    End Class

End Namespace
