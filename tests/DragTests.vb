' Drives drags with the real pointer against the main window and its folder tree, then checks both
' what the bookmark manager has stored and the tree it rebuilds. Node, At and DragNode turn a
' bookmark id into a point on the screen and a pressed-and-moved drag, while Stored and Titles
' read the saved state back. StagedPages writes a Firefox session file and presses the refresh and
' stage buttons so c1gStage has rows to drag. The TearDown LeaveTheStage flips the stage toggle
' back, empties c1gStage and hides the tree and folder settings windows, so each test starts from
' the bookmarks grid.
Imports System.IO

''' <summary>
''' Drags that file bookmarks (jobs J7, J8, J9), made with the real pointer: inside the folder tree,
''' from the tree onto another folder's cell, and staged pages or the current page onto an empty
''' cell (a new folder) or held on a folder until its tree opens.
''' </summary>
Public Class DragTests
    Inherits ProgramTest

    Private Shared Function Node(ByVal id As Integer) As TreeNode
        ' Find matches node Name keys at every depth, so the tree must key each node by its
        ' bookmark id's text; Single throws when no node or more than one node matches.
        Return Tree.tvFavs.Nodes.Find(id.ToString, True).Single()
    End Function

    ''' <summary>"X Y" on the screen, on the node's text.</summary>
    Private Shared Function At(ByVal n As TreeNode) As String
        ' Eight pixels in from the node's left edge and half its height down lands on the text
        ' rather than the indent. For example, bounds at (40,34) with height 16 give the tree
        ' point (48,42).
        Return Place(Tree.tvFavs, n.Bounds.Location + New Size(8, n.Bounds.Height \ 2))
    End Function

    ''' <summary>Drags a node as a hand does: a short move on it starts the drag, then on to the place.</summary>
    Private Shared Sub DragNode(ByVal n As TreeNode, ByVal toPlace As String)
        ' The 6-pixel nudge while the button is held starts the drag before the pointer leaves the
        ' node. The final 2,2 nudge gives the target a drag-over at its resting place before
        ' mouseup drops. The sleeps let the window handle each step.
        Pointer("mousemove --sync " & At(n) & " sleep 0.2 mousedown 1 sleep 0.3 mousemove_relative 6 0 sleep 0.3 mousemove " & toPlace & " sleep 0.3 mousemove_relative 2 2 sleep 0.3 mouseup 1")
    End Sub

    Private Shared Function Stored(ByVal bm As clsBookmark) As Integer()
        ' The bookmark is read back fresh by id, so the test sees the saved fields and not the
        ' object it built.
        Dim b As clsBookmark = clsBookmarkManager.Instance.GetBookmark(bm.Id)
        ' A top-level item reads {its folder id, 0}; a nested item reads {0, its parent's id}, as
        ' the assertions below expect.
        Return {b.PrimeFolderId, b.ParentId}
    End Function

    Private Shared Function Titles(ByVal folderId As Integer) As String()
        ' Only the items GetPrimeBookmarks returns for the folder, in that order.
        Return clsBookmarkManager.Instance.GetPrimeBookmarks(folderId).Select(Function(b) b.Title).ToArray()
    End Function

    ''' <summary>Shows the staging view with the pages of a Firefox session staged, one a row.</summary>
    Private Shared Function StagedPages(ParamArray titles() As String) As frmMain
        File.WriteAllText(Path.Combine(FirefoxProfile(), "sessionstore.js"), "({""windows"":[{""tabs"":[" & String.Join(",", titles.Select(
            Function(t) "{""entries"":[{""url"":""http://" & t.ToLower & ".example/"",""title"":""" & t & """}],""index"":1}")) & "]}]})")
        Dim frm As frmMain = MainWindow()
        ' Emptied first so rows left by an earlier run cannot shift the row indexes the tests drag
        ' from.
        frm.c1gStage.Rows.Count = 0
        ' c1bShowStage toggles ActiveStage; these tests stage at 0, so it is clicked only when the
        ' form is elsewhere.
        If frm.ActiveStage <> 0 Then frm.c1bShowStage.PerformClick()
        MainWindow()
        ' Refresh lists the session's pages in column 4, and staging then places them in column 1,
        ' one page to a row, in the order of the titles.
        frm.c1bRefreshURLs.PerformClick()
        frm.c1bStageURLs.PerformClick()
        Return frm
    End Function

    <TearDown>
    Public Sub LeaveTheStage()
        Dim frm As frmMain = MainWindow()
        ' Undoes StagedPages' toggle, clicking only when the form was left at 0.
        If frm.ActiveStage = 0 Then frm.c1bShowStage.PerformClick()
        frm.c1gStage.Rows.Count = 0
        Tree.Visible = False
        FolderSettings.Visible = False
        MainWindow()
    End Sub

    <Test>
    Public Sub TreeBookmarkDroppedOnAFolderNestsAndOnABookmarkBecomesItsSibling()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Dim docs As clsBookmark = Bookmark("Docs", Nothing, work.FolderId)
        Dim spec As clsBookmark = Bookmark("Spec", "http://spec.example/", 0, docs.Id)
        Dim home As clsBookmark = Bookmark("Home", "http://home.example/", work.FolderId)
        Dim blog As clsBookmark = Bookmark("Blog", "http://blog.example/", work.FolderId)
        ' Clicking Work's cell (0,4) opens its tree. ExpandAll gives the nested nodes visible
        ' bounds to aim at.
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 1")
        Tree.tvFavs.ExpandAll()

        ' Home dropped on Docs, a folder since it has no URL, nests after Spec: its folder id
        ' becomes 0 and its parent becomes Docs.
        DragNode(Node(home.Id), At(Node(docs.Id)))
        Assert.AreEqual({0, docs.Id}, Stored(home))
        Assert.AreEqual("Docs(Spec,Home),Blog", TreeTitles(Tree.tvFavs.Nodes))

        Tree.tvFavs.ExpandAll()
        ' Spec dropped on Blog, a top-level bookmark, becomes Blog's sibling at the top. Blog
        ' dropped on Home then joins Home inside Docs.
        DragNode(Node(spec.Id), At(Node(blog.Id)))
        Assert.AreEqual({work.FolderId, 0}, Stored(spec))
        DragNode(Node(blog.Id), At(Node(home.Id)))
        Assert.AreEqual({0, docs.Id}, Stored(blog))
        Assert.AreEqual("Docs(Home,Blog),Spec", TreeTitles(Tree.tvFavs.Nodes))
        ' ShowTree rebuilds the tree from stored data, so the same titles show that the order was
        ' saved and not only drawn.
        Tree.ShowTree()
        Assert.AreEqual("Docs(Home,Blog),Spec", TreeTitles(Tree.tvFavs.Nodes))

        ' A folder dropped inside itself stays; dropped elsewhere, it keeps its items.
        Tree.tvFavs.ExpandAll()
        ' Docs dropped onto its own child is refused and keeps its top-level place.
        DragNode(Node(docs.Id), At(Node(home.Id)))
        Assert.AreEqual({work.FolderId, 0}, Stored(docs))
        ' Dropped on Spec, Docs moves after it and carries Home and Blog along.
        DragNode(Node(docs.Id), At(Node(spec.Id)))
        Assert.AreEqual("Spec,Docs(Home,Blog)", TreeTitles(Tree.tvFavs.Nodes))

        ' A new folder, and a copy pasted above it, take drops.
        Tree.tvFavs.SelectedNode = Node(spec.Id)
        ' Answering clicks New Folder and types "Later" into the prompt; the new folder becomes
        ' Nodes(0).
        Answering(Sub() Tree.NewFolderToolStripMenuItem.PerformClick(), Typing("Later"))
        DragNode(Node(spec.Id), At(Tree.tvFavs.Nodes(0)))
        Tree.tvFavs.SelectedNode = Node(blog.Id)
        Tree.CopyToolStripMenuItem.PerformClick()
        Tree.tvFavs.SelectedNode = Tree.tvFavs.Nodes(0)
        ' Pasting with Later selected puts the copy of Blog above it, so the copy becomes
        ' Nodes(0).
        Tree.PasteToolStripMenuItem.PerformClick()
        Tree.tvFavs.ExpandAll()
        ' Nodes(0) is now that copy, a bookmark, so Home lands after it at the top level and
        ' leaves the original Blog alone in Docs.
        DragNode(Node(home.Id), At(Tree.tvFavs.Nodes(0)))
        Tree.ShowTree()
        Assert.AreEqual("Blog,Home,Later(Spec),Docs(Blog)", TreeTitles(Tree.tvFavs.Nodes))
    End Sub

    <Test>
    Public Sub TreeBookmarkDroppedOnAnotherFolderCellMovesToItsTopLevel()
        Dim frm As frmMain = MainWindow()
        Dim play As clsPrimeFolder = UserFolder("Play", 0, 4)
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 6)
        Dim docs As clsBookmark = Bookmark("Docs", Nothing, work.FolderId)
        Dim spec As clsBookmark = Bookmark("Spec", "http://spec.example/", 0, docs.Id)
        ' Clicking Work's cell (0,6) opens Work's tree, which holds Docs and Spec.
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 6) & " click 1")
        Tree.tvFavs.ExpandAll()
        ' A nested bookmark dropped on Play's cell leaves Docs for Play's top level, and the tree
        ' window closes.
        DragNode(Node(spec.Id), CellAt(frm.c1gBookmarks, 0, 4))
        Assert.AreEqual({play.FolderId, 0}, Stored(spec))
        Assert.IsFalse(Tree.Visible)
        Assert.AreEqual({"Spec"}, Titles(play.FolderId))
    End Sub

    <Test>
    Public Sub StagedPagesDroppedOnAnEmptyCellMakeANewFolder()
        Dim frm As frmMain = StagedPages("Alpha", "Beta", "Gamma")
        ' Clicking column 0 of rows 0 and 2 picks Alpha and Gamma, so the drag from row 0 carries
        ' both and leaves Beta.
        Pointer("mousemove --sync " & CellAt(frm.c1gStage, 0, 0) & " click 1 mousemove --sync " & CellAt(frm.c1gStage, 2, 0) & " click 1")
        Drag(CellAt(frm.c1gStage, 0, 1), CellAt(frm.c1gBookmarks, 1, 5))
        Assert.IsTrue(FolderSettings.Visible)
        ' FolderID -1 marks a new folder, to be made at the row and column of the empty cell.
        Assert.AreEqual({-1, 1, 5}, {FolderSettings.FolderID, FolderSettings.RowPos, FolderSettings.ColPos})
        FolderSettings.c1FolderName.Text = "News"
        FolderSettings.c1BSaveExit.PerformClick()
        Dim news As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(1, 5)
        Assert.AreEqual("News", frm.c1gBookmarks(1, 5))
        Assert.AreEqual({"Alpha", "Gamma"}, Titles(news.FolderId))
        ' Both filed rows are emptied in columns 1 and 2, while unpicked Beta stays staged.
        Assert.AreEqual({Nothing, Nothing, "Beta", Nothing}, {frm.c1gStage(0, 1), frm.c1gStage(0, 2), frm.c1gStage(1, 1), frm.c1gStage(2, 1)})

        ' Cancelled once, then dropped again.
        Drag(CellAt(frm.c1gStage, 1, 1), CellAt(frm.c1gBookmarks, 1, 6))
        ' Cancelling leaves Beta staged, so the same drag can be made again.
        Press(FolderSettings.c1BCancel)
        Drag(CellAt(frm.c1gStage, 1, 1), CellAt(frm.c1gBookmarks, 1, 6))
        FolderSettings.c1FolderName.Text = "Later"
        FolderSettings.c1BSaveExit.PerformClick()
        Assert.AreEqual({"Beta"}, Titles(clsPrimeFolderManager.Instance.GetPrimeFolder(1, 6).FolderId))
        Assert.IsNull(frm.c1gStage(1, 1))

        ' A found page, not staged, from column 4.
        frm.c1bRefreshURLs.PerformClick()
        ' Gamma is dragged from the found list in column 4 without being staged; its columns 4 and
        ' 5 are emptied while Alpha and Beta remain found.
        Drag(CellAt(frm.c1gStage, 2, 4), CellAt(frm.c1gBookmarks, 1, 7))
        FolderSettings.c1FolderName.Text = "Found"
        FolderSettings.c1BSaveExit.PerformClick()
        Assert.AreEqual({"Gamma"}, Titles(clsPrimeFolderManager.Instance.GetPrimeFolder(1, 7).FolderId))
        Assert.AreEqual({"Alpha", "Beta", Nothing, Nothing}, {frm.c1gStage(0, 4), frm.c1gStage(1, 4), frm.c1gStage(2, 4), frm.c1gStage(2, 5)})
    End Sub

    <Test>
    Public Sub StagedPageHeldOnAFolderOpensItsTreeAndIsFiledThere()
        Dim frm As frmMain = StagedPages("Alpha", "Beta")
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Bookmark("Home", "http://home.example/", work.FolderId)
        ' Timer1 opens the folder a drag rests on, but its licence check would close the window
        ' here, so the test's own timer makes that step of the hover while the drag rests.
        Using hover As New Timer With {.Interval = 1500}
            ' The handler opens the folder only while the tree is hidden, so the tree opens once
            ' however many ticks fire.
            AddHandler hover.Tick, Sub() If Not Tree.Visible Then Invoke(frm, "OpenPrimeFolder", 0, 4)
            hover.Start()
            ' The pointer rests 2.5 seconds on Work's cell, long enough for the 1.5-second tick to
            ' open the tree. It then moves 60 right and 120 down onto the opened tree before
            ' dropping.
            Pointer("mousemove --sync " & CellAt(frm.c1gStage, 1, 1) & " sleep 0.2 mousedown 1 sleep 0.3 mousemove " & CellAt(frm.c1gBookmarks, 0, 4) &
                    " sleep 2.5 mousemove_relative 60 120 sleep 0.3 mousemove_relative 2 2 sleep 0.3 mouseup 1")
        End Using
        Assert.IsTrue(Tree.Visible)
        Assert.AreEqual("Home,Beta", TreeTitles(Tree.tvFavs.Nodes))
        Dim beta As clsBookmark = clsBookmarkManager.Instance.GetPrimeBookmarks(work.FolderId).Single(Function(b) b.Title = "Beta")
        Assert.AreEqual({"http://beta.example/", "Beta"}, {beta.Url, Node(beta.Id).Text})
        ' Only Beta's row is emptied; Alpha stays staged.
        Assert.AreEqual({"Alpha", Nothing, Nothing}, {frm.c1gStage(0, 1), frm.c1gStage(1, 1), frm.c1gStage(1, 2)})
    End Sub

    <Test>
    Public Sub Drag1HeldWidensTheStripForTheDropAndShrinksItAfter()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 5, 2)
        SetField(frm, "DisplayedPage", New frmMain.DISPLAYED_PAGE With {.Title = "Page", .Url = "http://page.example/", .Top = -1, .Left = -1})
        ' Splits the "X Y" string into its x and y parts.
        Dim strip() As String = CellAt(frm.c1gBookmarks, 0, 2).Split(" "c)
        ' Row 5 of the wider grid, 17 pixels a row below the strip's row; Timer1 is held meanwhile.
        Using hold As New Timer With {.Interval = 20}
            ' Every 20 ms Timer1 is switched off again, however often the form turns it back on.
            AddHandler hold.Tick, Sub() frm.Timer1.Enabled = False
            hold.Start()
            ' The drag starts on C1Button3 and rests 3.5 seconds on the strip cell so the strip
            ' widens. It then drops 5 rows of 17 pixels lower, onto Work at row 5; for example, a
            ' strip at y 200 gives 285.
            Pointer("mousemove --sync " & Place(frm.C1Button3, New Point(10, 10)) & " sleep 0.2 mousedown 1 sleep 0.3 mousemove " & String.Join(" ", strip) &
                    " sleep 3.5 mousemove " & strip(0) & " " & (CInt(strip(1)) + 5 * 17) & " sleep 0.3 mousemove_relative 2 2 sleep 0.3 mouseup 1")
        End Using
        MainWindow()
        Assert.AreEqual({"Page"}, Titles(work.FolderId))
        ' After the drop the form is back at Show1, the narrow strip.
        Assert.AreEqual(CInt(CalsaVelState.Show1), frm.ActiveStage)
    End Sub

    <Test>
    Public Sub CurrentPageDroppedOnAnEmptyCellMakesANewFolder()
        Dim frm As frmMain = MainWindow()
        SetField(frm, "DisplayedPage", New frmMain.DISPLAYED_PAGE With {.Title = "Page", .Url = "http://page.example/", .Top = -1, .Left = -1})
        ' The current page dragged from C1Button3 onto the empty cell (0,5) asks for a new folder
        ' there.
        Drag(Place(frm.C1Button3, New Point(10, 10)), CellAt(frm.c1gBookmarks, 0, 5))
        MainWindow()
        Assert.IsTrue(FolderSettings.Visible)
        Assert.AreEqual({-1, 0, 5}, {FolderSettings.FolderID, FolderSettings.RowPos, FolderSettings.ColPos})
        FolderSettings.c1FolderName.Text = "Pages"
        FolderSettings.c1BSaveExit.PerformClick()
        Dim filed As clsBookmark = clsBookmarkManager.Instance.GetPrimeBookmarks(clsPrimeFolderManager.Instance.GetPrimeFolder(0, 5).FolderId).Single()
        ' The page is filed at the new folder's top level, with parent 0.
        Assert.AreEqual({"Page", "http://page.example/", 0}, {filed.Title, filed.Url, filed.ParentId})
    End Sub
End Class
