Namespace ElnetoShared

    ''' <summary>
    ''' The files of one folder that match a mask (such as "*.dll"), in name order. FolderName
    ''' ends in the separator, so FolderName &amp; FileName(i) is a full path.
    ''' </summary>
    Public Class CFileList

        Private m_folderName As String = ""
        Private m_fileNameMask As String = "*.*"
        Private m_fileNames As List(Of String)

        Public Property FolderName() As String
            Get
                Return m_folderName
            End Get
            Set(ByVal value As String)
                If value <> "" AndAlso Not (value.EndsWith(Path.DirectorySeparatorChar) OrElse value.EndsWith("\") OrElse value.EndsWith("/")) Then
                    value &= Path.DirectorySeparatorChar
                End If
                m_folderName = value
                m_fileNames = Nothing
            End Set
        End Property

        Public Property FileNameMask() As String
            Get
                Return m_fileNameMask
            End Get
            Set(ByVal value As String)
                m_fileNameMask = value
                m_fileNames = Nothing
            End Set
        End Property

        Public ReadOnly Property FileCount() As Integer
            Get
                Return Files.Count
            End Get
        End Property

        ''' <summary>The name (without folder) of the file at the 0-based index.</summary>
        Public ReadOnly Property FileName(ByVal index As Integer) As String
            Get
                Return Files(index)
            End Get
        End Property

        ' The list is read when first asked for after the folder or mask changes.
        Private Function Files() As List(Of String)
            If m_fileNames Is Nothing Then
                m_fileNames = New List(Of String)
                If m_folderName <> "" AndAlso Directory.Exists(m_folderName) Then
                    For Each fullName As String In Directory.GetFiles(m_folderName, m_fileNameMask)
                        m_fileNames.Add(Path.GetFileName(fullName))
                    Next
                    m_fileNames.Sort(StringComparer.OrdinalIgnoreCase)
                End If
            End If
            Return m_fileNames
        End Function

    End Class

End Namespace
