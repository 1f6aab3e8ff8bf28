Imports System.Data.SQLite

''' <summary>
''' Single shared manager for the Bookmarks table. Rows are found by SQL here and then read and
''' written through clsBookmark's own Load and Save, so every caller gets full bookmark objects.
''' Nested items are reached through ParentId; only top-level items carry their prime folder id.
''' </summary>
Public Class clsBookmarkManager
    Private Shared FInstance As clsBookmarkManager = Nothing

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As clsBookmarkManager
        Get
            If FInstance Is Nothing Then
                FInstance = New clsBookmarkManager()
            End If
            Return FInstance
        End Get
    End Property

    ''' <summary>
    ''' Stores the bookmark through its own Save, which inserts a new row when the Id is -1 and
    ''' then sets the Id the row was stored under.
    ''' </summary>
    Public Sub AddBookmark(ByVal _bookmark As clsBookmark, ByVal bForceInsert As Boolean)
        _bookmark.Save(bForceInsert)
    End Sub

    ''' <summary>
    ''' Removes the bookmark and, for a folder, everything it holds. An unsaved bookmark (Id -1)
    ''' has no row, so nothing is removed.
    ''' </summary>
    Public Sub DeleteBookmark(ByVal _bookmark As clsBookmark)
        If _bookmark.Id < 0 Then Exit Sub

        For Each child As clsBookmark In GetChildBookmarks(_bookmark.Id)
            DeleteBookmark(child)
        Next

        Using Conn As New SQLiteConnection(ConnString)
            Dim objCmd As New SQLiteCommand("DELETE FROM Bookmarks WHERE ID = @id;", Conn)
            objCmd.Parameters.AddWithValue("@id", _bookmark.Id)
            Conn.Open()
            objCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing when no bookmark is stored under the id.
    ''' </summary>
    Public Function GetBookmark(ByVal _id As Integer) As clsBookmark
        Return LoadBookmarks("SELECT ID FROM Bookmarks WHERE ID = @value;", _id).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The top-level items of a prime folder.
    ''' </summary>
    Public Function GetPrimeBookmarks(ByVal _primeId As Integer) As List(Of clsBookmark)
        Return LoadBookmarks("SELECT ID FROM Bookmarks WHERE PrimeId = @value;", _primeId)
    End Function

    ''' <summary>
    ''' The items directly under a folder bookmark.
    ''' </summary>
    Public Function GetChildBookmarks(ByVal _parentId As Integer) As List(Of clsBookmark)
        Return LoadBookmarks("SELECT ID FROM Bookmarks WHERE ParentID = @value;", _parentId)
    End Function

    ''' <summary>
    ''' The prime folder's item with that URL, or Nothing when the folder has none.
    ''' </summary>
    Public Function GetBookmarkByUrl(ByVal _url As String, ByVal _primeId As Integer) As clsBookmark
        Dim objId As Object
        Using Conn As New SQLiteConnection(ConnString)
            Dim objCmd As New SQLiteCommand("SELECT ID FROM Bookmarks WHERE URL = @url AND PrimeId = @prime;", Conn)
            objCmd.Parameters.AddWithValue("@url", _url)
            objCmd.Parameters.AddWithValue("@prime", _primeId)
            Conn.Open()
            objId = objCmd.ExecuteScalar()
        End Using
        If objId Is Nothing Then Return Nothing
        Return GetBookmark(Integer.Parse(objId.ToString))
    End Function

    ''' <summary>
    ''' Removes everything filed in a prime folder, nested items included.
    ''' </summary>
    Public Sub DeletePrimeBookmarks(ByVal _primeId As Integer)
        For Each bookmark As clsBookmark In GetPrimeBookmarks(_primeId)
            DeleteBookmark(bookmark)
        Next
    End Sub

    ''' <summary>
    ''' Every stored bookmark as a bookmark element, in id order.
    ''' </summary>
    Public Function GetAsXml() As String
        Dim strXml As String = ""
        For Each bookmark As clsBookmark In LoadBookmarks("SELECT ID FROM Bookmarks ORDER BY ID;", 0)
            strXml &= bookmark.GetAsXml()
        Next
        Return strXml
    End Function

    ''' <summary>
    ''' Runs a query that selects ids, with @value bound to nValue where it uses one, and loads a
    ''' bookmark for each id. The query's connection is closed before the loads, each of which opens
    ''' its own.
    ''' </summary>
    Private Function LoadBookmarks(ByVal strSQL As String, ByVal nValue As Integer) As List(Of clsBookmark)
        Dim lstIds As New List(Of Integer)
        Using Conn As New SQLiteConnection(ConnString)
            Dim objCmd As New SQLiteCommand(strSQL, Conn)
            objCmd.Parameters.AddWithValue("@value", nValue)
            Conn.Open()
            Using Rs As SQLiteDataReader = objCmd.ExecuteReader()
                While Rs.Read
                    lstIds.Add(Integer.Parse(Rs(0).ToString))
                End While
            End Using
        End Using

        Dim lstBookmarks As New List(Of clsBookmark)
        For Each nId As Integer In lstIds
            Dim bookmark As New clsBookmark
            bookmark.Load(nId)
            lstBookmarks.Add(bookmark)
        Next
        Return lstBookmarks
    End Function
End Class
