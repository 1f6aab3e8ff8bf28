Imports System.Data.SQLite

<Serializable()>
Public Class clsBookmark
    'Enums
    Enum BookmarkTypes
        ''' <summary>
        ''' Undefined is the starting value of m_enumType; the Type setter ignores it, so once a
        ''' real type is set the record cannot go back to Undefined.
        ''' </summary>
        Undefined = -1
        Bookmark = 1
        Folder = 2

    End Enum

    'Class Vars
    Private m_strFavURL As String = Nothing
    Private m_icoFavIcon As Image = Nothing
    ''' <summary>
    ''' -1 marks a record that has never been saved; Save then inserts instead of updating.
    ''' </summary>
    Private m_intId As Integer = -1
    Private m_intParentId As Integer = 0
    ''' <summary>
    ''' -1 means no tag; Save and GetAsXml leave out the tag column or attribute while it is
    ''' negative.
    ''' </summary>
    Private m_intTagId As Integer = -1
    Private m_strTitle As String = Nothing
    Private m_enumType As BookmarkTypes = BookmarkTypes.Undefined
    Private m_strUrl As String = Nothing
    Private m_intPrimeId As Integer = 0
    ''' <summary>
    ''' Every property setter raises this flag, but only when the value really changes; Load writes
    ''' the fields directly, so a freshly loaded bookmark is not dirty.
    ''' </summary>
    Private m_bDirty As Boolean = False
    Private m_bLocked As Boolean = False
    ''' <summary>
    ''' 0 counts as "no order": Save writes UserOrder and GetAsXml writes sortorder only for values
    ''' above 0.
    ''' </summary>
    Private m_intSortOrder As Integer = 0

    'Properties
    Public Property FavURL As String
        Get
            Return m_strFavURL
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and "" as equal, so changing Nothing to "" leaves the
            ' record clean; the other string setters behave the same way.
            If m_strFavURL <> value Then
                m_strFavURL = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property Icon As Drawing.Image
        Get
            Return m_icoFavIcon
        End Get
        Set(ByVal value As Drawing.Image)
            ' True when exactly one of the new and old images is Nothing, which is always a change
            ' and needs no Equals call.
            Dim bFlip = (IsNothing(value) Xor IsNothing(m_icoFavIcon))

            If bFlip Then
                m_icoFavIcon = value
                m_bDirty = True
            ElseIf IsNothing(value) And IsNothing(m_icoFavIcon) Then
                'both values are null; exit
            Else
                'compare values
                If Not value.Equals(m_icoFavIcon) Then
                    m_icoFavIcon = value
                    m_bDirty = True
                End If
            End If
        End Set
    End Property

    Public Property Id As Integer
        Get
            Return m_intId
        End Get
        Set(ByVal value As Integer)
            If m_intId <> value Then
                m_intId = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property ParentId As Integer
        Get
            Return m_intParentId
        End Get
        Set(ByVal value As Integer)
            If m_intParentId <> value Then
                m_intParentId = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property TagId As Integer
        Get
            Return m_intTagId
        End Get
        Set(ByVal value As Integer)
            If m_intTagId <> value Then
                m_intTagId = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property Title As String
        Get
            Return m_strTitle
        End Get
        Set(ByVal value As String)
            If m_strTitle <> value Then
                m_strTitle = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property Type As BookmarkTypes
        Get
            Return m_enumType
        End Get
        Set(ByVal value As BookmarkTypes)
            If value <> BookmarkTypes.Undefined Then
                If m_enumType <> value Then
                    m_enumType = value
                    m_bDirty = True
                End If
            End If
        End Set
    End Property

    Public Property Url As String
        Get
            Return m_strUrl
        End Get
        Set(ByVal value As String)
            If m_strUrl <> value Then
                m_strUrl = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property PrimeFolderId As Integer
        Get
            Return m_intPrimeId
        End Get
        Set(ByVal value As Integer)
            If m_intPrimeId <> value Then
                m_intPrimeId = value
                m_bDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Save silently does nothing unless this is True, so a bookmark needs a non-empty title and a
    ''' defined type before it can be stored.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            If System.String.IsNullOrEmpty(Title) Or Type = BookmarkTypes.Undefined Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property Dirty() As Boolean
        Get
            Return m_bDirty
        End Get
    End Property

    Public Property Locked As Boolean
        Get
            Return m_bLocked
        End Get
        Set(ByVal value As Boolean)
            If m_bLocked <> value Then
                m_bLocked = value
                m_bDirty = True
            End If
        End Set
    End Property

    Public Property SortOrder As Integer
        Get
            Return m_intSortOrder
        End Get
        Set(ByVal value As Integer)
            If m_intSortOrder <> value Then
                m_intSortOrder = value
                m_bDirty = True
            End If
        End Set
    End Property

    'CTOR
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Writes the field directly, so Dirty is unchanged; Save inserts only if the record is already
    ''' dirty or bForceInsert is passed.
    ''' </summary>
    Public Sub ResetId()
        'this can be used to copy a bookmark and allow for a new bookmark save (in case of Save As/Copy functionality)
        m_intId = -1
    End Sub

    ''' <summary>
    ''' Copies everything but Id, leaving it at -1 so Save inserts a new row; because the setters
    ''' run against default fields, any non-default value (a title, say) marks the copy dirty.
    ''' </summary>
    Public Sub New(ByVal _Bookmark As clsBookmark)
        Me.FavURL = _Bookmark.FavURL
        Me.Icon = _Bookmark.Icon
        Me.ParentId = _Bookmark.ParentId
        Me.PrimeFolderId = _Bookmark.PrimeFolderId
        Me.TagId = _Bookmark.TagId
        Me.Title = _Bookmark.Title
        Me.Type = _Bookmark.Type
        Me.Url = _Bookmark.Url
        ' Set through the field, so a copied lock flag alone does not mark the copy dirty.
        m_bLocked = _Bookmark.Locked
        Me.SortOrder = _Bookmark.SortOrder
    End Sub

    ''' <summary>
    ''' Overwrites this object with another's values, Id included; unlike the copy constructor, the
    ''' result keeps the source's row identity and would update that row on Save.
    ''' </summary>
    Public Sub Clone(ByVal _Bookmark As clsBookmark)
        Me.FavURL = _Bookmark.FavURL
        Me.Icon = _Bookmark.Icon
        Me.ParentId = _Bookmark.ParentId
        Me.PrimeFolderId = _Bookmark.PrimeFolderId
        Me.TagId = _Bookmark.TagId
        Me.Title = _Bookmark.Title
        Me.Type = _Bookmark.Type
        Me.Url = _Bookmark.Url
        m_intId = _Bookmark.Id
        m_bLocked = _Bookmark.Locked
        Me.SortOrder = _Bookmark.SortOrder
    End Sub

    'Methods
    Public Sub Load(ByVal _id As Integer)
        ' Negative ids are rejected before any database work; -1 is the "unsaved" marker.
        If _id < 0 Then
            Throw New System.Data.DataException("Invalid Bookmark Id Requested. (Requested Bookmark Id < 0.)")
        End If

        Dim _ssSQL As String = "SELECT * FROM Bookmarks WHERE ID = @id;"
        Dim _scConn As New SQLiteConnection(ConnString)
        Dim _scCmd As New SQLiteCommand(_ssSQL, _scConn)
        _scCmd.Parameters.AddWithValue("@id", _id)

        _scConn.Open()

        Dim _sdrReader As SQLiteDataReader = _scCmd.ExecuteReader

        If _sdrReader.Read Then
            ' Nullable columns are skipped when NULL, so those fields keep whatever value they
            ' already had.
            If (_sdrReader.Item("FavURL") Is DBNull.Value) = False Then
                m_strFavURL = _sdrReader.Item("FavURL").ToString()
            End If
            m_intId = Integer.Parse(_sdrReader.Item("Id"))
            m_intParentId = Integer.Parse(_sdrReader.Item("ParentID"))
            If (_sdrReader.Item("TagID") Is DBNull.Value) = False Then
                m_intTagId = Integer.Parse(_sdrReader.Item("TagID"))
            End If
            If (_sdrReader.Item("Locked") Is DBNull.Value) = False Then
                ' Only the value 1 means locked; any other non-null value unlocks.
                If _sdrReader.Item("Locked") = 1 Then
                    m_bLocked = True
                Else
                    m_bLocked = False
                End If
            End If
            If (_sdrReader.Item("UserOrder") Is DBNull.Value) = False Then
                m_intSortOrder = Integer.Parse(_sdrReader.Item("UserOrder"))
            End If
            m_strTitle = _sdrReader.Item("Title").ToString()
            m_strUrl = _sdrReader.Item("URL").ToString()
            m_intPrimeId = Integer.Parse(_sdrReader.Item("PrimeId"))
            m_enumType = Integer.Parse(_sdrReader.Item("Type"))

            If (_sdrReader.Item("FavIcon") Is DBNull.Value) = False Then
                ' Called with a Nothing buffer, GetBytes returns the blob's length without copying
                ' any data.
                Dim _lngBufferPtr As Long = _sdrReader.GetBytes(_sdrReader.GetOrdinal("FavIcon"), 0, Nothing, 0, 0)

                If _lngBufferPtr > 0 Then
                    Dim _arData(_lngBufferPtr - 1) As Byte
                    Dim _ms As System.IO.MemoryStream = New System.IO.MemoryStream

                    _sdrReader.GetBytes(_sdrReader.GetOrdinal("FavIcon"), 0, _arData, 0, _arData.Length)
                    _ms.Write(_arData, 0, _arData.Length)
                    _ms.Position = 0
                    ' The stream is decoded with validation on; the image is stored as returned.
                    m_icoFavIcon = Image.FromStream(_ms, True)
                End If
            End If
        Else
            _scConn.Close()
            Throw New System.Data.DataException("Invalid Bookmark Id Requested. (Bookmard Id Not Found.)")
        End If

        _scConn.Close()
    End Sub

    Public Sub Save(Optional ByVal bForceInsert As Boolean = False)
        If Not Me.Valid Then Exit Sub
        ' An unchanged record is written only when an insert is forced.
        If Not Me.Dirty And Not bForceInsert Then Exit Sub

        Dim _scConn As New SQLiteConnection(ConnString)
        Dim _scCmd As New SQLiteCommand(_scConn)

        _scConn.Open()

        Dim _ssSQL As String
        Dim _scpIcon As SQLiteParameter = Nothing

        ' Maps each column name to the SQL text for its value: a parameter name for strings and
        ' the icon, or a literal number for integer fields. Both the INSERT and UPDATE builders
        ' read from it.
        Dim _dctSaveAry As Dictionary(Of String, String) = New Dictionary(Of String, String)
        _dctSaveAry.Add("Title", "@title")
        _scCmd.Parameters.AddWithValue("@title", Me.Title)
        _dctSaveAry.Add("Type", CType(m_enumType, Integer).ToString)
        _dctSaveAry.Add("PrimeId", Me.PrimeFolderId.ToString)
        _dctSaveAry.Add("ParentId", Me.ParentId.ToString)
        _dctSaveAry.Add("ID", Me.Id.ToString)
        If Locked = True Then
            _dctSaveAry.Add("Locked", 1)
        Else
            _dctSaveAry.Add("Locked", 0)
        End If

        ' Optional columns are added only when set, so on an UPDATE an empty Url, a TagId of -1, a
        ' SortOrder of 0, an empty FavURL or a missing icon leave the stored column as it was.
        If Not String.IsNullOrEmpty(Me.Url) Then
            _dctSaveAry.Add("Url", "@url")
            _scCmd.Parameters.AddWithValue("@url", Me.Url)
        End If
        If Me.TagId > -1 Then _dctSaveAry.Add("TagID", Me.TagId.ToString)
        If Me.SortOrder > 0 Then _dctSaveAry.Add("UserOrder", Me.SortOrder.ToString)
        If Not String.IsNullOrEmpty(Me.FavURL) Then
            _dctSaveAry.Add("FavURL", "@favurl")
            _scCmd.Parameters.AddWithValue("@favurl", Me.FavURL)
        End If
        If Me.Icon IsNot Nothing Then
            Dim _ms As New System.IO.MemoryStream
            ' The image is saved in its own RawFormat, so the blob keeps the format the image was
            ' loaded or created in; a format with no encoder (an .ico, an image built in memory) is
            ' saved as PNG.
            Icon.Save(_ms, If(Imaging.ImageCodecInfo.GetImageEncoders().Any(Function(c) c.FormatID = Icon.RawFormat.Guid), Icon.RawFormat, Imaging.ImageFormat.Png))
            _scpIcon = New SQLiteParameter("@icon")
            _scpIcon.Value = _ms.ToArray
            _dctSaveAry.Add("FavIcon", "@icon")
            _scCmd.Parameters.Add(_scpIcon)
        End If

        ' With bForceInsert on an already saved record, a new row is inserted but m_intId keeps
        ' the old id, because the id refresh below runs only when Id is -1.
        If Me.Id = -1 Or bForceInsert = True Then
            Dim _lsKeys As String = ""
            Dim _lsVals As String = ""
            Dim _lsField As String

            For Each _lsField In _dctSaveAry.Keys
                ' The ID entry is left out of the INSERT column list, so the new row gets no
                ' explicit ID from this code.
                If _lsField = "ID" Then Continue For
                If Not String.IsNullOrEmpty(_lsKeys) Then
                    _lsKeys &= ","
                    _lsVals &= ","
                End If
                _lsKeys &= _lsField
                _lsVals &= _dctSaveAry.Item(_lsField)
            Next

            ' Example: Title "News", type Folder, prime 0, parent 0, unlocked gives INSERT INTO
            ' Bookmarks (Title,Type,PrimeId,ParentId,Locked) VALUES (@title,2,0,0,0);
            _ssSQL = String.Format("INSERT INTO Bookmarks ({0}) VALUES ({1});", _lsKeys, _lsVals)
        Else
            _ssSQL = "UPDATE BOOKMARKS SET "
            Dim i As Integer = 1
            Dim _lsField As String

            For Each _lsField In _dctSaveAry.Keys
                If _lsField = "Id" Then Continue For
                If i > 1 Then
                    _ssSQL &= ", "
                End If
                _ssSQL &= String.Format("{0}={1}", _lsField, _dctSaveAry.Item(_lsField))
                i += 1
            Next

            _ssSQL &= " WHERE ID=" & Me.Id.ToString & ";"
        End If

        _scCmd.CommandText = _ssSQL
        Try
            _scCmd.ExecuteNonQuery()

            ' Runs on the connection that made the insert, before it is closed, and only for a first
            ' insert, so the object then carries the id it is stored under.
            If Me.Id = -1 Then m_intId = GetNewID(_scConn)
        Finally
            _scConn.Close()
        End Try
    End Sub

    Public Function GetAsXml() As String
        Dim _ssXml As String
        ' Title, Url and FavURL go through HTMLEncode before being placed inside quoted
        ' attributes; the numeric attributes are written as they are.
        Dim _ssAtt As String = "<bookmark id=""{0}"" title=""{1}"" type=""{2}"" primeid=""{3}"""

        _ssXml = String.Format(_ssAtt, Me.Id.ToString, Me.Title.HTMLEncode, CInt(Me.Type).ToString, Me.PrimeFolderId.ToString)

        If Not String.IsNullOrEmpty(Me.Url) Then _ssXml &= String.Format(" url=""{0}""", Me.Url.HTMLEncode)
        ' An Integer's ToString is never empty, so parentid is always written, even when it is 0.
        If Not String.IsNullOrEmpty(Me.ParentId.ToString) Then _ssXml &= String.Format(" parentid=""{0}""", Me.ParentId.ToString)
        If Me.TagId > -1 Then _ssXml &= String.Format(" tagid=""{0}""", Me.TagId.ToString)
        If Me.SortOrder > 0 Then _ssXml &= String.Format(" sortorder=""{0}""", Me.SortOrder.ToString)

        If Me.Locked = True Then
            _ssXml &= " locked=""1"""
        Else
            _ssXml &= " locked=""0"""
        End If

        If Not String.IsNullOrEmpty(Me.FavURL) Then _ssXml &= String.Format(" favurl=""{0}""", Me.FavURL.HTMLEncode)
        If Not (IsNothing(Me.Icon)) Then _ssXml &= String.Format(" favicon=""{0}""", Me.Icon.ToString)

        _ssXml &= ">"
        ' The element never has child content; it is opened and closed right away.
        _ssXml &= "</bookmark>"

        Return _ssXml
    End Function

    ''' <summary>
    ''' Title and Url use String.Compare, which compares using the current culture and puts a
    ''' missing value (a folder's Url) first; SortOrder compares numerically, so an order of 2 sorts
    ''' before 10.
    ''' </summary>
    Public Function CompareTo(ByVal p2 As clsBookmark, ByVal comparisonMethod As BookmarkComparer.ComparisonType) As Integer
        Select Case comparisonMethod
            Case BookmarkComparer.ComparisonType.SortOrder
                Return Me.SortOrder.CompareTo(p2.SortOrder)
            Case BookmarkComparer.ComparisonType.Title
                Return String.Compare(Me.Title, p2.Title)
            Case BookmarkComparer.ComparisonType.Url
                Return String.Compare(Me.Url, p2.Url)
        End Select
    End Function
End Class

''' <summary>
''' Lets a List(Of clsBookmark).Sort order bookmarks by the field chosen in ComparisonMethod,
''' passing the choice on to clsBookmark.CompareTo.
''' </summary>
Public Class BookmarkComparer
    Implements IComparer(Of clsBookmark)

    Public Enum ComparisonType
        SortOrder = 0
        Title = 1
        Url = 2
    End Enum

    Sub New()
    End Sub

    ''' <summary>
    ''' Sorting uses SortOrder unless ComparisonMethod is changed before the sort.
    ''' </summary>
    Private _comparisonType As ComparisonType = ComparisonType.SortOrder

    Public Property ComparisonMethod() As ComparisonType
        Get
            Return Me._comparisonType
        End Get
        Set(ByVal value As ComparisonType)
            Me._comparisonType = value
        End Set
    End Property

    Function Compare(ByVal x As clsBookmark, ByVal y As clsBookmark) As Integer _
        Implements System.Collections.Generic.IComparer(Of CalsaVel.clsBookmark).Compare

        Return x.CompareTo(y, Me._comparisonType)
    End Function
End Class
