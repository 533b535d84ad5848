Namespace ElnetoShared

    ''' <summary>A mapped Outlook folder: its entry id, its store's id and its path.</summary>
    Public Class CFolder

        ''' <summary>
        ''' Each field starts as the empty string, so a new CFolder reads "" rather than Nothing
        ''' until a value is set.
        ''' </summary>
        Private m_entryId As String = ""
        Private m_storeId As String = ""
        Private m_name As String = ""

        ''' <summary>
        ''' All three setters store the value exactly as given, with no trimming or validation and
        ''' no change to the other fields, so Nothing can be stored too.
        ''' </summary>
        Public Property EntryId() As String
            Get
                Return m_entryId
            End Get
            Set(ByVal value As String)
                m_entryId = value
            End Set
        End Property

        Public Property StoreId() As String
            Get
                Return m_storeId
            End Get
            Set(ByVal value As String)
                m_storeId = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

    End Class

End Namespace
