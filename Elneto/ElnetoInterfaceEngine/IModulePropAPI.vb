Namespace ElnetoInterfaceEngine

    ''' <summary>
    ''' A module's settings panel, a UserControl in "&lt;Module&gt;Prop.dll" created as
    ''' "&lt;Module&gt;Prop.UC1". The main window hosts it and calls it through these members.
    ''' </summary>
    Public Interface IModulePropAPI

        ''' <summary>The host window; the panel calls its OnStatusChange when edited.</summary>
        Sub SetHost(ByVal host As Object)
        Property Enabled() As Boolean
        ReadOnly Property Dirty() As Boolean
        Sub LoadValues()
        Sub Apply()
        Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String

    End Interface

End Namespace
