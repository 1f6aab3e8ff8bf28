Imports System.IO

''' <summary>
''' Imports Opera's bookmark file, a line-based list of "#FOLDER" and "#URL" records with indented
''' NAME= and URL= fields, in which a "-" line closes the current folder. Records are read one at a
''' time and attached through a stack of local folder ids, under a new import folder in a free grid
''' cell.
''' </summary>
Public Class clsImportOpera
    Implements IDisposable

#Region "Public ReadOnly Properties"


#End Region 'Public ReadOnly Properties

#Region "Public Sub New()"

    Public Sub New()

    End Sub

#End Region 'Public Sub New()

#Region "Public Sub BeginImport()"

    ''' <summary>Launches us into importing bookmarks from Opera.</summary>
    Public Sub BeginImport()

        Dim intRow As Integer
        Dim intColumn As Integer

        frmMain.NextAvailableCell(intRow, intColumn)

        If intRow > -1 And intColumn > -1 Then
            Dim intPrime As Integer
            Dim intFolder As Integer

            intPrime = Me.AddPrimeFolder(intRow, intColumn, $"Imported Bookmarks ({Date.Now})")
            intFolder = Me.AddFolder(0, "Imported Bookmarks (" & Date.Now & ")", intPrime)

            Me.ReadBookmarks(intFolder)

            frmMain.LoadPrime(intRow, intColumn)
        Else
            MessageBox.Show("Please clear a grid cell to make room for imported bookmarks.", "Error")    '*** Please do not localize this string!
        End If


    End Sub

#End Region

#Region "Private Function OperaPath() As String"

    ''' <summary>
    ''' Always returns this fixed location under ApplicationData; no other profile folder is
    ''' searched.
    ''' </summary>
    Private Function OperaPath() As String

        Dim strPath As String

        strPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        strPath = strPath + "\Opera\Opera\profile\opera6.adr"

        Return strPath

    End Function 'OperaPath() As String

#End Region

#Region "Private Sub ReadBookmarks(ByVal intPrime As Integer)"

    ''' <summary>
    ''' intParent is a stack of local folder ids with intPrime at index 0. A "#FOLDER" record pushes
    ''' its new folder, and a record followed by "-" lines pops once for each after it is added.
    ''' Indexes run from 0 to 255.
    ''' </summary>
    Private Sub ReadBookmarks(ByVal intPrime As Integer)
        Dim strLine As String
        Dim swFile As StreamReader = New StreamReader(OperaPath())
        strLine = ""
        Dim strName As String = ""
        Dim strURL As String = ""
        Dim strType As String = ""
        Dim strLog As String

        Dim nIndex As Integer
        Dim intParent(255) As Integer
        Dim nEndFolder As Integer = 0

        nIndex = 0
        intParent(nIndex) = intPrime

        'Throw away everything before the first #
        Do While strLine IsNot Nothing AndAlso Not strLine.StartsWith("#")
            strLine = swFile.ReadLine
        Loop

        Do Until swFile.EndOfStream

            ' The record type comes from the header line already held in strLine. Any other "#"
            ' header leaves it empty, so that record's fields are read but nothing is added.
            strType = ""

            If strLine.StartsWith("#FOLDER") Then strType = "Folder"
            If strLine.StartsWith("#URL") Then strType = "URL"

            strName = ""
            strURL = ""
            nEndFolder = 0

            strLine = swFile.ReadLine
            ' Field lines are read up to the next "#" header or the end of the file. The test uses
            ' the untrimmed line, so a header must start in column 0, while field lines are trimmed
            ' before matching.
            Do Until strLine Is Nothing OrElse strLine.StartsWith("#")
                strLine = strLine.Trim

                If strLine.StartsWith("NAME=") Then
                    strName = strLine.Substring(5)
                ElseIf strLine.StartsWith("URL") Then
                    ' Any trimmed line beginning "URL" is taken, and Substring(4) drops the "URL="
                    ' prefix.
                    strURL = strLine.Substring(4)
                ElseIf strLine = "-" Then
                    ' Each "-" closes one folder, so folders that end together give one "-" each.
                    nEndFolder += 1
                End If
                strLine = swFile.ReadLine

            Loop

            If strType = "Folder" Then
                Dim intID As Integer
                intID = Me.AddFolder(intParent(nIndex), strName, 0)
                nIndex += 1
                intParent(nIndex) = intID
            ElseIf strType = "URL" Then
                Me.AddBookmark(intParent(nIndex), strName, strURL, "", 0)
            End If


            ' The pops come after the add, so a link whose record carries the closing "-"
            ' still lands inside the folder being closed.
            nIndex -= nEndFolder

        Loop

        swFile.Close()

    End Sub

#End Region

#Region "Private Function AddPrimeFolder(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strTitle As String) As Integer"

    ''' <summary>
    ''' Puts a user-type prime folder in the chosen grid cell and returns the FolderId it holds
    ''' after the manager adds it.
    ''' </summary>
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
    ''' Creates a folder under intParent. Parent 0 with a prime id marks the top-level import
    ''' folder, while nested folders keep prime id 0.
    ''' </summary>
    Private Function AddFolder(ByVal intParent As Integer, ByVal strTitle As String, Optional ByVal intPrimeId As Integer = 0) As Integer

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

    End Function 'AddFolder() As Integer

#End Region

#Region "Private Function AddBookmark(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, ByVal strIConURL As String) As Integer"

    ''' <summary>
    ''' Creates a link with its URL under intParent. Opera records give no icon, so callers pass an
    ''' empty icon URL.
    ''' </summary>
    Private Function AddBookmark(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, ByVal strIconURL As String, Optional ByVal intPrimeId As Integer = 0) As Integer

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

    End Function 'AddBookmark() As Integer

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
