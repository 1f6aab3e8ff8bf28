Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>
''' Imports Chrome's bookmarks, which Chrome keeps as JSON in the Bookmarks file of its Default
''' profile. Under "roots" the file holds "bookmark_bar", "other" and "synced"; each node has a
''' "type" ("folder", with "children", or "url"), a "name" and, for a link, a "url". The folders and
''' links are rebuilt, nested as in the file, under a new import folder in a free grid cell.
''' </summary>
Public Class clsImportChrome
    Implements IDisposable

    ''' <summary>Launches us into importing bookmarks from Chrome.</summary>
    Public Sub BeginImport()

        Dim intRow As Integer
        Dim intColumn As Integer

        ' Nothing is made when Chrome has left no bookmarks file.
        If Not File.Exists(ChromePath()) Then Exit Sub

        frmMain.NextAvailableCell(intRow, intColumn)

        If intRow > -1 And intColumn > -1 Then
            Dim pfPrime As New clsPrimeFolder
            pfPrime.FolderType = clsPrimeFolder.FolderTypes.User
            pfPrime.FolderName = $"Imported Bookmarks ({Date.Now})"
            pfPrime.Column = intColumn
            pfPrime.Row = intRow
            clsPrimeFolderManager.Instance.AddFolder(pfPrime, intRow, intColumn)

            Dim intFolder As Integer = Me.AddItem(0, "Imported Bookmarks (" & Date.Now & ")", Nothing, pfPrime.FolderId)

            Dim joRoots As JObject = JObject.Parse(File.ReadAllText(ChromePath()))("roots")
            For Each strRoot As String In New String() {"bookmark_bar", "other", "synced"}
                If joRoots(strRoot) IsNot Nothing Then Me.ReadNode(joRoots(strRoot), intFolder)
            Next

            frmMain.LoadPrime(intRow, intColumn)
        Else
            MessageBox.Show("Please clear a grid cell to make room for imported bookmarks.", "Error")    '*** Please do not localize this string!
        End If

    End Sub

    ''' <summary>
    ''' Always this fixed location under LocalApplicationData; no other profile is searched.
    ''' </summary>
    Private Function ChromePath() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Google\Chrome\User Data\Default\Bookmarks"
    End Function

    ''' <summary>
    ''' Adds a folder node under intParent and then its children inside it, or adds a link node;
    ''' nodes of any other type are skipped.
    ''' </summary>
    Private Sub ReadNode(ByVal jtNode As JToken, ByVal intParent As Integer)
        If CStr(jtNode("type")) = "folder" Then
            Dim intID As Integer = Me.AddItem(intParent, CStr(jtNode("name")), Nothing)
            If jtNode("children") IsNot Nothing Then
                For Each jtChild As JToken In jtNode("children")
                    Me.ReadNode(jtChild, intID)
                Next
            End If
        ElseIf CStr(jtNode("type")) = "url" Then
            Me.AddItem(intParent, CStr(jtNode("name")), CStr(jtNode("url")))
        End If
    End Sub

    ''' <summary>
    ''' Stores a link when a URL is given and a folder otherwise, and returns its id. Parent 0 with a
    ''' prime id marks the top-level import folder; nested items keep prime id 0.
    ''' </summary>
    Private Function AddItem(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, Optional ByVal intPrimeId As Integer = 0) As Integer
        Dim bmItem As New clsBookmark
        bmItem.Type = If(strURL Is Nothing, clsBookmark.BookmarkTypes.Folder, clsBookmark.BookmarkTypes.Bookmark)
        bmItem.ParentId = intParent
        bmItem.Title = strTitle
        bmItem.Url = strURL
        bmItem.PrimeFolderId = intPrimeId
        clsBookmarkManager.Instance.AddBookmark(bmItem, False)

        Return bmItem.Id
    End Function

    ''' <summary>
    ''' The file is read whole during the import, so nothing stays open to release.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
