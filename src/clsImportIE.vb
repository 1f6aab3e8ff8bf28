Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Rebuilds Internet Explorer favourites from the user's Favorites directory: each subdirectory
''' becomes a folder and each .url shortcut becomes a link, all under a new import folder in a free
''' grid cell. The directory tree supplies the nesting through recursion in LoadFolders, so no
''' parent stack is kept.
''' </summary>
Public Class clsImportIE
    Implements IDisposable

#Region "Public ReadOnly Properties"

    ''' <summary>
    ''' Mirrors the shell's SHFILEINFO layout field for field. Sequential layout with ByValTStr
    ''' keeps the two strings as fixed inline buffers of 260 and 80 characters for marshalling.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

    ''' <summary>
    ''' Auto selects the ANSI or Unicode shell32 entry point to match the platform; psfi is passed
    ''' by reference so the call can fill it.
    ''' </summary>
    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (
        ByVal pszPath As String,
        ByVal dwFileAttributes As Integer,
        ByRef psfi As SHFILEINFO,
        ByVal cbFileInfo As Integer,
        ByVal uFlags As Integer
    ) As IntPtr

    ''' <summary>
    ''' Flag values for uFlags: one requests the icon handle, the other two choose its small or
    ''' large size.
    ''' </summary>
    Private Const SHGFI_ICON As Integer = &H100
    Private Const SHGFI_SMALLICON As Integer = &H1
    Private Const SHGFI_LARGEICON As Integer = &H0

#End Region 'Public ReadOnly Properties

    Private nIndex

#Region "Public Sub New()"

    Public Sub New()

    End Sub

#End Region 'Public Sub New()

#Region "Public Sub BeginImport()"

    ''' <summary>Launches us into importing bookmarks from Internet Explorer.</summary>
    Public Sub BeginImport()

        Dim intRow As Integer
        Dim intColumn As Integer

        ' -1 in either row or column means no grid cell is free.
        frmMain.NextAvailableCell(intRow, intColumn)

        If intRow > -1 And intColumn > -1 Then
            Dim intPrime As Integer
            Dim intFolder As Integer

            intPrime = Me.AddPrimeFolder(intRow, intColumn, $"Imported Bookmarks ({Date.Now})")
            intFolder = Me.AddFolder(0, "Imported Bookmarks (" & Date.Now & ")", intPrime)

            Me.ReadBookmarks(intFolder)

            ' The cell is reloaded only after the whole tree has been added, so the new folder
            ' appears complete.
            frmMain.LoadPrime(intRow, intColumn)

        Else
            MessageBox.Show("Please clear a grid cell to make room for imported bookmarks.", "Error")    '*** Please do not localize this string!
        End If

    End Sub

#End Region 'Public Sub BeginImport()

#Region "Private Sub ReadBookmarks(ByVal intParent As Integer)"

    ''' <summary>
    ''' Subfolders are loaded before the root's own shortcuts, so links sitting directly in
    ''' Favorites are added after every folder.
    ''' </summary>
    Private Sub ReadBookmarks(ByVal intParent As Integer)

        Dim strPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites)

        Me.LoadFolders(New DirectoryInfo(strPath), intParent)
        Me.LoadPath(strPath, intParent)

    End Sub 'ReadBookmarks

#End Region 'Private Sub ReadBookmarks(ByVal intParent As Integer)

#Region "Private Sub LoadFolders(ByVal dirInfo As DirectoryInfo)"

    ''' <summary>
    ''' Adds each subdirectory as a folder under intParent, descends into it when it has
    ''' subdirectories of its own, then adds its shortcuts. Exceptions from GetDirectories, such as
    ''' UnauthorizedAccessException on a protected directory, are not caught; they end the import
    ''' and leave whatever was already added in place.
    ''' </summary>
    Private Sub LoadFolders(ByVal dirInfo As DirectoryInfo, ByVal intParent As Integer)

        Dim intID As Integer

        For Each dir As DirectoryInfo In dirInfo.GetDirectories()
            intID = Me.AddFolder(intParent, dir.Name, 0)
            If dir.GetDirectories().Length <> 0 Then
                LoadFolders(dir, intID)
            End If 'If dir.GetDirectories().Length <> 0 Then

            Me.LoadPath(dir.FullName, intID)

        Next 'End For

    End Sub 'LoadFolders

