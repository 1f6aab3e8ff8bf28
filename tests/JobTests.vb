Imports System.IO
Imports Microsoft.Win32

''' <summary>One test for each job of shared/JOBS.md, through the program's own forms and classes.</summary>
Public Class JobTests
    Inherits ProgramTest

    ''' <summary>Names of the top-level windows on the test display.</summary>
    Private Shared Function WindowNames() As List(Of String)
        Dim info As New ProcessStartInfo("xwininfo", "-root -children") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using xwininfo As Process = Process.Start(info)
            Return xwininfo.StandardOutput.ReadToEnd().Split(ChrW(10)).Where(Function(l) l.Contains("""")).Select(Function(l) l.Split(""""c)(1)).ToList()
        End Using
    End Function

    <Test>
    Public Sub J1_StartShowsTheStripThenTheLicenceClosesIt()
        Dim frm As frmMain = MainWindow()
        Assert.AreEqual(CInt(CalsaVelState.Show1), frm.ActiveStage)
        Assert.AreEqual(18, frm.c1gBookmarks.Height)
        Assert.AreEqual("Search,Read Later,Opened", String.Join(",", frm.c1gBookmarks(0, 0), frm.c1gBookmarks(0, 1), frm.c1gBookmarks(0, 2)))
        Assert.AreEqual(Color.FromArgb(-6697729), frm.c1gBookmarks.GetCellStyle(0, 0).BackColor)
        Assert.IsTrue(frm.c1gBookmarks.GetCellStyle(0, 0).Font.Bold)
        Assert.IsTrue(Tree.IsHandleCreated And Not Tree.Visible And FolderSettings.IsHandleCreated And Not FolderSettings.Visible)

        ' The executable itself: its window appears, then the licence stand-in refuses and it ends.
        Dim before As Integer = WindowNames().Where(Function(n) n = frm.Text).Count()
        Dim seen As Boolean = False
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CalsaVel.exe") & """") With {.UseShellExecute = False})
            While Not program.WaitForExit(10)
                seen = seen Or WindowNames().Where(Function(n) n = frm.Text).Count() > before
                Assert.Less((Now - program.StartTime).TotalSeconds, 60)
            End While
            Assert.IsTrue(seen)
            Assert.AreEqual(0, program.ExitCode)
        End Using
    End Sub

    <Test>
    Public Sub J2_LayoutsToggleBetweenStripGridsStageAndTray()
        Dim frm As frmMain = MainWindow()
        frm.C1Button2.PerformClick()
        Assert.AreEqual({2, 172, 257}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.Height})
        frm.C1Button2.PerformClick()
        Assert.AreEqual({1, 344, 427}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.Height})
        frm.C1Button2.PerformClick()
        Assert.AreEqual({3, 18, "Show 80"}, {frm.ActiveStage, frm.c1gBookmarks.Height, frm.C1Button2.Text})

        frm.c1bShowStage.PerformClick()
        Assert.IsTrue(frm.ActiveStage = 0 And frm.Height = 470 And frm.pnlStageButtons.Visible And Not frm.Panel1.Visible)
        frm.c1bShowStage.PerformClick()
        Assert.AreEqual(3, frm.ActiveStage)

        frm.C1Button4.PerformClick()
        Assert.IsTrue(Not frm.Visible And frm.NotifyIcon1.Visible)
        Invoke(frm, "NotifyIcon1_MouseDoubleClick", frm.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.IsTrue(frm.Visible And frm.ActiveStage = 3)
        frm.ShowToolStripMenuItem.PerformClick()
        Assert.IsFalse(frm.Visible)
        frm.ShowToolStripMenuItem.PerformClick()
        Assert.IsTrue(frm.Visible)

        ' The Ctrl+Shift hotkey: hides the strip, shows it again, and a quick second press stages.
        Dim hotkey As Message = Message.Create(frm.Handle, &H312, New IntPtr(CInt(Field(frm, "hotkeyID"))), IntPtr.Zero)
        SetField(frm, "Stage1Time", Now.AddMinutes(-1))
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(4, frm.ActiveStage)
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(3, frm.ActiveStage)
        Invoke(frm, "WndProc", hotkey)
        Assert.AreEqual(0, frm.ActiveStage)
        MainWindow()

        frm.ExitToolStripMenuItem.PerformClick()
        Assert.IsTrue(frm.IsDisposed)
    End Sub

    <Test>
    Public Sub J3_NewPrimeFolderFromAnEmptyCell()
        Dim frm As frmMain = MainWindow()
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 5) & " click 3")
        Assert.IsTrue(FolderSettings.Visible)
        Assert.AreEqual({-1, 0, 5}, {FolderSettings.FolderID, FolderSettings.RowPos, FolderSettings.ColPos})

        FolderSettings.c1FolderName.Text = "News"
        Answering(Sub() FolderSettings.c1BBackColor.PerformClick(), Reply(DialogResult.OK))
        Answering(Sub() FolderSettings.C1Button1.PerformClick(), Reply(DialogResult.OK))
        FolderSettings.c1BSaveExit.PerformClick()

        Dim folder As clsPrimeFolder = clsPrimeFolderManager.Instance.GetPrimeFolder(0, 5)
        Assert.AreEqual({"News", CStr(Color.Black.ToArgb)}, {folder.FolderName, folder.BackColor})
        Assert.AreEqual(clsPrimeFolder.FolderTypes.User, folder.FolderType)
        Assert.AreEqual("News", frm.c1gBookmarks(0, 5))
        Assert.AreEqual(Color.Black.ToArgb, frm.c1gBookmarks.GetCellStyle(0, 5).BackColor.ToArgb)
        Assert.AreEqual(MakeFont(folder.FolderFont).Name, frm.c1gBookmarks.GetCellStyle(0, 5).Font.Name)
        Assert.IsFalse(FolderSettings.Visible)
    End Sub

    <Test>
    Public Sub J4_EditAndDeleteAPrimeFolder()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Bookmark("Docs", Nothing, work.FolderId)

        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 3")
        Assert.AreEqual({work.FolderId, "Work"}, {FolderSettings.FolderID, FolderSettings.c1FolderName.Text})
        FolderSettings.c1FolderName.Text = "Jobs"
        FolderSettings.c1BSaveExit.PerformClick()
        Assert.AreEqual("Jobs", frm.c1gBookmarks(0, 4))
        clsPrimeFolderManager.Instance.Release()
        Assert.AreEqual("Jobs", clsPrimeFolderManager.Instance.GetPrimeFolder(work.FolderId).FolderName)

        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 4) & " click 3")
        Dim asked As List(Of String) = Answering(Sub() FolderSettings.btnClear.PerformClick(), Reply(DialogResult.Yes))
        StringAssert.Contains("'Jobs'", asked.Single())
        Assert.IsNull(frm.c1gBookmarks(0, 4))
        Assert.IsEmpty(clsBookmarkManager.Instance.GetPrimeBookmarks(work.FolderId))
        Assert.Throws(Of System.Data.DataException)(Sub() Call New clsPrimeFolder().Load(work.FolderId))
    End Sub

    <Test>
    Public Sub J5_MovePrimeFolderOnlyOntoAnEmptyCell()
        Dim frm As frmMain = MainWindow()
        Dim work As clsPrimeFolder = UserFolder("Work", 0, 4)
        Drag(CellAt(frm.c1gBookmarks, 0, 4), CellAt(frm.c1gBookmarks, 0, 6))
        Assert.AreEqual({Nothing, "Work"}, {frm.c1gBookmarks(0, 4), frm.c1gBookmarks(0, 6)})
        Dim moved As New clsPrimeFolder
        moved.Load(work.FolderId)
        Assert.AreEqual({0, 6}, {moved.Row, moved.Column})

        Dim refused As List(Of String) = Answering(Sub() Drag(CellAt(frm.c1gBookmarks, 0, 6), CellAt(frm.c1gBookmarks, 0, 1)), Reply(DialogResult.OK))
        Assert.AreEqual({"Dropping one prime folder into another is not allowed."}, refused)
        Assert.AreEqual({"Work", "Read Later"}, {frm.c1gBookmarks(0, 6), frm.c1gBookmarks(0, 1)})

        Drag(CellAt(frm.c1gBookmarks, 0, 1), CellAt(frm.c1gBookmarks, 0, 7))
        Assert.AreEqual({"Read Later", Nothing}, {frm.c1gBookmarks(0, 1), frm.c1gBookmarks(0, 7)})
        Tree.Visible = False
    End Sub

    <Test>
    Public Sub J6_FolderTreeShowsNestedBookmarksInSortOrder()
        Dim frm As frmMain = MainWindow()
        Pointer("mousemove --sync " & CellAt(frm.c1gBookmarks, 0, 0) & " click 1")
        Assert.IsTrue(Tree.Visible)
        Assert.AreEqual(1, Tree.FolderID)
        Assert.AreEqual("Search(DuckDuckGo,Bing),Shop(eBay),Social(Reddit),Wiki(Wikipedia)", TreeTitles(Tree.tvFavs.Nodes))
        Tree.Visible = False
    End Sub
End Class
