' Runs each browser importer through a real Settings window and checks the folder tree it builds.
' Put writes a browser's file, and Import checks that browser's radio button and presses Import,
' answering OK to each message. ImportedTree reads the new prime folder from cell (0,3), rebuilds
' its tree and returns the items under the folder's single top node. The message constants let
' each test compare the whole sequence of messages shown, so a missing warning or an extra error
' fails.
Imports System.Data
Imports System.IO

''' <summary>
''' The importers, run as Settings runs them: each reads its browser's file where the program
''' looks for it and rebuilds the bookmarks, nested as in the file, under a new folder in the next
''' free cell; the Internet Explorer favourite is read through clsIEFav.
''' </summary>
Public Class ImportTests
    Inherits ProgramTest

    ''' <summary>
    ''' The texts must match the program's messages exactly, since whole message lists are compared.
    ''' </summary>
    Private Const Asked As String = "Be sure and close all open browsers before performing this function."
    Private Const Done As String = "Import complete."
    Private Const Full As String = "Please clear a grid cell to make room for imported bookmarks."

    ''' <summary>
    ''' Imports through a Settings window shown beside the main window, with the browser's button
    ''' checked, answering OK to each message; returns the messages.
    ''' </summary>
    Private Shared Function Import(ByVal browser As Func(Of frmSettings, RadioButton)) As List(Of String)
        MainWindow()
        Using s As New frmSettings
            s.Show()
            ' The checked radio button chooses which importer C1BImport runs.
            browser(s).Checked = True
            ' Three OK replies cover the longest sequence here: the warning, the full-grid message
            ' and the completion.
            Return Answering(Sub() s.C1BImport.PerformClick(), Reply(DialogResult.OK), Reply(DialogResult.OK), Reply(DialogResult.OK))
        End Using
    End Function

    ''' <summary>Writes a file, making its folder; each "|" in the text is a line break.</summary>
    Private Shared Sub Put(ByVal name As String, ByVal text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(name))
        ' Only LF is used here; the shortcut test writes CRLF itself.
        File.WriteAllText(name, text.Replace("|", vbLf))
    End Sub

    ''' <summary>
    ''' What the import put in the next free cell, (0,3): a new prime folder, which the cell shows
    ''' when drawn, and whose tree holds one folder named alike; returns that folder's items as
    ''' TreeTitles gives them.
    ''' </summary>
    Private Shared Function ImportedTree() As String
        ' The tests rely on (0,3) being the first free cell, after the cells the program already
        ' fills, such as Search at (0,0).
        Dim folder As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(0, 3)
        StringAssert.StartsWith("Imported Bookmarks (", folder.FolderName)
        Assert.AreEqual(folder.FolderName, MainWindow().c1gBookmarks(0, 3))
        Tree.FolderID = folder.FolderId
        ' ShowTree builds the nodes for FolderID; hiding the window afterwards keeps it from
        ' covering later steps, and the nodes stay readable.
        Tree.ShowTree()
        Tree.Visible = False
        ' Single requires the whole import to sit under one folder node.
        Dim top As TreeNode = Tree.tvFavs.Nodes.Cast(Of TreeNode).Single()
        StringAssert.StartsWith("Imported Bookmarks (", top.Text)
        Return TreeTitles(top.Nodes)
    End Function

    <Test>
    Public Sub FirefoxHtmlNestsFoldersDecodesTitlesAndSkipsSeparators()
        ' A Work folder with a description line and a nested Deep folder, a separator, and a
        ' top-level Top. Titles carry &amp; and &quot; entities that the importer must decode.
        Put(Path.Combine(FirefoxProfile(), "bookmarks.html"),
            "<!DOCTYPE NETSCAPE-Bookmark-file-1>|<TITLE>Bookmarks</TITLE>|<H1>Bookmarks</H1>||<DL><p>|" &
            "    <DT><H3 ADD_DATE=""1200000000"">Work</H3>|    <DD>Things for work|    <DL><p>|" &
            "        <DT><A HREF=""http://a.example/x"" ADD_DATE=""1200000000"">Tom &amp; &quot;Jerry&quot;</A>|" &
            "        <DT><H3>Deep</H3>|        <DL><p>|            <DT><A HREF=""http://d.example/"">D</A>|        </DL><p>|" &
            "    </DL><p>|    <HR>||    <DT><A HREF=""http://top.example/"">Top</A>|</DL><p>|")
        Assert.AreEqual({Asked, Done}, Import(Function(s) s.radFirefox12))
        Assert.AreEqual("Work(Tom & ""Jerry"",Deep(D)),Top", ImportedTree())
        Assert.AreEqual("Tom & ""Jerry""", clsBookmarkManager.Instance.GetBookmarkByUrl("http://a.example/x", 0).Title)
    End Sub

    <Test>
    Public Sub FirefoxPlacesNestsFoldersAndSkipsUntitledRows()
        ' moz_bookmarks type 1 is a bookmark, 2 a folder and 3 a separator; the root row itself is
        ' not expected in the tree, only its children Menu and Top.
        Using places As New SQLite.SQLiteConnection("Data Source=" & Path.Combine(FirefoxProfile(), "places.sqlite"))
            places.Open()
            Call New SQLite.SQLiteCommand("CREATE TABLE moz_bookmarks (id INTEGER PRIMARY KEY, type INTEGER, fk INTEGER, parent INTEGER, title TEXT);" &
                "CREATE TABLE moz_places (id INTEGER PRIMARY KEY, url TEXT, favicon_id INTEGER); CREATE TABLE moz_favicons (id INTEGER PRIMARY KEY, url TEXT);" &
                "INSERT INTO moz_bookmarks VALUES (1, 2, NULL, 0, 'root'), (2, 2, NULL, 1, 'Menu'), (3, 1, 7, 2, 'Alpha'), (4, 2, NULL, 2, 'Deep')," &
                " (5, 1, 8, 4, 'D'), (6, 3, NULL, 2, ''), (9, 1, 8, 1, 'Top');", places).ExecuteNonQuery()
        End Using
        Assert.AreEqual({Asked, Done}, Import(Function(s) s.radFirefox3))
        Assert.AreEqual("Menu(Alpha,Deep(D)),Top", ImportedTree())
    End Sub

    <Test>
    Public Sub OperaRecordsNestUntilTheirClosingDash()
        ' The profile path under the roaming application data folder where Opera's hotlist is
        ' read.
        Dim adr As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Opera", "Opera", "profile", "opera6.adr")
        Put(adr, "Opera Hotlist version 2.0|Options: encoding = utf8, version=3||#FOLDER|	ID=1|	NAME=Work||" &
            "#URL|	ID=2|	NAME=Alpha|	URL=http://a.example/||#FOLDER|	ID=3|	NAME=Deep||" &
            "#URL|	ID=4|	NAME=D|	URL=http://d.example/||-||#SEPERATOR|	ID=5|	NAME=Line||-||" &
            "#URL|	ID=6|	NAME=Top|	URL=http://top.example/||#FOLDER|	ID=7|	NAME=Out||#FOLDER|	ID=8|	NAME=In||" &
            "#URL|	ID=9|	NAME=I|	URL=http://i.example/||-||-||#URL|	ID=10|	NAME=Last|	URL=http://last.example/")
        Assert.AreEqual({Asked, Done}, Import(Function(s) s.radOpera))
        Assert.AreEqual("Work(Alpha,Deep(D)),Top,Out(In(I)),Last", ImportedTree())
        Assert.AreEqual("D", clsBookmarkManager.Instance.GetBookmarkByUrl("http://d.example/", 0).Title)

        ' Without the file the import fails, and says so instead of completing.
        File.Delete(adr)
        ' Without the file, the second message names opera6.adr instead of reporting completion.
        Dim said As List(Of String) = Import(Function(s) s.radOpera)
        Assert.AreEqual(Asked, said.First())
        StringAssert.Contains("opera6.adr", said.Single(Function(m) m <> Asked))
    End Sub

    <Test>
    Public Sub ChromeJsonNestsEachRootAndWithoutTheFileMakesNothing()
        ' No Chrome file exists yet, so the import below must leave the folder count and cell
        ' (0,3) unchanged while still ending with Done.
        Dim folders As Integer = clsPrimeFolderManager.Instance.GetAllFolders().Count
        Assert.AreEqual({Asked, Done}, Import(Function(s) s.radChrome))
        Assert.AreEqual(folders, clsPrimeFolderManager.Instance.GetAllFolders().Count)
        Assert.IsNull(MainWindow().c1gBookmarks(0, 3))

        ' Single quotes are swapped for double quotes to make valid JSON. Each of the three roots
        ' becomes a folder, even the empty Mobile bookmarks.
        Put(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Google", "Chrome", "User Data", "Default", "Bookmarks"),
            ("{'checksum': '0', 'roots': {'bookmark_bar': {'children': [{'children': [{'children': [" &
             "{'name': 'D', 'type': 'url', 'url': 'http://d.example/'}], 'name': 'Deep', 'type': 'folder'}," &
             "{'name': 'Alpha', 'type': 'url', 'url': 'http://a.example/'}], 'name': 'Work', 'type': 'folder'}," &
             "{'name': 'Top', 'type': 'url', 'url': 'http://top.example/'}], 'name': 'Bookmarks bar', 'type': 'folder'}," &
             "'other': {'children': [{'name': 'O', 'type': 'url', 'url': 'http://o.example/'}], 'name': 'Other bookmarks', 'type': 'folder'}," &
             "'synced': {'children': [], 'name': 'Mobile bookmarks', 'type': 'folder'}}, 'version': 1}").Replace("'", """"))
        Assert.AreEqual({Asked, Done}, Import(Function(s) s.radChrome))
        Assert.AreEqual("Bookmarks bar(Work(Deep(D),Alpha),Top),Other bookmarks(O),Mobile bookmarks", ImportedTree())
        Assert.AreEqual("D", clsBookmarkManager.Instance.GetBookmarkByUrl("http://d.example/", 0).Title)
    End Sub

    <Test>
    Public Sub InternetShortcutValuesBySectionAndKeyInAnyCase()
        ' A unique temp name, so runs never share the file.
        Dim name As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".url")
        ' CRLF lines. The lower-case " url " line repeats the key with spaces, and the expected
        ' value shows that the first URL wins. The trailing space after the icon path is trimmed,
        ' and BASEURL exists only under DEFAULT.
        File.WriteAllText(name, ("[DEFAULT]|BASEURL=http://base.example/|[InternetShortcut]|URL=http://a.example/?q=1&r=2|" &
                                 " url = http://b.example/|IconFile = http://a.example/i.ico |").Replace("|", vbCrLf))
        Using fav As New clsIEFav(name)
            ' Sections and keys match in any case. A key missing from the asked section, such as
            ' BASEURL under InternetShortcut, returns the given default.
            Assert.AreEqual({"http://a.example/?q=1&r=2", "http://a.example/i.ico", "http://base.example/", "none", "none"},
                            {fav.GetString("INTERNETSHORTCUT", "Url", ""), fav.GetString("internetshortcut", "ICONFILE", ""),
                             fav.GetString("Default", "baseurl", ""), fav.GetString("InternetShortcut", "BASEURL", "none"),
                             fav.GetString("InternetShortcut", "Modified", "none")})
        End Using
        ' Deleted after the Using block, once fav has been disposed.
        File.Delete(name)
    End Sub

    <Test>
    Public Sub FullGridRefusesTheImport()
        Dim frm As frmMain = MainWindow()
        ' Every empty cell of the 20 by 8 grid is filled so none is free; names already present,
        ' such as Search, stay.
        For row As Integer = 0 To 19
            For column As Integer = 0 To 7
                If String.IsNullOrEmpty(frm.c1gBookmarks(row, column)) Then frm.c1gBookmarks(row, column) = "x"
            Next
        Next
        Dim folders As Integer = clsPrimeFolderManager.Instance.GetAllFolders().Count
        ' The full-grid message comes between the warning and the completion, and no folder is
        ' added.
        Assert.AreEqual({Asked, Full, Done}, Import(Function(s) s.radOpera))
        Assert.AreEqual(folders, clsPrimeFolderManager.Instance.GetAllFolders().Count)
        Assert.AreEqual({"Search", "x"}, {frm.c1gBookmarks(0, 0), frm.c1gBookmarks(19, 7)})
    End Sub
End Class
