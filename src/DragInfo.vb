Public Class DragInfo
    Enum DragSource
        Undefined = 0
        Drag1Bookmark = 1
        TreeBookmark = 2
        StagedBookmark = 3
        PrimeFolder = 4
    End Enum
    ''' <summary>
    ''' The list is created with the object, so callers can add dragged bookmarks without checking
    ''' for Nothing.
    ''' </summary>
    Public Bookmarks As New Generic.List(Of clsBookmark)
    Private m_eSource As DragSource = DragInfo.DragSource.Undefined
    ''' <summary>
    ''' The default of 0 leaves a new drag marked as not coming from a prime folder.
    ''' </summary>
    Private m_nPrimeFolderId As Integer = 0

    Public Property Source() As DragSource
        Get
            Return m_eSource
        End Get
        Set(value As DragSource)
            m_eSource = value
        End Set
    End Property
    Public Property PrimeFolderId() As Integer
        Get
            Return m_nPrimeFolderId
        End Get
        Set(value As Integer)
            m_nPrimeFolderId = value
        End Set
    End Property
    Public ReadOnly Property Prime() As Boolean
        Get
            ' Only a positive id counts, so 0 or a negative value means the drag is not tied to a
            ' prime folder.
            Return m_nPrimeFolderId > 0
        End Get
    End Property
End Class
