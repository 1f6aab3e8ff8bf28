' Drives the real main window and its popups through fourteen numbered jobs. Each test fetches the
' window through MainWindow, so it is shown and its timers are held before any step. Steps reach
' the program three ways: PerformClick on controls, the test display's real pointer through
' Pointer, Press and Drag, and non-public handlers called by name through Invoke. Modal windows a
' step opens are answered by Answering, whose list of messages or captions is itself asserted on.
' Results are read back from the grids, the tree's nodes, the managers' stored folders and
' bookmarks, the registry key and the log of opened addresses.
Imports System.IO
Imports Microsoft.Win32

''' <summary>One test for each job of shared/JOBS.md, through the program's own forms and classes.</summary>
Public Class JobTests
    Inherits ProgramTest

    ''' <summary>Names of the top-level windows on the test display.</summary>
    Private Shared Function WindowNames() As List(Of String)
        ' Lists the root window's children with xwininfo rather than Application.OpenForms, so
        ' windows of another process are seen too.
        Dim info As New ProcessStartInfo("xwininfo", "-root -children") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using xwininfo As Process = Process.Start(info)
            ' A line that names a window holds the name between its first pair of double quotes,
            ' so piece 1 of a split on the quote is the name; for a line ending "Strip": ("a" "b")
            ' that is Strip. Lines with no quote, such as headers and unnamed windows, are dropped
            ' first.
            Return xwininfo.StandardOutput.ReadToEnd().Split(ChrW(10)).Where(Function(l) l.Contains("""")).Select(Function(l) l.Split(""""c)(1)).ToList()
        End Using
    End Function

    <Test>
    Public Sub J1_StartShowsTheStripThenTheLicenceClosesIt()
        Dim frm As frmMain = MainWindow()
        ' Before any step the window must be in its starting stage, with the grid cut to one
        ' 18-pixel row holding the seeded folders' names.
        Assert.AreEqual(CInt(CalsaVelState.Show1), frm.ActiveStage)
        Assert.AreEqual(18, frm.c1gBookmarks.Height)
        Assert.AreEqual("Search,Read Later,Opened", String.Join(",", frm.c1gBookmarks(0, 0), frm.c1gBookmarks(0, 1), frm.c1gBookmarks(0, 2)))
        Assert.AreEqual(Color.FromArgb(-6697729), frm.c1gBookmarks.GetCellStyle(0, 0).BackColor)
        Assert.IsTrue(frm.c1gBookmarks.GetCellStyle(0, 0).Font.Bold)
        ' The tree and folder-settings popups are created with the window but kept hidden.
        Assert.IsTrue(Tree.IsHandleCreated And Not Tree.Visible And FolderSettings.IsHandleCreated And Not FolderSettings.Visible)

        ' The executable itself: its window appears, then the licence stand-in refuses and it ends.
        Dim before As Integer = WindowNames().Where(Function(n) n = frm.Text).Count()
        Dim seen As Boolean = False
        ' The built executable runs under mono, its path quoted for spaces. The test's own copy of
        ' the window is already counted in before, so only a further window of that title counts
        ' as the program's.
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CalsaVel.exe") & """") With {.UseShellExecute = False})
            ' Polls every 10 ms until the process ends, reading the window list each time, because
            ' the window only lasts until the program closes itself.
            While Not program.WaitForExit(10)
                seen = seen Or WindowNames().Where(Function(n) n = frm.Text).Count() > before
                ' Fails rather than hangs if the program is still running after a minute.
                Assert.Less((Now - program.StartTime).TotalSeconds, 60)
            End While
            Assert.IsTrue(seen)
            ' An exit code of 0 shows the program ended through its own exit, not by a crash.
            Assert.AreEqual(0, program.ExitCode)
        End Using
    End Sub

    <Test>
    Public Sub J2_LayoutsToggleBetweenStripGridsStageAndTray()
        Dim frm As frmMain = MainWindow()
        ' The three presses go to stage 2 (172-pixel grid in a 257-pixel window), then stage 1
        ' (344 in 427), then back to stage 3 with the one-row strip. Object arrays let numbers and
        ' a caption share one assertion.
        frm.C1Button2.PerformClick()
        Assert.AreEqual({2, 172, 257}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.Height})
        frm.C1Button2.PerformClick()
        Assert.AreEqual({1, 344, 427}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.Height})
        frm.C1Button2.PerformClick()
        Assert.AreEqual({3, 18, "Show 80"}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.C1Button2.Text})

        ' Staging goes to stage 0 at 470 pixels, with the stage buttons in place of Panel1. A
        ' second press returns to the stage in use before, 3.
        frm.c1bShowStage.PerformClick()
        Assert.IsTrue(frm.ActiveStage = 0 And frm.Height = 470 And frm.pnlStageButtons.Visible And Not frm.Panel1.Visible)
        frm.c1bShowStage.PerformClick()
        Assert.AreEqual(3, frm.ActiveStage)

        frm.C1Button4.PerformClick()
        Assert.IsTrue(Not frm.Visible And frm.NotifyIcon1.Visible)
        ' The icon's double-click handler is called by name with a left-button, two-click event.
        ' It must bring the window back in the layout it had when hidden.
        Invoke(frm, "NotifyIcon1_MouseDoubleClick", frm.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.IsTrue(frm.Visible And frm.ActiveStage = 3)
        ' The tray menu's Show item toggles: the first press hides the visible window, the second
        ' shows it.
        frm.ShowToolStripMenuItem.PerformClick()
        Assert.IsFalse(frm.Visible)
        frm.ShowToolStripMenuItem.PerformClick()
        Assert.IsTrue(frm.Visible)

        ' The Ctrl+Shift hotkey: hides the strip, shows it again, and a quick second press stages.
        Dim hotkey As Message = Message.Create(frm.Handle, &H312, New IntPtr(CInt(Field(frm, "hotkeyID"))), IntPtr.Zero)
        ' Stage1Time is moved a minute back, so the first press is not taken as a quick repeat of
        ' an earlier one.
        SetField(frm, "Stage1Time", Now.AddMinutes(-1))
        ' Each call hands the hotkey message (&H312, WM_HOTKEY), with the window's registered
        ' hotkeyID, straight to WndProc. The first call hides the strip (4), the second shows it
        ' (3), and the third, coming at once, counts as quick and stages (0).
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(4, frm.ActiveStage)
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(3, frm.ActiveStage)
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(0, frm.ActiveStage)
        ' Called again so the window is visible and both timers are off before the exit item is
        ' pressed.
        MainWindow()

        ' Exiting disposes the default instance. The next MainWindow then gets a new form from
        ' My.Forms, which replaces a disposed default instance.
        frm.ExitToolStripMenuItem.PerformClick()
        Assert.IsTrue(frm.IsDisposed)
    End Sub

    <Test>
    Public Sub J3_NewPrimeFolderFromAnEmptyCell()
        Dim frm As frmMain = MainWindow()
        ' A right click (button 3) on the empty cell at row 0, column 5 opens the settings for a
        ' new folder: FolderID -1 with that cell's row and column.
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 5) & " click 3")
        Assert.IsTrue(FolderSettings.Visible)
        Assert.AreEqual({-1, 0, 5}, {FolderSettings.FolderID, FolderSettings.RowPos, FolderSettings.ColPos})

        Pointer("mousemove --sync " & Place(FolderSettings.c1FolderName, New Point(5, 5)) & " click 1 type News")
        ' The colour button's dialog is accepted with OK and the stored colour then reads black.
        ' The second button's dialog is accepted the same way.
        Answering(Sub() Press(FolderSettings.c1BBackColor), Reply(DialogResult.OK))
        Answering(Sub() Press(FolderSettings.C1Button1), Reply(DialogResult.OK))
        ' Saving must open no further window, so the list of messages is empty.
        Assert.IsEmpty(Answering(Sub() Press(FolderSettings.c1BSaveExit)))

        Dim folder As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(0, 5)
        ' The back colour is stored as the text of the ARGB integer, hence
        ' CStr(Color.Black.ToArgb).
        Assert.AreEqual({"News", CStr(Color.Black.ToArgb)}, {folder.FolderName, folder.BackColor})
        Assert.AreEqual(clsPrimeFolder.FolderTypes.User, folder.FolderType)
        ' The cell takes the new name, colour and font at once, and the settings window closes.
        Assert.AreEqual("News", frm.c1gBookmarks(0, 5))
        Assert.AreEqual(Color.Black.ToArgb, frm.c1gBookmarks.GetCellStyle(0, 5).BackColor.ToArgb)
        Assert.AreEqual(MakeFont(folder.FolderFont).Name, frm.c1gBookmarks.GetCellStyle(0, 5).Font.Name)
        Assert.IsFalse(FolderSettings.Visible)
    End Sub

    <Test>
    Public Sub J4_EditAndDeleteAPrimeFolder()
        Dim frm As frmMain = MainWindow()
        ' A Bookmark with no URL becomes a folder, so Work has a child for the deletion below to
        ' remove.
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Bookmark("Docs", Nothing, work.FolderId)

        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 3")
        Assert.AreEqual({work.FolderId, "Work"}, {FolderSettings.FolderID, FolderSettings.c1FolderName.Text})
        ' End, then four BackSpaces, erase the four letters of the old name before the new one is
        ' typed.
        Pointer("mousemove --sync " & Place(FolderSettings.c1FolderName, New Point(5, 5)) & " click 1 key End BackSpace BackSpace BackSpace BackSpace type Jobs")
        Press(FolderSettings.c1BSaveExit)
        Assert.AreEqual("Jobs", frm.c1gBookmarks(0, 4))
        ' The manager is released before the read-back, so the name comes through a fresh Instance
        ' rather than the one that saved it.
        clsPrimeFolderManager.Instance.Release()
        Assert.AreEqual("Jobs", clsPrimeFolderManager.Instance.GetPrimeFolder(work.FolderId).FolderName)

        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 3")
        ' Clear asks one question, which names the folder in quotes. Yes is clicked with the real
        ' pointer.
        Dim asked As List(Of String) = Answering(Sub() Press(FolderSettings.btnClear), Clicking("Yes"))
        StringAssert.Contains("'Jobs'", asked.Single())
        Assert.IsNull(frm.c1gBookmarks(0, 4))
        ' The folder's bookmarks go with it, and loading its ID afterwards raises a DataException.
        Assert.IsEmpty(clsBookmarkManager.Instance.GetPrimeBookmarks(work.FolderId))
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Load(work.FolderId))
    End Sub

    <Test>
    Public Sub J5_MovePrimeFolderOnlyOntoAnEmptyCell()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        ' Concatenating "" turns an empty cell's Nothing into "", so it compares with the expected
        ' text.
        Drag(CellAt(frm.c1gBookmarks, 0, 4), CellAt(frm.c1gBookmarks, 0, 6))
        Assert.AreEqual({"", "Work"}, {frm.c1gBookmarks(0, 4) & "", frm.c1gBookmarks(0, 6)})
        ' The new row and column are read from storage through a fresh clsPrimeFolder, not from
        ' the grid.
        Dim moved As New clsPrimeFolder
        moved.Load(work.FolderId)
        Assert.AreEqual({0, 6}, {moved.Row, moved.Column})
        ' The drop opens the folder's tree over the strip at the pointer; leaving it closes it.
        Tree.Visible = False

        ' A drop onto a filled cell is refused with one message, answered OK, and both folders
        ' stay where they were.
        Dim refused As List(Of String) = Answering(Sub() Drag(CellAt(frm.c1gBookmarks, 0, 6), CellAt(frm.c1gBookmarks, 0, 1)), Reply(DialogResult.OK))
        Assert.AreEqual({"Dropping one prime folder into another is not allowed."}, refused)
        Assert.AreEqual({"Work", "Read Later"}, {frm.c1gBookmarks(0, 6), frm.c1gBookmarks(0, 1)})

        ' A drag from the seeded Read Later cell moves nothing, even onto an empty cell.
        Drag(CellAt(frm.c1gBookmarks, 0, 1), CellAt(frm.c1gBookmarks, 0, 7))
        Assert.AreEqual({"Read Later", ""}, {frm.c1gBookmarks(0, 1), frm.c1gBookmarks(0, 7) & ""})
        ' The pointer never left the tree the drop opened, so the tree is hidden by hand.
        Tree.Visible = False
    End Sub

    <Test>
    Public Sub J6_FolderTreeShowsNestedBookmarksInSortOrder()
        Dim frm As frmMain = MainWindow()
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 0) & " click 1")
        Assert.IsTrue(Tree.Visible)
        Assert.AreEqual(1, Tree.FolderID)
        ' TreeTitles writes each item's children in brackets after it, so this one string fixes
        ' both nesting and order.
        Assert.AreEqual("Search(DuckDuckGo,Bing),Shop(eBay),Social(Reddit),Wiki(Wikipedia)", TreeTitles(Tree.tvFavs.Nodes))

        ' Resting left of a folder's name expands it after the tree's timer ticks; the next folder
        ' waits for a tick of its own.
        Dim band As Func(Of TreeNode, String) = Function(n) Place(Tree, New Point(13, Tree.tvFavs.Top + n.Bounds.Y + n.Bounds.Height \ 2))
        ' The pointer rests 1.8 seconds, then moves a pixel. The first folder must then be
        ' expanded.
        Pointer("mousemove --sync " & band(Tree.tvFavs.Nodes(0)) & " sleep 1.8 mousemove_relative 1 0")
        Assert.IsTrue(Tree.tvFavs.Nodes(0).IsExpanded)
        ' Moving straight on with no rest leaves the next folder collapsed.
        Pointer("mousemove --sync " & band(Tree.tvFavs.Nodes(1)) & " mousemove_relative 1 0")
        Assert.IsFalse(Tree.tvFavs.Nodes(1).IsExpanded)
        Tree.Visible = False

        ' Right of the last column, with that folder still selected, a click opens nothing and
        ' throws nothing, which Windows would show as an unhandled exception.
        Dim thrown As New List(Of String)
        ' Collects the message of any exception the UI thread reports while the click is handled.
        ' The handler is removed right after.
        Dim record As New Threading.ThreadExceptionEventHandler(Sub(sender, e) thrown.Add(e.Exception.Message))
        AddHandler Application.ThreadException, record
        ' Four pixels from the grid's right edge and 8 down is past the last column of the strip's
        ' row.
        Pointer("mousemove --sync " & Place(frm.c1gBookmarks, New Point(frm.c1gBookmarks.Width - 4, 8)) & " click 1")
        RemoveHandler Application.ThreadException, record
        Assert.IsEmpty(thrown)
        Assert.IsFalse(Tree.Visible)
    End Sub

    <Test>
    Public Sub J7_TreeCommands()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Dim docs As clsBookmark = Bookmark("Docs", Nothing, work.FolderId)
        ' Spec sits inside Docs (parent docs.Id, prime 0), and Home is a top-level bookmark of
        ' Work beside Docs.
        Dim spec As clsBookmark = Bookmark("Spec", "http://spec.example/spec", 0, docs.Id)
        Dim home As clsBookmark = Bookmark("Home", "http://home.example/", work.FolderId)
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 1")
        Assert.AreEqual("Docs(Spec),Home", TreeTitles(Tree.tvFavs.Nodes))
        ' Nodes are named by bookmark ID, so Find with searchAllChildren True reaches any depth.
        ' Single fails if the ID is missing or found twice.
        Dim node As Func(Of Integer, TreeNode) = Function(id) Tree.tvFavs.Nodes.Find(id.ToString, True).Single()

        ' Checking a folder checks its children and unchecking clears them. Copy runs while both
        ' are checked.
        node(docs.Id).Checked = True
        Assert.IsTrue(node(spec.Id).Checked)
        Tree.CopyToolStripMenuItem.PerformClick()
        node(docs.Id).Checked = False
        Assert.IsFalse(node(spec.Id).Checked)
        Tree.tvFavs.SelectedNode = node(home.Id)
        ' With Home selected, both the pasted Docs and the new folder Later, typed into the input
        ' window, land before Home.
        Tree.PasteToolStripMenuItem.PerformClick()
        Answering(Sub() Tree.NewFolderToolStripMenuItem.PerformClick(), Typing("Later"))
        Assert.AreEqual("Docs(Spec),Docs(Spec),Later,Home", TreeTitles(Tree.tvFavs.Nodes))

        Tree.tvFavs.SelectedNode = Tree.tvFavs.Nodes(2)
        Answering(Sub() Tree.RenameToolStripMenuItem.PerformClick(), Typing("Soon"))
        ' The node's Name is the bookmark ID, so the renamed folder is read from storage: titled
        ' Soon, still in Work, at top level (ParentId 0).
        Dim later As clsBookmark = clsBookmarkManager.Instance.GetBookmark(Integer.Parse(Tree.tvFavs.Nodes(2).Name))
        Assert.AreEqual({"Soon", work.FolderId, 0}, {later.Title, later.PrimeFolderId, later.ParentId})
        Tree.DeleteToolStripMenuItem.PerformClick()
        Assert.IsNull(clsBookmarkManager.Instance.GetBookmark(later.Id))

        Tree.tvFavs.SelectedNode = node(home.Id)
        ' Cut deletes Home from storage at once. Pasting with the second Docs selected puts it
        ' back before that node.
        Tree.CutToolStripMenuItem.PerformClick()
        Assert.IsNull(clsBookmarkManager.Instance.GetBookmark(home.Id))
        Tree.tvFavs.SelectedNode = Tree.tvFavs.Nodes(1)
        Tree.PasteToolStripMenuItem.PerformClick()
        Assert.AreEqual("Docs(Spec),Home,Docs(Spec)", TreeTitles(Tree.tvFavs.Nodes))

        Tree.tvFavs.SelectedNode = node(spec.Id)
        ' The address is prepared before Open so that opening succeeds and is logged.
        ' OpenedAddresses then waits for one line.
        Expect("http://spec.example/spec")
        Tree.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual({"http://spec.example/spec"}, OpenedAddresses(1))
        Assert.AreEqual("Spec", clsBookmarkManager.Instance.GetBookmarkByUrl("http://spec.example/spec", 4).Title)

        ' ShowTree rebuilds the tree from storage, where Home comes after both Docs folders rather
        ' than where the paste showed it.
        Tree.ShowTree()
        Assert.AreEqual("Docs(Spec),Docs(Spec),Home", TreeTitles(Tree.tvFavs.Nodes))

        ' Pasted, or made, beside an item inside a folder, they are kept in that folder.
        Tree.tvFavs.SelectedNode = Tree.tvFavs.Nodes(2)
        Tree.CopyToolStripMenuItem.PerformClick()
        Tree.tvFavs.SelectedNode = node(spec.Id)
        ' Both the pasted Home and the new folder Inner go inside Docs. The tree first shows Home,
        ' Inner, Spec, while the rebuilt tree lists Spec, Inner, Home.
        Tree.PasteToolStripMenuItem.PerformClick()
        Answering(Sub() Tree.NewFolderToolStripMenuItem.PerformClick(), Typing("Inner"))
        Assert.AreEqual("Docs(Home,Inner,Spec),Docs(Spec),Home", TreeTitles(Tree.tvFavs.Nodes))
        Tree.ShowTree()
        Assert.AreEqual("Docs(Spec,Inner,Home),Docs(Spec),Home", TreeTitles(Tree.tvFavs.Nodes))
        Tree.Visible = False
    End Sub

    <Test>
    Public Sub J8_StagedPagesAreFiledByDraggingThem()
        ' The session file goes in the profile folder that FirefoxProfile prepares and points the
        ' program at through AppData and the registry.
        Dim session As String = Path.Combine(FirefoxProfile(), "sessionstore.js")
        ' The session is JSON in parentheses: windows hold tabs, each tab lists entries with url
        ' and title, and index picks the current entry, counting from 1.
        File.WriteAllText(session, "({""windows"":[{""tabs"":[{""entries"":[{""url"":""http://a.example/"",""title"":""Alpha""}],""index"":1}," &
                                   "{""entries"":[{""url"":""http://b.example/"",""title"":""Beta""}],""index"":1}]}]})")
        Dim frm As frmMain = MainWindow()
        ' MainWindow is called again so both timers are off before the stage is filled.
        frm.c1bShowStage.PerformClick()
        MainWindow()
        ' Refresh fills one row per tab, with the title in column 4 and the URL in column 5.
        frm.c1bRefreshURLs.PerformClick()
        Assert.AreEqual({"Alpha", "http://a.example/", "Beta", "http://b.example/"}, {frm.c1gStage(0, 4), frm.c1gStage(0, 5), frm.c1gStage(1, 4), frm.c1gStage(1, 5)})
        ' Staging copies the first row's title and URL into columns 1 and 2 and empties its column
        ' 4.
        frm.c1bStageURLs.PerformClick()
        Assert.AreEqual({"Alpha", "http://a.example/", Nothing}, {frm.c1gStage(0, 1), frm.c1gStage(0, 2), frm.c1gStage(0, 4)})

        Pointer("mousemove --sync " & CellAt(frm.c1gStage, 0, 0) & " click 1 mousemove --sync " & CellAt(frm.c1gStage, 1, 0) & " click 1")
        Assert.AreEqual(C1.Win.C1FlexGrid.CheckEnum.Checked, frm.c1gStage.GetCellCheck(1, 0))
        ' Dragging the first row's title onto the Read Later cell files both rows there, in row
        ' order, under that folder's ID 3.
        Drag(CellAt(frm.c1gStage, 0, 1), CellAt(frm.c1gBookmarks, 0, 1))
        Assert.AreEqual({"Alpha", "Beta"}, clsBookmarkManager.Instance.GetPrimeBookmarks(3).Select(Function(b) b.Title).ToArray())
        ' The filed row is emptied and its tick cleared.
        Assert.IsTrue(frm.c1gStage(1, 1) Is Nothing And frm.c1gStage(1, 2) Is Nothing)
        Assert.AreEqual(C1.Win.C1FlexGrid.CheckEnum.Unchecked, frm.c1gStage.GetCellCheck(1, 0))

        frm.c1bRefreshURLs.PerformClick()
        frm.c1bClearStage.PerformClick()
        Assert.IsNull(frm.c1gStage(0, 4))

        ' A tab's extData object of its own, and a tab whose index is past its entries, stop no later tab.
        File.WriteAllText(session, "({""windows"":[{""tabs"":[{""entries"":[{""url"":""http://c.example/"",""title"":""Gamma""}],""index"":1,""extData"":{""group"":""1""}}," &
                                   "{""entries"":[{""url"":""http://d.example/"",""title"":""Delta""}],""index"":2},{""entries"":[{""url"":""http://e.example/"",""title"":""Epsilon""}],""index"":1}]}]})")
        ' Gamma, with an extData object of its own, is still read. Delta's index 2 is past its
        ' single entry, so Delta is skipped, and Epsilon after it is read. Gamma and Epsilon
        ' therefore take rows 0 and 1, and no row holds Delta.
        frm.c1bRefreshURLs.PerformClick()
        Assert.AreEqual({"Gamma", "Epsilon"}, {frm.c1gStage(0, 4), frm.c1gStage(1, 4)})
        Assert.AreEqual(-1, frm.c1gStage.FindRow("Delta", 0, 4, True, True, False))
    End Sub

    <Test>
    Public Sub J9_CurrentPageIsFiledByDrag1AndReadLater()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        ' DisplayedPage is set directly as the page being tracked. Top and Left of -1 match what
        ' the reset in J14 leaves.
        SetField(frm, "DisplayedPage", New frmMain.DISPLAYED_PAGE With {.Title = "Page", .Url = "http://page.example/", .Top = -1, .Left = -1})
        frm.C1Button1.PerformClick()
        ' Read Later held nothing before, so Single finds exactly the page just filed.
        Assert.AreEqual("http://page.example/", clsBookmarkManager.Instance.GetPrimeBookmarks(3).Single().Url)

        Dim shown As Integer = frm.ActiveStage
        ' Dragging from C1Button3 onto the Work cell files the displayed page at that folder's top
        ' level.
        Drag(Place(frm.C1Button3, New Point(10, 10)), CellAt(frm.c1gBookmarks, 0, 4))
        Dim filed As clsBookmark = clsBookmarkManager.Instance.GetPrimeBookmarks(work.FolderId).Single()
        Assert.AreEqual({"Page", "http://page.example/", 0}, {filed.Title, filed.Url, filed.ParentId})
        ' A drop made before Timer2's three seconds leaves the layout as it is.
        Pump(3500)
        Assert.AreEqual(shown, frm.ActiveStage)
        MainWindow()
    End Sub

    <Test>
    Public Sub J10_SearchOpensTheCategoryAddressesWithTheQuery()
        Dim frm As frmMain = MainWindow()
        frm.c1TSearch.Text = "red shoes"
        ' All three addresses are prepared up front, though this search opens only the two engines
        ' of the Search category. AreEquivalent allows them in either order.
        Expect("https://duckduckgo.com/?q=red+shoes", "https://www.bing.com/search?q=red+shoes", "https://www.ebay.com/sch/i.html?_nkw=%22red+shoes%22")
        frm.c1BSearch.PerformClick()
        CollectionAssert.AreEquivalent({"https://duckduckgo.com/?q=red+shoes", "https://www.bing.com/search?q=red+shoes"}, OpenedAddresses(2))

        ' Empties the log so only the link clicks' addresses are counted.
        File.WriteAllText(TestRunner.OpenedLog, "")
        ' Between them, the four handlers open only the shop search, with the query wrapped in %22
        ' quotes.
        Invoke(frm, "LinkLabel1_LinkClicked", frm.LinkLabel1, Nothing)
        Invoke(frm, "LinkLabel7_LinkClicked", frm.LinkLabel7, Nothing)
        Invoke(frm, "LinkLabel4_LinkClicked", frm.LinkLabel4, Nothing)
        Invoke(frm, "LinkLabel6_LinkClicked", frm.LinkLabel6, Nothing)
        Assert.AreEqual({"https://www.ebay.com/sch/i.html?_nkw=%22red+shoes%22"}, OpenedAddresses(1))
        Assert.AreEqual({Color.Red, Color.Red, Color.Blue}, {frm.LinkLabel1.LinkColor, frm.LinkLabel7.LinkColor, frm.LinkLabel3.LinkColor})

        ' A Tags folder in prime folder 1 holds a bookmark with TEST where the query goes.
        Bookmark("Tagged", "https://tags.example/?q=TEST", 0, Bookmark("Tags", Nothing, 1).Id)
        File.WriteAllText(TestRunner.OpenedLog, "")
        Expect("https://tags.example/?q=%22red+shoes%22")
        ' After the Tags link, a search opens that bookmark alone, with TEST replaced by the
        ' quoted, plus-joined query.
        Invoke(frm, "llbTags_LinkClicked", frm.llbTags, Nothing)
        frm.c1BSearch.PerformClick()
        Assert.AreEqual({"https://tags.example/?q=%22red+shoes%22"}, OpenedAddresses(1))
    End Sub

    <Test>
    Public Sub J11_SettingsAreSavedInTheRegistryAndCancelRestoresOpacity()
        Dim frm As frmMain = MainWindow()
        ' The dialog closes itself through C1Button1, so the answer returns None to leave its
        ' result alone.
        Answering(Sub() frm.C1Button10.PerformClick(),
                  Function(dialog)
                      Dim settings As frmSettings = dialog
                      settings.txtUsername.Text = "ann"
                      settings.txtPassword.Text = "secret"
                      settings.txtEmail.Text = "ann@example.com"
                      settings.chkPassword.Checked = True
                      settings.tbxNewPass160.Text = "pw"
                      settings.OpacityTrackBar.Value = 50
                      settings.C1Button1.PerformClick()
                      Return DialogResult.None
                  End Function)
        Dim key As RegistryKey = ProgramKey()
        ' Each value is compared as text, so the check box is stored as "True" and the trackbar's
        ' 50 as "50".
        Assert.AreEqual({"ann", "secret", "ann@example.com", "True", "pw", "50"},
                        {"smUser", "smPass", "smEmail", "s160Chk", "s160Pass", "Opacity"}.Select(Function(name) key.GetValue(name).ToString))

        Dim shown As Double = frm.Opacity
        Answering(Sub() frm.C1Button10.PerformClick(),
                  Function(dialog)
                      Dim settings As frmSettings = dialog
                      ' Raising Scroll by hand previews the new opacity on the main window at
                      ' once: 20 gives 0.3, as the stored 50 gives 0.6 in J14.
                      settings.OpacityTrackBar.Value = 20
                      Invoke(settings, "OpacityTrackBar_Scroll", settings.OpacityTrackBar, EventArgs.Empty)
                      Assert.AreEqual(0.3, frm.Opacity, 0.01)
                      ' C1Button2 closes without saving, so the earlier opacity returns and the
                      ' stored value stays 50.
                      settings.C1Button2.PerformClick()
                      Return DialogResult.None
                  End Function)
        Assert.AreEqual(shown, frm.Opacity, 0.01)
        ' Read anew: under Mono, closing a key (as the dialog does) drops every open key of its path.
        Assert.AreEqual(50, ProgramKey().GetValue("Opacity"))
    End Sub

    ''' <summary>
    ''' Stands in for the web browser that loaded the result page, its document and the document's
    ''' elements: no element is named "status", and the page's text is the XML.
    ''' </summary>
    Public Class DownloadedPage
        ''' <summary>
        ''' Holds the page text that the download handler reads as the result.
        ''' </summary>
        Public Property DocumentText As String
        ''' <summary>
        ''' Document and All both return the object itself, so any chain of those two properties
        ''' ends on this same object.
        ''' </summary>
        Public ReadOnly Property Document As DownloadedPage = Me
        Public ReadOnly Property All As DownloadedPage = Me
        ''' <summary>
        ''' No name matches an element; each lookup gives an empty array.
        ''' </summary>
        Public Function GetElementsByName(ByVal name As String) As HtmlElement()
            Return {}
        End Function
    End Class

    <Test>
    Public Sub J12_CloudMarkersUploadXmlIsWhatDownloadRestores()
        Dim frm As frmMain = MainWindow()
        ' The button's dialog: its web form has no engine under Mono, so Upload navigates nowhere.
        Assert.AreEqual({"CloudMarkers"}, Answering(Sub() frm.c1bSocialMarkers.PerformClick(),
                                                    Function(dialog)
                                                        Dim cloud As frmCloudMarkers = dialog
                                                        cloud.radUpload.Checked = True
                                                        cloud.btnOK.PerformClick()
                                                        ' The form page is filled and submitted; the dialog waits for the result page.
                                                        Invoke(cloud, "OnUploadPageLoaded", Field(cloud, "myBrowser"), New WebBrowserDocumentCompletedEventArgs(New Uri("https://www.bookmark-cloud.example/snm-interface/postform.htm")))
                                                        Assert.IsTrue(cloud.Visible)
                                                        cloud.btnCancel.PerformClick()
                                                        Return DialogResult.None
                                                    End Function))
        MainWindow()
        Dim key As RegistryKey = ProgramKey()
        ' Account values for the dialog to read from the program key.
        key.SetValue("smUser", "ann") : key.SetValue("smPass", "secret") : key.SetValue("smEmail", "ann@example.com")
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Bookmark("Home", "http://home.example/?a=1&b=2", work.FolderId)
        ' The XML is taken after Work and Home exist and before Other, so downloading it must drop
        ' Other and restore Work.
        Dim uploaded As String = clsPrimeFolderManager.Instance.GetAsXml()

        Dim other As clsPrimeFolder = UserFolder("Other", 1, 1)
        Bookmark("Gone", "http://gone.example/", other.FolderId)
        ' A reply that is no download, such as an error page, keeps the folders.
        Using cloud As New frmCloudMarkers
            ' An error page as the result yields only the connection message, answered OK.
            Assert.AreEqual({"Error connecting to the CloudMarkers web site. Do you have an Internet connection?"},
                            Answering(Sub() Invoke(cloud, "OnDownloadPageLoaded", New DownloadedPage With {.DocumentText = "<html><body>Server Error</body></html>"},
                                                   New WebBrowserDocumentCompletedEventArgs(New Uri("https://cloud.example/result"))), Reply(DialogResult.OK)))
        End Using
        Assert.AreEqual("Gone", clsBookmarkManager.Instance.GetPrimeBookmarks(other.FolderId).Single().Title)
        Using cloud As New frmCloudMarkers
            Dim said As List(Of String) = Answering(Sub() Invoke(cloud, "OnDownloadPageLoaded", New DownloadedPage With {.DocumentText = uploaded},
                                                                 New WebBrowserDocumentCompletedEventArgs(New Uri("https://cloud.example/result"))),
                                                    Reply(DialogResult.OK))
            ' The counts match the snapshot: three seeded folders plus Work make 4. Search's nine
            ' items (four folders, five bookmarks) plus Home make 10.
            Assert.AreEqual({"4 prime folders and 10 bookmarks downloaded"}, said)
        End Using
        Assert.AreEqual({"Work", Nothing}, {frm.c1gBookmarks(0, 4), frm.c1gBookmarks(1, 1)})
        Dim restored As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(0, 4)
        ' The URL's ampersand survives the XML, and the XML produced after the download equals
        ' what was uploaded.
        Assert.AreEqual("http://home.example/?a=1&b=2", clsBookmarkManager.Instance.GetPrimeBookmarks(restored.FolderId).Single().Url)
        Assert.AreEqual(uploaded, clsPrimeFolderManager.Instance.GetAsXml())
    End Sub

    <Test>
    Public Sub J13_HelpOpensTheHelpPageAndExitEndsTheProgram()
        Dim frm As frmMain = MainWindow()
        Expect("http://www.product-help.example/FAQ/tabid/233/Default.aspx")
        frm.C1Button9.PerformClick()
        Assert.AreEqual(1, OpenedAddresses(1).Length)
        ' C1Button7 ends the program, disposing the window.
        frm.C1Button7.PerformClick()
        Assert.IsTrue(frm.IsDisposed)
    End Sub

    <Test>
    Public Sub J14_TimerTracksNoBrowserHereAndFadesToTheSavedOpacity()
        ' ProgramKey calls MainWindow itself, so the key exists before 50 is stored.
        ProgramKey().SetValue("Opacity", 50)
        Dim frm As frmMain = MainWindow()
        ' The tree is made visible and the pointer sent to the screen's corner before the single
        ' tick.
        Tree.Visible = True
        Cursor.Position = New Point(0, 0)
        ' Timer1 is held, so its handler is called once by hand. It fades the window to 0.6 for
        ' the stored 50, hides the tree and resets DisplayedPage.
        Invoke(frm, "Timer1_Tick", frm.Timer1, EventArgs.Empty)
        Assert.AreEqual(0.6, frm.Opacity, 0.01)
        Assert.IsFalse(Tree.Visible)
        ' Field returns Object, so Title, Url, Top and Left are read late-bound.
        Assert.AreEqual({"", "", -1, -1}, {Field(frm, "DisplayedPage").Title, Field(frm, "DisplayedPage").Url, Field(frm, "DisplayedPage").Top, Field(frm, "DisplayedPage").Left})
        ' The licence stand-in refuses on every tick, so the strip has closed as well.
        Assert.IsTrue(frm.IsDisposed)
    End Sub
End Class
