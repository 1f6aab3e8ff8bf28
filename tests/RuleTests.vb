' Exercises the program's bookmark and prime-folder storage, its XML export, its text-parsing
' helpers, its browser detection and tree ordering, and the password gate in the main and settings
' windows. Each test builds its data through the shared helpers inherited from ProgramTest and
' then checks what the program stored, returned or showed. Settings are written straight into the
' program's registry key before the code that reads them runs. Private members are reached through
' Invoke by their names as strings, so renaming such a member breaks these tests without a compile
' error.
Imports System.Web
Imports System.Xml
Imports Microsoft.Win32

''' <summary>Tests of the rules, branches and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Inherits ProgramTest

    ''' <summary>
    ''' Shortcut to the manager's shared instance, so every test reads and writes the same manager.
    ''' </summary>
    Private Shared ReadOnly Property Bookmarks As clsBookmarkManager
        Get
            Return clsBookmarkManager.Instance
        End Get
    End Property

    <Test>
    Public Sub BookmarkSaveStoresOnlyValidChangedRecords()
        ' Two connections open at once leave two in the pool, which holds them until the next collection.
        GC.Collect()
        Using first As New System.Data.SQLite.SQLiteConnection(ConnString), second As New System.Data.SQLite.SQLiteConnection(ConnString)
            first.Open() : second.Open()
        End Using
        ' The record has a Url and a folder but no Title or Type yet, so Save must leave Id at -1.
        ' It gets a positive Id only once both are set.
        Dim bm As New clsBookmark With {.Url = "http://a.example/", .PrimeFolderId = 3}
        bm.Save()
        Assert.AreEqual(-1, bm.Id)
        bm.Title = "A"
        bm.Save()
        Assert.AreEqual(-1, bm.Id)
        bm.Type = clsBookmark.BookmarkTypes.Bookmark
        bm.Save()
        Assert.Greater(bm.Id, 0)

        Dim stored As clsBookmark = Bookmarks.GetBookmark(bm.Id)
        Assert.AreEqual({"A", "http://a.example/", "3"}, {stored.Title, stored.Url, stored.PrimeFolderId.ToString})
        Assert.IsFalse(stored.Dirty)
        ' Two separate objects for one record. The second object saves a new title, and the first,
        ' unchanged object then saves. The title stays "Elsewhere", so a record that is not Dirty
        ' writes nothing.
        Dim other As clsBookmark = Bookmarks.GetBookmark(bm.Id)
        other.Title = "Elsewhere"
        other.Save()
        stored.Save()
        Assert.AreEqual("Elsewhere", Bookmarks.GetBookmark(bm.Id).Title)
        stored.Title = "B"
        stored.Save()
        Assert.AreEqual("B", Bookmarks.GetBookmark(bm.Id).Title)
        ' Save(True) stores a second record instead of updating this one, so folder 3 then lists
        ' two bookmarks titled "B".
        stored.Save(True)
        Assert.AreEqual({"B", "B"}, Bookmarks.GetPrimeBookmarks(3).Select(Function(b) b.Title).ToArray())

        ' The icon is round-tripped through the database and compared by size only.
        Dim favicon As New IO.MemoryStream
        SystemIcons.Application.Save(favicon)
        favicon.Position = 0
        Dim pictured As New clsBookmark With {.Title = "Pictured", .Type = clsBookmark.BookmarkTypes.Bookmark, .Icon = Image.FromStream(favicon)}
        pictured.Save()
        Assert.AreEqual(pictured.Icon.Size, Bookmarks.GetBookmark(pictured.Id).Icon.Size)

        ' Load on a missing Id, including -1, throws DataException, while GetBookmark returns
        ' Nothing for the same case.
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsBookmark().Load(999))
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsBookmark().Load(-1))
        Assert.IsNull(Bookmarks.GetBookmark(999))
    End Sub

    <Test>
    Public Sub DeletingRemovesNestedItemsButNothingForAnUnsavedBookmark()
        ' Docs holds Inner, which holds Leaf, so deleting Docs must remove both levels below it.
        Dim docs As clsBookmark = Bookmark("Docs", Nothing, 3)
        Dim inner As clsBookmark = Bookmark("Inner", Nothing, 0, docs.Id)
        Dim leaf As clsBookmark = Bookmark("Leaf", "http://leaf.example/", 0, inner.Id)
        Dim other As clsBookmark = Bookmark("Other", "http://other.example/", 3)
        ' A new object built from Other is handed to DeleteBookmark, and Other stays in the
        ' database, as the folder listing below shows.
        Bookmarks.DeleteBookmark(New clsBookmark(other))
        Bookmarks.DeleteBookmark(docs)
        Assert.IsTrue(Bookmarks.GetBookmark(inner.Id) Is Nothing And Bookmarks.GetBookmark(leaf.Id) Is Nothing)
        Assert.AreEqual({"Other"}, Bookmarks.GetPrimeBookmarks(3).Select(Function(b) b.Title).ToArray())
        ' A lookup by URL is limited to one prime folder, so the same URL gives Nothing in folder
        ' 4.
        Assert.AreEqual(other.Id, Bookmarks.GetBookmarkByUrl("http://other.example/", 3).Id)
        Assert.IsNull(Bookmarks.GetBookmarkByUrl("http://other.example/", 4))

        ' Folder 1 already holds a prime bookmark, which the cut test below shows is titled
        ' "Search". Deleting the folder's prime bookmarks also removes that bookmark's children.
        Dim search As clsBookmark = Bookmarks.GetPrimeBookmarks(1).First()
        Bookmarks.DeletePrimeBookmarks(1)
        Assert.IsEmpty(Bookmarks.GetChildBookmarks(search.Id))
        Assert.IsEmpty(Bookmarks.GetPrimeBookmarks(1))
    End Sub

    <Test>
    Public Sub PrimeFolderIsLoadedSavedAndDeletedByItsCell()
        Dim folder As New clsPrimeFolder With {.FolderName = "Work", .FolderType = clsPrimeFolder.FolderTypes.User, .Row = 2, .Column = 3, .BackColor = "-65536"}
        folder.Save()
        Assert.Greater(folder.FolderId, 4)
        Dim loaded As New clsPrimeFolder
        loaded.Load(2, 3)
        ' A ForeColor that was never set loads as an empty string, and the User folder type is
        ' stored as 1.
        Assert.AreEqual({folder.FolderId.ToString, "Work", "-65536", "", "1"}, {loaded.FolderId.ToString, loaded.FolderName, loaded.BackColor, loaded.ForeColor, CInt(loaded.FolderType).ToString})
        ' Changing Column and saving moves the folder, so loading the old cell (2, 3) must now
        ' fail.
        loaded.Column = 5
        loaded.Save()
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Load(2, 3))
        ' Deleting by cell removes the folder itself: loading it by id then fails, and a second
        ' delete of the now-empty cell throws.
        Call New clsPrimeFolder().Delete(2, 5)
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Load(folder.FolderId))
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Delete(2, 5))

        ' A fresh manager holds each folder as an unloaded placeholder until it is asked for.
        clsPrimeFolderManager.Instance.Release()
        Dim readLater As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(0, 1)
        Assert.AreEqual("Read Later", readLater.FolderName)
        ' Looking the folder up by name returns the very object fetched by cell, so the manager
        ' caches its folders.
        Assert.AreSame(readLater, clsPrimeFolderManager.Instance.GetPrimeFolder("Read Later"))
    End Sub

    <Test>
    Public Sub DeleteAllFoldersKeepsTheSystemFoldersAndNoBookmarks()
        Dim work As clsPrimeFolder = UserFolder("Work", 1, 1)
        Bookmark("Home", "http://home.example/", work.FolderId)
        ' DeleteAllFolders keeps Search, Read Later and Opened, in that order, and reloading after
        ' Release gives the same list. The bookmarks of both the Search folder and the user folder
        ' are gone.
        clsPrimeFolderManager.Instance.DeleteAllFolders()
        Dim folders As List(Of clsPrimeFolder) = clsPrimeFolderManager.Instance.GetAllFolders()
        Assert.AreEqual("Search,Read Later,Opened", String.Join(",", folders.Select(Function(f) f.FolderName)))
        clsPrimeFolderManager.Instance.Release()
        folders = clsPrimeFolderManager.Instance.GetAllFolders()
        Assert.AreEqual("Search,Read Later,Opened", String.Join(",", folders.Select(Function(f) f.FolderName)))
        Assert.IsEmpty(Bookmarks.GetPrimeBookmarks(1))
        Assert.IsEmpty(Bookmarks.GetPrimeBookmarks(work.FolderId))
    End Sub

    <Test>
    Public Sub XmlNeedsTheLoginAndEscapesWhatItHolds()
        ' With no login values in the registry, GetAsXml shows one message and returns an empty
        ' string.
        Dim said As List(Of String) = Answering(Sub() Assert.AreEqual("", clsPrimeFolderManager.Instance.GetAsXml()), Reply(DialogResult.OK))
        StringAssert.Contains("login information", said.Single())

        Dim key As RegistryKey = ProgramKey()
        ' The user name and password contain XML-special characters, and the export must still
        ' parse and give them back unchanged.
        key.SetValue("smUser", "a&b") : key.SetValue("smPass", "<p>") : key.SetValue("smEmail", "a@example.com")
        Dim folder As clsPrimeFolder = UserFolder("R&D <""new"">", 1, 1)
        Bookmark("Tom's ""best""", "http://x.example/?a=1&b=<2>", folder.FolderId)
        Dim doc As New XmlDocument
        doc.LoadXml(clsPrimeFolderManager.Instance.GetAsXml())
        Assert.AreEqual({"a&b", "<p>"}, {doc.DocumentElement.GetAttribute("username"), doc.DocumentElement.GetAttribute("password")})
        Dim prime As XmlElement = doc.SelectSingleNode("/snmdata/primes/prime[@folderid='" & folder.FolderId & "']")
        ' Attribute values are HTML-encoded on top of XML escaping, so reading them back needs
        ' HtmlDecode. The username and password attributes need no such decoding.
        Assert.AreEqual("R&D <""new"">", HttpUtility.HtmlDecode(prime.GetAttribute("foldername")))
        Dim bookmarkXml As XmlElement = doc.SelectSingleNode("/snmdata/bookmark[@primeid='" & folder.FolderId & "']")
        ' A bookmark directly under a prime folder is exported with parentid "0".
        Assert.AreEqual({"Tom's ""best""", "http://x.example/?a=1&b=<2>", "0"},
                        {HttpUtility.HtmlDecode(bookmarkXml.GetAttribute("title")), HttpUtility.HtmlDecode(bookmarkXml.GetAttribute("url")), bookmarkXml.GetAttribute("parentid")})
        Assert.AreEqual(10, doc.SelectNodes("/snmdata/bookmark").Count)
    End Sub

    <Test>
    Public Sub FontTextIsReadBetweenItsMarkers()
        ' An empty font text falls back to Arial at size 9.
        Dim plain As Font = MakeFont("")
        Assert.AreEqual({"Arial", "9"}, {plain.OriginalFontName, plain.Size.ToString})
        ' Each flag set to True is combined into the style: Bold, Italics and Strikethrough give
        ' Bold Or Italic Or Strikeout, and Underline=False adds nothing.
        Dim styled As Font = MakeFont("[Font: Name=Arial, Size=12, Units=3, GdiCharSet=1, GdiVerticalFont=False, Bold=True, Italics=True, Underline=False, Strikethrough=True]")
        Assert.AreEqual(12, styled.Size)
        Assert.AreEqual(FontStyle.Bold Or FontStyle.Italic Or FontStyle.Strikeout, styled.Style)
        ' GetTextBetween returns the text after the start marker up to the end marker, here
        ' "Arial". When the start marker is missing it returns "".
        Assert.AreEqual("Arial", GetTextBetween("[Name=Arial,Size=9", "Name=", ","))
        Assert.AreEqual("", GetTextBetween("[Name=Arial", "Size=", ","))
    End Sub

    <Test>
    Public Sub CsvFieldsKeepQuotedCommas()
        ' Commas inside quotes stay in the field, and the enclosing quotes are removed.
        Assert.AreEqual({"http://a.example/", "Opera - [News, today]"}, DecodeCSV("""http://a.example/"",""Opera - [News, today]"""))
        Assert.AreEqual({"one"}, DecodeCSV("""one"""))
        ' A leading comma yields an empty first field rather than being skipped.
        Assert.AreEqual({"", "b", "c"}, DecodeCSV(",""b"",""c"""))
    End Sub

    <Test>
    Public Sub WindowTitleTellsTheBrowser()
        Dim kind As BrowserType
        For Each expected As BrowserType In {BrowserType.firefox, BrowserType.iexplorer, BrowserType.chrome, BrowserType.opera}
            ' The enum's numeric value indexes this list of suffixes, so the list's order must
            ' follow the enum's values.
            Dim suffix As String = {" - Windows Internet Explorer", " - Mozilla Firefox", " - Google Chrome", " - Opera"}(expected)
            Assert.IsTrue(IsWebBrowser("News" & suffix, kind))
            Assert.AreEqual(expected, kind)
        Next
        ' kind starts as opera, and a title with no browser suffix returns False and resets kind
        ' to iexplorer.
        kind = BrowserType.opera
        Assert.IsFalse(IsWebBrowser("Notes - Editor", kind))
        Assert.AreEqual(BrowserType.iexplorer, kind)
    End Sub

    <Test>
    Public Sub TreeOrderRisesAlongTheSiblings()
        ' Each pair is the input orders and the expected result. For example, 100,100,101 becomes
        ' 100,120,140; 100,100,200 becomes 100,150,200; and 300,200 becomes 300,400.
        For Each orders As Integer()() In {New Integer()() {New Integer() {100, 100, 101}, New Integer() {100, 120, 140}},
                                          New Integer()() {New Integer() {100, 100, 200}, New Integer() {100, 150, 200}},
                                          New Integer()() {New Integer() {300, 200}, New Integer() {300, 400}}}
            Dim nodes As TreeNodeCollection = New TreeView().Nodes
            For Each order As Integer In orders(0)
                nodes.Add(New TreeNode With {.Tag = New clsBookmark With {.SortOrder = order}})
            Next
            Invoke(Tree, "OrderBookmarks", nodes)
            Assert.AreEqual(orders(1), nodes.Cast(Of TreeNode).Select(Function(n) CInt(n.Tag.SortOrder)).ToArray())
        Next
        Dim byUrl As New List(Of clsBookmark) From {New clsBookmark With {.Title = "Folder"}, New clsBookmark With {.Url = "http://b.example/"}}
        ' The bookmark with no Url, here a folder, sorts before the one with a URL.
        byUrl.Sort(New BookmarkComparer With {.ComparisonMethod = BookmarkComparer.ComparisonType.Url})
        Assert.AreEqual("Folder", byUrl(0).Title)
    End Sub

    <Test>
    Public Sub CutGathersCopiesWithListParentsAndDeletesOnlyUnlockedOriginals()
        Dim work As clsPrimeFolder = UserFolder("Work", 1, 1)
        Dim docs As clsBookmark = Bookmark("Docs", Nothing, work.FolderId)
        Dim spec As clsBookmark = Bookmark("Spec", "http://spec.example/", 0, docs.Id)
        Dim search As clsBookmark = Bookmarks.GetPrimeBookmarks(1).First()
        ' The ids are passed as a comma-separated string, and True asks for a cut. Every copy has
        ' Id -1. ParentId is the position of the parent within the copies (Spec's parent Docs is
        ' at 0) or -1 when the parent is not in the list.
        Dim copies As List(Of clsBookmark) = Invoke(Tree, "GatherBookmarks", docs.Id & "," & spec.Id & "," & search.Id, True)
        Assert.AreEqual({"Docs", "Spec", "Search"}, copies.Select(Function(b) b.Title).ToArray())
        Assert.AreEqual({-1, 0, -1}, copies.Select(Function(b) b.ParentId).ToArray())
        Assert.AreEqual({-1, -1, -1}, copies.Select(Function(b) b.Id).ToArray())
        Assert.IsTrue(Bookmarks.GetBookmark(docs.Id) Is Nothing And Bookmarks.GetBookmark(spec.Id) Is Nothing)
        ' The locked Search bookmark is copied but not deleted, while Docs and Spec are removed.
        Assert.IsTrue(Bookmarks.GetBookmark(search.Id).Locked)
    End Sub

    <Test>
    Public Sub Show160AsksForThePasswordWhenTheGateIsOn()
        Dim key As RegistryKey = ProgramKey()
        ' With the gate on but no password stored, clicking shows no dialog, and after these two
        ' clicks the stage is 2.
        key.SetValue("s160Chk", "True")
        Dim frm As frmMain = MainWindow()
        frm.C1Button2.PerformClick()
        Assert.IsEmpty(Answering(Sub() frm.C1Button2.PerformClick()))
        Assert.AreEqual(2, frm.ActiveStage)

        key.SetValue("s160Pass", "pw")
        ' A wrong answer shows the "Show 160" prompt and then "Invalid Password", and Cancel
        ' leaves the stage at 2. Only the stored password moves the stage to 1.
        Assert.AreEqual({"Show 160", "Invalid Password"}, Answering(Sub() frm.C1Button2.PerformClick(), Typing("wrong"), Reply(DialogResult.OK)))
        Answering(Sub() frm.C1Button2.PerformClick(), Reply(DialogResult.Cancel))
        Assert.AreEqual(2, frm.ActiveStage)
        Answering(Sub() frm.C1Button2.PerformClick(), Typing("pw"))
        Assert.AreEqual(1, frm.ActiveStage)
        MainWindow()
    End Sub

    <Test>
    Public Sub SettingsChangeTheShow160PasswordOnlyWithTheCurrentOne()
        Dim key As RegistryKey = ProgramKey()
        key.SetValue("s160Chk", "True") : key.SetValue("s160Pass", "pw")
        Using settings As New frmSettings
            settings.Show()
            Assert.IsTrue(settings.chkPassword.Checked And settings.tbxNewPass160.Enabled)
            settings.tbxNewPass160.Text = "new"
            ' A new password is refused until the current one is typed, and a wrong current one
            ' leaves "pw" stored.
            Assert.AreEqual({"Please enter your current password."}, Answering(Sub() settings.C1Button1.PerformClick(), Reply(DialogResult.OK)))
            settings.txtPassShow160.Text = "bad"
            Assert.AreEqual({"Invalid Password"}, Answering(Sub() settings.C1Button1.PerformClick(), Reply(DialogResult.OK)))
            ' Read anew: under Mono, closing a key (as the dialog does) drops every open key of its path.
            key = ProgramKey()
            Assert.AreEqual("pw", key.GetValue("s160Pass"))
            settings.txtPassShow160.Text = "pw"
            ' With the correct current password and the box cleared, saving writes "False" and
            ' empties the stored password.
            settings.chkPassword.Checked = False
            settings.C1Button1.PerformClick()
        End Using
        key = ProgramKey()
        Assert.AreEqual({"False", ""}, {key.GetValue("s160Chk"), key.GetValue("s160Pass")})
    End Sub

    <Test>
    Public Sub SettingsTopicLinksSwitchThePanels()
        Using settings As New frmSettings
            settings.Show()
            Dim panels() As Panel = {settings.pnlImportExport, settings.pnlSocialMarkers, settings.pnlShow160, settings.pnlAppearance}
            ' Going from the last link down to the first means each click must also hide the panel
            ' that the previous click showed.
            For i As Integer = 3 To 0 Step -1
                Dim page As C1.Win.C1Command.C1TopicPage = settings.C1TopicBar1.Pages(0)
                Invoke(settings, "C1TopicBar1_LinkClick", settings.C1TopicBar1, New C1.Win.C1Command.C1TopicBarClickEventArgs(page, page.Links(i)))
                Assert.AreEqual(i, Array.FindIndex(panels, Function(p) p.Visible))
                Assert.AreEqual(1, panels.Count(Function(p) p.Visible))
            Next
        End Using
    End Sub

    <Test>
    Public Sub EmptyAnswersChangeNothing()
        Dim frm As frmMain = MainWindow()
        ' A right click on the empty grid cell (0, 5) opens the folder settings. Saving there with
        ' no name is refused, and no folder is stored at that cell.
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 5) & " click 3")
        Assert.AreEqual({"Please enter a folder name."}, Answering(Sub() FolderSettings.c1BSaveExit.PerformClick(), Reply(DialogResult.OK)))
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Load(0, 5))
        FolderSettings.c1BCancel.PerformClick()

        frm.c1TSearch.Text = ""
        Assert.AreEqual({"Please enter search criteria."}, Answering(Sub() frm.c1BSearch.PerformClick(), Reply(DialogResult.OK)))

        Tree.FolderID = 3
        Tree.ShowTree()
        ' An empty name for a new folder adds nothing to folder 3, and an empty rename keeps the
        ' title "Later".
        Answering(Sub() Tree.NewFolderToolStripMenuItem.PerformClick(), Typing(""))
        Assert.IsEmpty(Bookmarks.GetPrimeBookmarks(3))
        Dim later As clsBookmark = Bookmark("Later", "http://later.example/", 3)
        Tree.ShowTree()
        Tree.tvFavs.SelectedNode = Tree.tvFavs.Nodes(0)
        Answering(Sub() Tree.RenameToolStripMenuItem.PerformClick(), Typing(""))
        Assert.AreEqual("Later", Bookmarks.GetBookmark(later.Id).Title)
        Tree.Visible = False
    End Sub
End Class