#End Region 'End Private Sub LoadFolders(ByVal dirInfo As DirectoryInfo)

#Region "Private Sub LoadPath(ByVal strPath As String)"


    ''' <summary>
    ''' Only *.url files are read. The title is the file name without its extension ("News.url"
    ''' gives "News"). The URL and IconFile values come from the INTERNETSHORTCUT section and
    ''' default to empty.
    ''' </summary>
    Private Sub LoadPath(ByVal strPath As String, ByVal intParent As Integer)

        Dim dirInfo As DirectoryInfo = New DirectoryInfo(strPath)
        Dim fiFavorite As FileInfo
        Dim shinfo As SHFILEINFO


        shinfo = New SHFILEINFO()

        For Each fiFavorite In dirInfo.GetFiles("*.url")
            Dim ie_fav As clsIEFav

            ie_fav = New clsIEFav(fiFavorite.FullName)

            ' Using disposes each clsIEFav before the next file is opened.
            Using ie_fav

                Me.AddBookmark(intParent, Path.GetFileNameWithoutExtension(fiFavorite.Name), _
                               ie_fav.GetString("INTERNETSHORTCUT", "URL", String.Empty), _
                               ie_fav.GetString("INTERNETSHORTCUT", "IconFile", String.Empty), 0)

            End Using


        Next

    End Sub 'LoadPath

#End Region 'Private Sub LoadPath(ByVal strPath As String)


#Region "Private Function AddPrimeFolder(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strTitle As String) As Integer"

    Private Function AddPrimeFolder(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strTitle As String) As Integer

        Dim pfPrime As clsPrimeFolder
        Dim pfManager As clsPrimeFolderManager

        pfManager = clsPrimeFolderManager.Instance
        pfPrime = New clsPrimeFolder
        pfPrime.FolderType = clsPrimeFolder.FolderTypes.User
        pfPrime.FolderName = strTitle
        pfPrime.Column = intColumn
        pfPrime.Row = intRow
        pfManager.AddFolder(pfPrime, intRow, intColumn)

        Return pfPrime.FolderId

    End Function 'AddPrimeFolder() As Integer

#End Region

#Region "Private Function AddFolder(ByVal intParent As Integer, ByVal strTitle As String) As Integer"

    ''' <summary>
    ''' No return type is declared, so the Id comes back as Object and callers convert it to Integer
    ''' implicitly. Parent 0 with a prime id marks the top-level folder.
    ''' </summary>
    Private Function AddFolder(ByVal intParent As Integer, ByVal strTitle As String, Optional ByVal intPrimeId As Integer = 0)

        Dim bmFolder As clsBookmark
        Dim bmManager As clsBookmarkManager

        bmManager = clsBookmarkManager.Instance
        bmFolder = New clsBookmark
        bmFolder.Type = clsBookmark.BookmarkTypes.Folder
        bmFolder.ParentId = intParent
        bmFolder.Title = strTitle
        bmFolder.PrimeFolderId = intPrimeId
        bmManager.AddBookmark(bmFolder, False)

        Return bmFolder.Id

    End Function 'AddFolder()

#End Region

#Region "Private Function AddBookmark(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, ByVal strIConURL As String) As Integer"

    ''' <summary>
    ''' Also declared without a return type. Stores the shortcut's URL and icon path on a new link
    ''' under intParent.
    ''' </summary>
    Private Function AddBookmark(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, ByVal strIconURL As String, Optional ByVal intPrimeId As Integer = 0)

        Dim bmItem As clsBookmark
        Dim bmManager As clsBookmarkManager

        bmManager = clsBookmarkManager.Instance
        bmItem = New clsBookmark
        bmItem.Type = clsBookmark.BookmarkTypes.Bookmark
        bmItem.ParentId = intParent
        bmItem.Title = strTitle
        bmItem.Url = strURL
        bmItem.FavURL = strIconURL
        bmItem.PrimeFolderId = intPrimeId
        bmManager.AddBookmark(bmItem, False)

        Return bmItem.Id

    End Function 'AddBookmark()

#End Region

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No resources are held; Dispose only sets the flag.
        If Not Me.disposedValue Then

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
