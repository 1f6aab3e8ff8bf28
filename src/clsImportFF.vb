Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Reads a Firefox profile's bookmarks and rebuilds them through clsBookmarkManager. It either
''' parses the HTML export line by line or walks the SQLite database folder by folder. Every folder
''' and link it adds takes its SortOrder from the shared m_nSortOrder counter, so the order in which
''' one run creates items becomes their display order. BeginImport resets that counter and sets
''' BookmarkFile, which FFPath needs to locate the source.
''' </summary>
Public Class clsImportFF
    Implements IDisposable

#Region "Public ReadOnly Properties"

    ''' <summary>
    ''' Next SortOrder to hand out. BeginImport sets it to 10, and AddFolder and AddBookmark each
    ''' add 20 after using it, so one run yields 10, 30, 50 and so on in creation order (depth first
    ''' for the SQLite walk).
    ''' </summary>
    Private m_nSortOrder As Integer

#End Region 'Public ReadOnly Properties


#Region "Public Sub New()"

    Public Sub New()

    End Sub

#End Region 'Public Sub New()


#Region "Public Sub BeginImport()"

    ''' <summary>Launches us into importing bookmarks from Firefox.</summary>
    Public Sub BeginImport(ByVal strVersion As String)

        ' A version string other than "2.x" or "3.x" matches neither branch, so nothing is
        ' imported beyond this reset.
        m_nSortOrder = 10
        If strVersion = "2.x" Then
            Me.BookmarkFile = "bookmarks.html"

            ' The HTML parser needs its top folder before reading, so CreateFolder runs first. Its
            ' id becomes the bottom of the parent stack; it is -1 when no grid cell is free, and
            ' then nothing is read.
            Dim intFolder As Integer = Me.CreateFolder
            If intFolder > -1 Then Me.ReadBookmarks2(intFolder)

        ElseIf strVersion = "3.x" Then
            Me.BookmarkFile = "places.sqlite"

            ' The walk starts at parent id 1. The -1 tells ReadBookmarks3 to create the import
            ' folder itself once the database connection has opened, so nothing is created if
            ' opening throws.
            Me.ReadBookmarks3(1, -1)

        End If

    End Sub

#End Region

#Region "Private Function CreateFolder() As Integer"

    ''' <summary>
    ''' Claims the next free grid cell for a new prime folder, puts a top-level bookmark folder
    ''' (parent 0) inside it, and returns that folder's id as the parent for everything imported.
    ''' When NextAvailableCell reports -1 for row or column, only the error is shown and -1 is
    ''' returned.
    ''' </summary>
    Private Function CreateFolder() As Integer
        Dim intPrime As Integer
        Dim intFolder As Integer = -1

        Dim intRow As Integer
        Dim intColumn As Integer

        ' Row and column are filled by reference; -1 in either means no cell is free.
        frmMain.NextAvailableCell(intRow, intColumn)

        If intRow > -1 And intColumn > -1 Then
            ' The prime folder and its inner folder get the same title text, but each is built
            ' from its own Date.Now call.
            intPrime = Me.AddPrimeFolder(intRow, intColumn, $"Imported Bookmarks ({Date.Now})")
            intFolder = Me.AddFolder(0, "Imported Bookmarks (" & Date.Now & ")", intPrime)
            ' Draws the new cell, so that it is taken before the next import looks for a free one.
            frmMain.LoadPrime(intRow, intColumn)
        Else
            frmMain.DisplayError("Please clear a grid cell to make room for imported bookmarks.")                '*** Please do not localize this string!
        End If

        Return intFolder

    End Function 'CreateFolder()

#End Region 'CreateFolder() As Integer

#Region "Private Function DateFromFireFox(ByVal ffDate As String) As DateTime"

    ''' <summary>Do some date conversion.</summary>
    ''' <param name="ffDate">String containing Firefox date.</param>
    ''' <returns>Date object equivalent of ffDate param.</returns>
    ''' <remarks>Firefox stores dates as the number of milliseconds since 1/1/1970 in UTC time.
    ''' </remarks>
    Private Function DateFromFireFox(ByVal ffDate As String) As DateTime

        Dim nDate As Long
        Dim dDate As DateTime

        ' Convert.ToInt64 throws a FormatException on non-numeric text. The number is then applied
        ' to the epoch built below with AddSeconds, and the result is shifted by the local UTC
        ' offset in effect now, taken from Date.Now rather than from the converted value.
        nDate = Convert.ToInt64(ffDate)
        dDate = New DateTime(1970, 1, 1, 0, 0, 0)

        Dim TS As TimeSpan

        Dim dTemp As New DateTime
        dTemp = dDate.AddSeconds(nDate)
        TS = TimeZone.CurrentTimeZone.GetUtcOffset(Date.Now)
        dDate = dTemp.AddHours(TS.TotalHours)

        Return dDate

    End Function

#End Region

#Region "Public Shared Function FFPath(ByVal strFile As String) As String"

    ''' <summary>
    ''' Builds the full path of strFile inside the first Firefox profile listed in profiles.ini
    ''' under %AppData%\Mozilla\Firefox. Returns an empty string when the Firefox key is absent from
    ''' HKLM, and also when any step throws, for example a missing CurrentVersion value (ToString on
    ''' Nothing) or a missing profiles.ini.
    ''' </summary>
    Public Shared Function FFPath(ByVal strFile As String) As String

        Dim strPath As String
        Dim strProfile As String
        Dim strKey As String = "Software\Mozilla\Mozilla Firefox"
        Dim strMozillaPath As String = "\Mozilla\Firefox\"

        strPath = ""
        strProfile = ""

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey)

            If key IsNot Nothing Then
                Dim strVersion As String
                strVersion = key.GetValue("CurrentVersion").ToString
                key.Close()

                strKey = strKey + "\" + strVersion + "\Main"

                key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strKey)
                If key IsNot Nothing Then key.Close()

                strPath = Environment.GetEnvironmentVariable("AppData")
                Dim strProfilePath As String = strPath + strMozillaPath + "profiles.ini"
                ' Stops at the first line starting with "path=" in any letter case. If there is no
                ' such line, strProfile is left holding the last line read.
                Dim infile As System.IO.StreamReader = System.IO.File.OpenText(strProfilePath)
                While infile.Peek <> -1
                    strProfile = infile.ReadLine
                    If strProfile.ToLower.StartsWith("path=") Then Exit While
                End While
                infile.Close()
                ' Keeps the text after the first "=" and turns forward slashes into backslashes.
                ' For example, "Path=Profiles/abc.default" gives "Profiles\abc.default", so the
                ' result is AppData\Mozilla\Firefox\Profiles\abc.default\ plus strFile. A line
                ' without "=" has IndexOf -1, so Substring(0) keeps it whole.
                strProfile = strProfile.Substring(strProfile.IndexOf("=") + 1)
                strProfile = strProfile.Replace("/", "\")
                FFPath = strPath + strMozillaPath + strProfile + "\" + strFile
            Else
                FFPath = strPath
            End If

        Catch ex As Exception
            FFPath = ""
        End Try

    End Function

#End Region

#Region "Public Sub ReadBookmarks2(ByVal intParent As Integer)"

    ''' <summary>
    ''' Parses the Netscape-style HTML export one trimmed, tab-free line at a time, using intParent
    ''' as a stack of local folder ids. A "&lt;DT&gt;&lt;H3" line adds a folder under the current
    ''' top and pushes it, "&lt;/DL&gt;" pops, and each "&lt;DT&gt;&lt;A" link is added under the
    ''' current top. Stack indexes run from 0 to 255. BookmarkFile must be set before this runs.
    ''' </summary>
    Public Sub ReadBookmarks2(ByVal intPrimeID As Integer)

        Dim nIndex As Integer
        Dim intParent(255) As Integer

        Dim strTitle As String
        Dim strURL As String

        Dim strLine As String = ""
        Dim swFile As StreamReader = New StreamReader(FFPath(Me.BookmarkFile))

        nIndex = 0
        intParent(nIndex) = intPrimeID

        ' Everything before the first "<DL>" is discarded. That opening list is the root level,
        ' already represented by intPrimeID, so it is not pushed.
        Do While Not strLine.StartsWith("<DL>")
            strLine = swFile.ReadLine
            strLine = strLine.Replace(vbTab, "").Trim
        Loop

        Do Until swFile.EndOfStream

            ' Blank lines and "<HR>" separators carry nothing to import and are skipped before
            ' dispatch. "And" evaluates both sides, which is harmless on a non-null string.
            Do Until strLine <> "" And Not strLine.StartsWith("<HR>")
                strLine = swFile.ReadLine
                strLine = strLine.Replace(vbTab, "").Trim
            Loop

            If strLine.StartsWith("<DT><A") Then

                ' Tags are stripped before entities are decoded, so an encoded "&lt;" in a title
                ' ends up as a literal "<" instead of being removed as a tag. For example, "<DT><A
                ' HREF=...>A &amp; B</A>" gives "A & B".
                strTitle = htmlEnt(StripHTMLTags(strLine))

                strURL = GetURLFromHref(strLine)

                Me.AddBookmark(intParent(nIndex), strTitle, strURL, "", 0)

            ElseIf strLine.StartsWith("<DT><H3") Then

                strTitle = htmlEnt(StripHTMLTags(strLine))

                Dim intID As Integer
                intID = Me.AddFolder(intParent(nIndex), strTitle, 0)
                nIndex += 1
                intParent(nIndex) = intID

            ElseIf strLine.StartsWith("<DD>") Then
                'Ignore

            ElseIf strLine.StartsWith("<DL>") Then
                'Ignore

            ElseIf strLine.StartsWith("</DL>") Then
                ' Each "</DL>" closes the list opened after a folder heading. The matching "<DL>"
                ' is ignored because the push already happened on the "<DT><H3" line.
                nIndex -= 1

            End If

            ' The line read when the stream reaches its end is never dispatched, because the loop
            ' test sees EndOfStream before the next pass.
            strLine = swFile.ReadLine
            strLine = strLine.Replace(vbTab, "").Trim

        Loop


        swFile.Close()

    End Sub

#End Region 'ReadBookmarks2

#Region "Private Function htmlEnt(ByVal strString As String) As String"

    ''' <summary>
    ''' Decodes only these four named entities; numeric references such as "&amp;#39;" and all other
    ''' entities stay as written.
    ''' </summary>
    Private Function htmlEnt(ByVal strString As String) As String

        Dim strTemp As String

        strTemp = strString

        strTemp = strTemp.Replace("&amp;", "&")
        strTemp = strTemp.Replace("&lt;", "<")
        strTemp = strTemp.Replace("&gt;", ">")
        strTemp = strTemp.Replace("&quot;", ControlChars.Quote)

        Return strTemp

    End Function 'htmlEnt

#End Region

#Region "Private Function StripHTMLTags(ByVal StrText As String) As String"

    ''' <summary>
    ''' The lazy match removes each "&lt;" through the nearest "&gt;", line breaks included, leaving
    ''' only the text between tags.
    ''' </summary>
    Private Function StripHTMLTags(ByVal StrText As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(StrText, "<(.|\n)*?>", String.Empty)
    End Function

#End Region

#Region "Private Function First(ByVal s As String, ByVal charcount As Integer) As String"

    Private Function First(ByVal s As String, ByVal charcount As Integer) As String
        If s Is Nothing Then
            Return String.Empty
        End If
        Return s.Substring(0, Math.Min(s.Length, charcount)).ToLower
    End Function

#End Region


    ''' <summary>
    ''' Returns the value of the first href attribute in the line, quoted or unquoted. Groups(1) is
    ''' the named url group, because the other parentheses are non-capturing and both alternatives
    ''' fill that one group. A line with no href leaves the collection empty, so indexing it throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function GetURLFromHref(ByVal StrLine As String) As String

        Dim arr As New ArrayList
        Dim r As New Regex("href\s*=\s*(?:(?:\""(?<url>[^\""]*)\"")|(?<url>[^\s]* ))", RegexOptions.IgnoreCase)
        Dim allMatchResults As MatchCollection = r.Matches(StrLine)
        Dim strName As String
        Dim strURI As String

        For Each MatchElement As Match In allMatchResults
            strURI = MatchElement.Groups("URI").Value.ToString
            strName = MatchElement.Groups("Name").Value.ToString

            Dim r1 As New Regex("http://([\w-]+\.)+[\w-]+(/[\w- ./?%&=]*)?")
            arr.Add(strURI)
        Next

        Return allMatchResults(0).Groups(1).Value

    End Function

#Region "Public Function ReadRecent3() As Generic.List(Of clsBookmark)"

    ''' <summary>
    ''' Lists addresses the user typed into the Firefox location bar: moz_places rows joined to
    ''' their visits with typed=1, grouped by title so each distinct title appears once. Also sets
    ''' BookmarkFile to the database name as a side effect.
    ''' </summary>
    Public Function ReadRecent3() As Generic.List(Of clsBookmark)

        Dim lstBookmarks As New Generic.List(Of clsBookmark)

        Dim sqlFFCmd As SQLite.SQLiteCommand
        Dim sqlFFConnect As SQLite.SQLiteConnection

        Dim strQuery As String
        Dim bSuccess As Boolean = True

        strQuery = "SELECT moz_places.url, moz_places.title FROM moz_places, moz_historyvisits WHERE " _
                   & "moz_places.id = moz_historyvisits.place_id and typed=1 Group By moz_places.title;"
        sqlFFConnect = New SQLite.SQLiteConnection

        Me.BookmarkFile = "places.sqlite"

        ' FailIfMissing=false lets SQLite create an empty file when the database is absent. The
        ' query then fails with a SQLiteException whose message matches neither check below, so an
        ' empty list is returned without any message.
        sqlFFConnect.ConnectionString = "Data Source=" & FFPath(Me.BookmarkFile) & ";Pooling=true;FailIfMissing=false;"

        sqlFFCmd = New SQLite.SQLiteCommand(strQuery, sqlFFConnect)

        Try
            sqlFFConnect.Open()
            Using reader As SQLite.SQLiteDataReader = sqlFFCmd.ExecuteReader()
                Do While reader.Read
                    Dim Fave As New clsBookmark()
                    Fave.Title = reader.Item("title").ToString
                    Fave.Url = reader.Item("url").ToString
                    lstBookmarks.Add(Fave)
                Loop
            End Using 'reader


        Catch ex As SQLite.SQLiteException
            ' Only lock and open failures are reported to the user. Other SQLiteExceptions are
            ' swallowed, and whatever rows were read before the error are returned. Exceptions of
            ' other types propagate to the caller.
            If ex.Message.Contains("locked") Or ex.Message.Contains("Unable to open") Then
                frmMain.DisplayError("The Firefox bookmarks database is locked. Please exit Firefox to import bookmarks from Firefox.")
                bSuccess = False
            End If
        End Try
        sqlFFCmd.Dispose()
        sqlFFConnect.Close()

        Return lstBookmarks

    End Function

#End Region 'ReadRecent3()

#Region "Public Sub ReadBookmarks3(ByVal intParent As Integer)"

    ''' <summary>
    ''' Adds the children of Firefox folder intParent under local folder intNewParent, skipping rows
    ''' with an empty title and types other than 1 and 2. It recurses into each subfolder with that
    ''' subfolder's Firefox id and its new local id, rebuilding the tree depth first. Each call
    ''' opens its own connection and keeps its reader open while recursing, so the number of open
    ''' connections equals the folder depth.
    ''' </summary>
    Public Sub ReadBookmarks3(ByVal intParent As Integer, Optional ByVal intNewParent As Integer = 0)

        Dim sqlFFConnect As SQLite.SQLiteConnection

        Dim strQuery As String
        Dim intParentId As Integer

        strQuery = "SELECT b.id as FavID, b.parent as FavParent, b.Type as FavType, b.Title as FavTitle, " & _
            "p.URL as FavURL, i.URL as FavIcon FROM moz_bookmarks b " & _
            "LEFT JOIN moz_places p ON b.id = p.id " & _
            "LEFT JOIN moz_favicons i ON p.favicon_id = i.id WHERE b.title <> '' " & _
            "AND b.parent = @parent;"

        sqlFFConnect = New SQLite.SQLiteConnection


        Using sqlFFConnect

            sqlFFConnect.ConnectionString = "Data Source=" & FFPath(Me.BookmarkFile) & ";Pooling=true;FailIfMissing=false;"

            Using sqlFFCmd As New SQLite.SQLiteCommand(strQuery, sqlFFConnect)
                sqlFFCmd.Parameters.AddWithValue("@parent", intParent)

                Try
                    sqlFFConnect.Open()
                    ' Only the top call passes -1, so the import folder is created once, and only
                    ' after the connection has opened.
                    If intNewParent = -1 Then intNewParent = Me.CreateFolder
                    ' Still -1 when no grid cell is free: nothing is imported.
                    If intNewParent = -1 Then Exit Sub

                    Using reader As SQLite.SQLiteDataReader = sqlFFCmd.ExecuteReader()
                        Do While reader.Read

                            Dim strTitle As String
                            Dim strURL As String
                            Dim strIcon As String


                            If reader.Item("FavType").ToString = "2" Then
                                'We've got a subfolder.
                                intParentId = AddFolder(intNewParent, reader.Item("FavTitle").ToString)
                                Me.ReadBookmarks3(Integer.Parse(reader.Item("FavID").ToString), intParentId)
                            ElseIf reader.Item("FavType").ToString = "1" Then
                                'We've got us a bookmark.
                                strTitle = reader.Item("FavTitle").ToString
                                strURL = reader.Item("FavURL").ToString
                                strIcon = reader.Item("FavIcon").ToString

                                Me.AddBookmark(intNewParent, strTitle, strURL, strIcon, 0)
                            End If
                        Loop

                    End Using 'reader
                Catch ex As SQLite.SQLiteException
                    If ex.Message.Contains("locked") Then  ''database is locked"
                        frmMain.DisplayError("The Firefox bookmarks database is locked. Please exit Firefox to import bookmarks from Firefox.")
                    End If
                    ' Every SQLiteException, locked or not, is replaced by a plain Exception with
                    ' this message and no inner exception. It unwinds through all the recursive
                    ' calls to the caller of BeginImport, and items already added stay added.
                    Throw New Exception("Locked Database")
                End Try
            End Using
        End Using

    End Sub

#End Region 'ReadBookmarks3(ByVal intParent As Integer)

#Region "Private Function AddPrimeFolder(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strTitle As String) As Integer"

    ''' <summary>
    ''' Registers a user-type prime folder in the given grid cell and returns the FolderId it holds
    ''' after clsPrimeFolderManager.AddFolder runs.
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
    ''' Creates a folder under intParent. The top-level folder passes parent 0 plus the prime folder
    ''' id to tie it to a grid cell, while nested folders keep prime id 0. Takes the current
    ''' SortOrder, then advances the counter by 20.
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
        bmFolder.SortOrder = m_nSortOrder
        bmManager.AddBookmark(bmFolder, False)
        m_nSortOrder = m_nSortOrder + 20

        ' The Id is read after the manager has added the folder, and callers attach children to
        ' it.
        Return bmFolder.Id

    End Function 'AddFolder() As Integer

#End Region

#Region "Private Function AddBookmark(ByVal intParent As Integer, ByVal strTitle As String, ByVal strURL As String, ByVal strIConURL As String) As Integer"

    ''' <summary>
    ''' Works like AddFolder but creates a link, also storing its URL and icon URL; it consumes one
    ''' SortOrder step.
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
        bmItem.SortOrder = m_nSortOrder
        bmManager.AddBookmark(bmItem, False)
        m_nSortOrder = m_nSortOrder + 20

        Return bmItem.Id

    End Function 'AddBookmark() As Integer

#End Region

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The class holds no resources, so Dispose only records that it has run.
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

    ''' <summary>
    ''' The file name FFPath looks up inside the Firefox profile. ReadBookmarks2 and ReadBookmarks3
    ''' read it, so callers who bypass BeginImport must set it first.
    ''' </summary>
    Public Property BookmarkFile() As String
        Get
            Return m_strBookmarkFile
        End Get
        Set(value As String)
            m_strBookmarkFile = value
        End Set
    End Property

    Private m_strBookmarkFile As String

End Class
