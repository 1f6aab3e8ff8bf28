Imports System.Linq
Imports CalsaVel.Utils
Imports System.Collections.Generic

Public Class frmTree
    ''' <summary>
    ''' Backing field for the one shared form that Instance hands out. Release only sets it back to
    ''' Nothing, so the next Instance call builds a fresh form.
    ''' </summary>
    Private Shared FInstance As frmTree = Nothing
    ''' <summary>
    ''' Below zero means no folder has been chosen. ShowTree then clears the tree and returns
    ''' without loading, showing or moving the form.
    ''' </summary>
    Private m_intFolderID As Integer = -1
    Public Property FolderID As Integer
        Get
            Return m_intFolderID
        End Get
        Set(value As Integer)
            m_intFolderID = value
        End Set
    End Property
    ''' <summary>
    ''' Built in Load from the form's own window handle. Its CallBackProc event can hide the popup,
    ''' and FormClosing calls ReleaseHandle on it.
    ''' </summary>
    Private WithEvents oSubclass As SubClassing
    ''' <summary>
    ''' Set to True by Timer1's tick once the pointer has stayed over a node. While it is True, the
    ''' next DragOver, MouseMove or left click in a node's expand band expands that node and clears
    ''' it.
    ''' </summary>
    Private bHovering As Boolean = False
    ''' <summary>
    ''' True only while the New Folder or Rename input dialog is open. Deactivate and MouseLeave
    ''' check it so the popup stays up behind the dialog, and HoldOpen exposes it.
    ''' </summary>
    Private bRenaming As Boolean = False
    ''' <summary>
    ''' True from the context menu's Opening event until its Closed event. While it is set,
    ''' Deactivate and MouseLeave do not hide the popup.
    ''' </summary>
    Private bOpenMenu As Boolean = False
    ''' <summary>
    ''' True only for the length of the DoDragDrop call in ItemDrag, so losing focus or the pointer
    ''' during a drag does not hide the source tree.
    ''' </summary>
    Private bDragging As Boolean = False
    ''' <summary>
    ''' Holds the selection across a dialog or a delete so it can be restored afterwards. While it
    ''' is not Nothing, Deactivate never hides the form; only ShowTree clears it.
    ''' </summary>
    Private oSelectedNode As TreeNode = Nothing
    ''' <summary>
    ''' Private, so the Instance property is the only way to get the form.
    ''' </summary>
    Private Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Creates the form lazily on first access and returns that same object afterwards. It is typed
    ''' Object, so callers must cast it or use late binding to reach frmTree members.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As Object
        Get
            If FInstance Is Nothing Then
                FInstance = New frmTree
            End If
            Return FInstance
        End Get
    End Property

    ''' <summary>
    ''' Drops only the shared reference. The form object itself is not closed or disposed here.
    ''' </summary>
    Public Sub Release()
        If Not FInstance Is Nothing Then
            FInstance = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Stops oSubclass from handling this window's messages before the window goes away.
    ''' </summary>
    Private Sub frmTree_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        oSubclass.ReleaseHandle()
    End Sub

    ''' <summary>
    ''' Reads bRenaming, so it is True only while a rename or new-folder dialog is open.
    ''' </summary>
    Public ReadOnly Property HoldOpen()
        Get
            Return bRenaming
        End Get
    End Property

    Private Sub frmTree_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Places the top-left corner 2 pixels up and left of the pointer so the pointer starts
        ' inside the popup. For example, a pointer at (500,300) gives a location of (498,298).
        Dim p = Control.MousePosition
        p.X = p.X - 2
        p.Y = p.Y - 2
        Me.Location = p
        ' Reading Me.Handle forces the window to exist, so subclassing can start from Load.
        oSubclass = New SubClassing(Me.Handle)
        oSubclass.SubClass = True

    End Sub

    ''' <summary>
    ''' Makes a node for the bookmark, places it relative to _After, rewrites the bookmark's
    ''' PrimeFolderId and ParentId to match that place, and saves it. The node's Name is the
    ''' bookmark Id as text, which every Nodes.Find in this form relies on. Passing Nothing for the
    ''' bookmark throws.
    ''' </summary>
    Private Sub AddNode(ByRef _Bookmark As clsBookmark, Optional _After As TreeNode = Nothing)
        If _Bookmark Is Nothing Then
            Throw New ArgumentException("Cannot add a tree node without a bookmark data object.")
        End If
        Dim tn As New TreeNode
        ' A bookmark with no title is shown by its URL.
        If String.IsNullOrEmpty(_Bookmark.Title) Then
            tn.Text = _Bookmark.Url
        Else
            tn.Text = _Bookmark.Title
        End If
        tn.Name = _Bookmark.Id.ToString
        ' The indexes point into ilFavs. Index 0 is used for folders and 2 for bookmarks, and the
        ' expand handler switches a node to 1.
        If _Bookmark.Type = clsBookmark.BookmarkTypes.Folder Then
            tn.ImageIndex = 0
            tn.SelectedImageIndex = 0
        ElseIf _Bookmark.Type = clsBookmark.BookmarkTypes.Bookmark Then
            tn.ImageIndex = 2
            tn.SelectedImageIndex = 2
        End If
        tn.Tag = _Bookmark
        ' With no anchor the item becomes top level: it carries the shown folder's id and ParentId
        ' 0.
        If _After Is Nothing Then
            tvFavs.Nodes.Add(tn)
            OrderBookmarks(tvFavs.Nodes)
            _Bookmark.PrimeFolderId = FolderID
            _Bookmark.ParentId = 0
        Else
            ' Dropping onto a folder nests the item inside it. Nested items get PrimeFolderId 0,
            ' so only top-level items carry the prime folder id, and children are reached through
            ' ParentId.
            If _After.Tag.Type = clsBookmark.BookmarkTypes.Folder Then
                _After.Nodes.Add(tn)
                OrderBookmarks(_After.Nodes)
                _Bookmark.PrimeFolderId = 0
                _Bookmark.ParentId = _After.Tag.Id
            Else
                If _After.Parent Is Nothing Then
                    ' The anchor is a sibling. The item goes above the anchor only if both already
                    ' share a parent and prime folder and the anchor sorts earlier; otherwise it
                    ' goes below. For example, an anchor with SortOrder 100 and a moved item with
                    ' 300 from the same folder puts the item above the anchor.
                    If _After.Tag.ParentId = _Bookmark.ParentId And _After.Tag.PrimeFolderId = _Bookmark.PrimeFolderId And _After.Tag.SortOrder < _Bookmark.SortOrder Then
                        tvFavs.Nodes.Insert(_After.Index, tn)
                    Else
                        tvFavs.Nodes.Insert(_After.Index + 1, tn)
                    End If
                    OrderBookmarks(tvFavs.Nodes)
                Else
                    If _After.Tag.ParentId = _Bookmark.ParentId And _After.Tag.PrimeFolderId = _Bookmark.PrimeFolderId And _After.Tag.SortOrder < _Bookmark.SortOrder Then
                        _After.Parent.Nodes.Insert(_After.Index, tn)
                    Else
                        _After.Parent.Nodes.Insert(_After.Index + 1, tn)
                    End If
                    OrderBookmarks(_After.Parent.Nodes)
                    
                End If
                ' A sibling takes the anchor's parent and prime folder. This is set after the
                ' insert because the comparison above reads the old values.
                _Bookmark.PrimeFolderId = _After.Tag.PrimeFolderId
                _Bookmark.ParentId = _After.Tag.ParentId
            End If
        End If
        ' Saves the new position and parent fields. ShowTree calls this for every loaded item, so
        ' loading the tree also writes to storage.
        _Bookmark.Save(False)
    End Sub

    ''' <summary>
    ''' Walks the siblings in display order and raises any SortOrder that is not above its
    ''' predecessor, so the stored order follows the tree order. Items that already rise are left
    ''' unchanged.
    ''' </summary>
    Private Sub OrderBookmarks(ByRef nodes As TreeNodeCollection)
        Dim nd, ndPrev, ndFollow As TreeNode
        Dim i As Integer
        ' With exactly two items, only the second is bumped, to the first plus 100, and saved; for
        ' example, 300 and 200, or 300 and 300, become 300 and 400.
        If nodes.Count = 2 Then
            If nodes.Item(0).Tag.SortOrder >= nodes.Item(1).Tag.SortOrder Then
                nodes.Item(1).Tag.SortOrder = nodes.Item(0).Tag.SortOrder + 100
                nodes.Item(1).Tag.Save()
            End If
        ElseIf nodes.Count > 1 Then
            For i = 1 To nodes.Count - 1
                ndPrev = nodes(i - 1)
                nd = nodes(i)
                ndFollow = Nothing
                If i + 1 < nodes.Count Then
                    ndFollow = nodes(i + 1)
                End If
                ' Example: 100, 100, 200 gives the middle item (200+100)/2 = 150. For 100, 100,
                ' 101 the gap is under 2, so the middle item becomes 120; the last item, 101, is
                ' then below 120 and has no follower, so it becomes 140.
                If ndPrev.Tag.SortOrder >= nd.Tag.SortOrder Then
                    If ndFollow Is Nothing Then
                        nd.Tag.SortOrder = ndPrev.Tag.SortOrder + 20
                        nd.Tag.Save()
                    ElseIf ndFollow.Tag.SortOrder - ndPrev.Tag.SortOrder >= 2 Then
                        nd.Tag.SortOrder = (ndFollow.Tag.SortOrder + ndPrev.Tag.SortOrder) / 2
                        nd.Tag.Save()
                    Else
                        nd.Tag.SortOrder = ndPrev.Tag.SortOrder + 20
                        nd.Tag.Save()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from storage for FolderID. Top-level bookmarks are sorted with
    ''' BookmarkComparer, and each one is followed by its nested items through LoadChildren. The
    ''' selection memory is cleared first, which lets Deactivate hide the popup again.
    ''' </summary>
    Public Sub ShowTree()
        tvFavs.Nodes.Clear()
        oSelectedNode = Nothing

        If m_intFolderID > -1 Then
            Dim pfm As clsPrimeFolderManager = clsPrimeFolderManager.Instance
            Dim oPrimeFolder As clsPrimeFolder = pfm.GetPrimeFolder(m_intFolderID)
            Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
            Dim lb As List(Of clsBookmark) = bm.GetPrimeBookmarks(m_intFolderID)
            lb.Sort(New BookmarkComparer)
            For Each b As clsBookmark In lb
                AddNode(b)
                LoadChildren(b.Id)
            Next
            ' Each call makes the popup visible and moves it to the pointer, with the same 2-pixel
            ' offset used in Load.
            If Not Me.Visible Then
                Me.Visible = True
            End If
            Dim p = Control.MousePosition
            p.X = p.X - 2
            p.Y = p.Y - 2
            Me.Location = p
        End If
    End Sub
    ''' <summary>
    ''' Finds the node for ParentId anywhere in the tree, adds that item's children under it, then
    ''' recurses into each child. If no node has that id, nothing is loaded.
    ''' </summary>
    Private Sub LoadChildren(ParentId As Integer)
        Dim strChildList As String = ""
        Dim oNodes() As TreeNode = tvFavs.Nodes.Find(ParentId.ToString, True)
        If oNodes.Length > 0 Then
            Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
            Dim lb As List(Of clsBookmark) = bm.GetChildBookmarks(ParentId)
            lb.Sort(New BookmarkComparer)
            For Each b As clsBookmark In lb
                AddNode(b, oNodes(0))
                ' All ids of this level are collected first. For children 7 and 9 the list reads
                ' "7,9", and then LoadChildren(7) and LoadChildren(9) run, so a level is complete
                ' before the next level is loaded.
                If Not String.IsNullOrEmpty(strChildList) Then
                    strChildList = strChildList & ","
                End If
                strChildList = strChildList & b.Id.ToString
            Next
            If Not String.IsNullOrEmpty(strChildList) Then
                Dim astr() As String = strChildList.Split(","c)
                For Each strId As String In astr
                    LoadChildren(Integer.Parse(strId))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Receives the messages that oSubclass passes on. On message 134 with both parameters zero,
    ''' it stops subclassing and hides the popup.
    ''' </summary>
    Private Sub oSubclass_CallBackProc(ByRef m As System.Windows.Forms.Message) Handles oSubclass.CallBackProc
        If m.Msg = 134 Then
            If m.LParam = 0 And m.WParam = 0 Then
                oSubclass.ReleaseHandle()
                Me.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The expanded node shows image 1 and goes back to image 0 on collapse, whatever image it had
    ''' before.
    ''' </summary>
    Private Sub tvFavs_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFavs.AfterExpand
        e.Node.SelectedImageIndex = 1
        e.Node.ImageIndex = 1
    End Sub


    Private Sub tvFavs_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFavs.AfterCollapse
        e.Node.SelectedImageIndex = 0
        e.Node.ImageIndex = 0
    End Sub

    ''' <summary>
    ''' Checking or unchecking a node pushes the same state down to its descendants.
    ''' </summary>
    Private Sub tvFavs_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFavs.AfterCheck
        CheckChildren(e.Node, e.Node.Checked)
    End Sub

    ''' <summary>
    ''' Assigns Checked only when it differs, so AfterCheck fires once for each changed child, and
    ''' that event carries the cascade further down from that child.
    ''' </summary>
    Private Sub CheckChildren(ByRef _node As TreeNode, ByVal _checked As Boolean)
        Dim nd As TreeNode = _node.FirstNode
        Do While nd IsNot Nothing
            If Not nd.FirstNode Is Nothing Then

                CheckChildren(nd.FirstNode, _checked)
            End If
            If nd.Checked <> _checked Then
                nd.Checked = _checked
            End If
            nd = nd.NextNode
        Loop
    End Sub


    ''' <summary>
    ''' Selects the node under the pointer for any mouse button, so a right click makes the context
    ''' menu act on the node that was clicked.
    ''' </summary>
    Private Sub tvFavs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvFavs.MouseDown

        Dim p As New Point(e.X, e.Y)
        Dim tn As TreeNode = tvFavs.GetNodeAt(p)
        If tn IsNot Nothing Then
            tvFavs.SelectedNode = tn
        End If

    End Sub

    ''' <summary>
    ''' Accepts only the application's own DragInfo format. Other data leaves the drop effect at its
    ''' default, so DragDrop is not raised for it.
    ''' </summary>
    Private Sub tvFavs_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvFavs.DragEnter
        If e.Data.GetDataPresent("CalsaVel.DragInfo") Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub
    ''' <summary>
    ''' Removes the node(s) from the tree.
    ''' </summary>
    ''' <param name="_key"></param>
    ''' <remarks></remarks>
    Private Sub RemoveByKey(ByVal _key As String)
        ' Searches every depth, since several nodes can share an id key.
        Dim tnDList As TreeNode() = tvFavs.Nodes.Find(_key, True)
        Dim tnD As TreeNode
        For Each tnD In tnDList
            tnD.Parent.Nodes.Remove(tnD)
        Next

    End Sub

    ''' <summary>
    ''' Converts the screen point with the form's PointToClient. The node found there becomes the
    ''' anchor for AddNode, and no node means the item goes to the top level.
    ''' </summary>
    Private Sub tvFavs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvFavs.DragDrop
        Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
        Dim p As New Point(e.X, e.Y)
        Dim p2 As Point = PointToClient(p)
        Dim tn As TreeNode = tvFavs.GetNodeAt(p2)
        Dim bm2 As clsBookmark = Nothing
        If Not IsNothing(tn) Then
            bm2 = bm.GetBookmark(Integer.Parse(tn.Name))
        End If
        Dim di As DragInfo = e.Data.GetData("CalsaVel.DragInfo")
        If di Is Nothing Then
            Exit Sub
        End If
        ' Nothing happens when the payload has neither bookmarks nor a prime folder id.
        If di.Bookmarks.Count = 0 And di.PrimeFolderId = 0 Then
            Exit Sub
        End If
        Select Case di.Source
            ' A single bookmark from outside the tree is stored first with AddBookmark, then
            ' placed with AddNode, which saves it again with its new parent fields.
            Case DragInfo.DragSource.Drag1Bookmark
                bm.AddBookmark(di.Bookmarks(0), False)
                AddNode(di.Bookmarks(0), tn)

                'Drag and drop from the staging control
            Case DragInfo.DragSource.StagedBookmark
                ' Each staged bookmark is stored and placed. Then every grid row holding that
                ' title is cleared: each row holds two entries, with check column 0 and content
                ' columns 1 and 2, and check column 3 and content columns 4 and 5.
                For Each b As clsBookmark In di.Bookmarks
                    bm.AddBookmark(b, False)
                    AddNode(b, tn)
                    For h = 0 To frmMain.c1gStage.Rows.Count - 1
                        If frmMain.c1gStage(h, 1) = b.Title Then
                            frmMain.c1gStage.SetCellCheck(h, 0, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, h, 1)
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, h, 2)
                        ElseIf frmMain.c1gStage(h, 4) = b.Title Then
                            frmMain.c1gStage.SetCellCheck(h, 3, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, h, 4)
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, h, 5)
                        End If
                    Next
                Next

            ' A move inside this tree removes every existing node for the id and re-adds it at the
            ' drop point with its stored children. AddNode saves the new parent fields, so
            ' AddBookmark is not called here. An item dropped on itself or inside itself stays.
            Case DragInfo.DragSource.TreeBookmark
                For Each b As clsBookmark In di.Bookmarks
                    Dim up As TreeNode = tn
                    While up IsNot Nothing AndAlso up.Name <> b.Id.ToString
                        up = up.Parent
                    End While
                    If up IsNot Nothing Then Continue For
                    Dim orig() As TreeNode = tvFavs.Nodes.Find(b.Id.ToString, True)
                    For Each d As TreeNode In orig
                        d.Remove()
                    Next
                    AddNode(b, tn)
                    LoadChildren(b.Id)
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Hover-to-expand while dragging. The first DragOver on a collapsed node starts Timer1 (1500
    ''' ms); after its tick sets bHovering, the next DragOver expands the node under the pointer and
    ''' stops the timer.
    ''' </summary>
    Private Sub tvFavs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvFavs.DragOver
        Dim p As New Point(e.X, e.Y)
        Dim p2 As Point = PointToClient(p)
        Dim tn As TreeNode = tvFavs.GetNodeAt(p2)
        If Not IsNothing(tn) Then
            If bHovering Then
                tn.Expand()
                Timer1.Enabled = False
                bHovering = False
            ElseIf Not tn.IsExpanded Then
                Timer1.Enabled = True
            End If
        End If
        ' Text drags get the Copy effect here. DragInfo drags keep the effect set in DragEnter.
        If e.Data.GetDataPresent(System.Windows.Forms.DataFormats.Text) = True Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Builds the drag payload from every checked, unlocked bookmark, falling back to the node
    ''' being dragged. DoDragDrop does not return until the drop ends, so bDragging covers the whole
    ''' drag.
    ''' </summary>
    Private Sub tvFavs_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvFavs.ItemDrag
        Dim tn As TreeNode = CType(e.Item, TreeNode)
        If tn IsNot Nothing Then
            tvFavs.SelectedNode = tn
        End If


        Dim di As New DragInfo
        di.Source = DragInfo.DragSource.TreeBookmark
        Dim strIdList As String

        For Each tnTree As TreeNode In tvFavs.Nodes
            strIdList = GetCheckedNodeNames(tnTree)
            Dim astr() As String
            astr = New String() {","}
            ' RemoveEmptyEntries discards the empty result from a root with nothing checked.
            astr = strIdList.Split(astr, StringSplitOptions.RemoveEmptyEntries)
            For Each strId As String In astr
                Dim ibm As Integer = Integer.Parse(strId)
                Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
                Dim bkm As clsBookmark = bm.GetBookmark(ibm)
                If Not IsNothing(bkm) AndAlso Not bkm.Locked Then
                    di.Bookmarks.Add(bkm)
                End If
            Next
        Next

        ' Locked items are left out. If every checked item is locked, the list stays empty and the
        ' selected node is tried instead.
        If di.Bookmarks.Count = 0 Then
            If Not tvFavs.SelectedNode Is Nothing Then
                Dim ibm As Integer = Integer.Parse(tvFavs.SelectedNode.Name)
                Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
                Dim bkm As clsBookmark = bm.GetBookmark(ibm)
                If Not IsNothing(bkm) AndAlso Not bkm.Locked Then
                    di.Bookmarks.Add(bkm)
                End If
            End If
        End If
        
        ' No drag starts unless at least one unlocked bookmark was found.
        If di.Bookmarks.Count > 0 Then
            bDragging = True
            tvFavs.DoDragDrop(di, DragDropEffects.Copy)
            bDragging = False
        End If
    End Sub

    ''' <summary>
    ''' Returns a comma list of the names of checked nodes in this subtree, parent before children,
    ''' or an empty string if none are checked. For example, a checked folder 5 with a checked child
    ''' 8 and an unchecked child 9 gives "5,8".
    ''' </summary>
    Private Function GetCheckedNodeNames(ByVal _node As TreeNode) As String
        Dim strIdList As String = ""
        If _node.Checked Then
            strIdList = _node.Name
        End If
        'Did we get checked nodes from the child nodes?
        If _node.Nodes.Count > 0 Then
            For Each tnChild As TreeNode In _node.Nodes
                Dim strIdListFromChild = GetCheckedNodeNames(tnChild)
                If Not String.IsNullOrEmpty(strIdListFromChild) Then
                    If Not String.IsNullOrEmpty(strIdList) Then
                        strIdList &= ","
                    End If
                    strIdList &= strIdListFromChild
                End If
            Next
        End If
        Return strIdList
    End Function

    ''' <summary>
    ''' Opens every checked item, or the selected node if nothing is checked. The loop can leave
    ''' extra commas, such as "5,,", which GatherBookmarks drops when it splits the list.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim strIdList As String = ""
        Dim strId As String = ""
        'Get all of the checked nodes, and the currently selected node
        For Each tnTree As TreeNode In tvFavs.Nodes
            strId = GetCheckedNodeNames(tnTree)
            If Not String.IsNullOrEmpty(strIdList) Then
                strIdList = strIdList & ","
            End If
            strIdList = strIdList & strId
        Next
        'If there are no checked nodes, just use the selected one
        If String.IsNullOrEmpty(strIdList) And Not tvFavs.SelectedNode Is Nothing Then
            strIdList = tvFavs.SelectedNode.Name
        End If
        If Not String.IsNullOrEmpty(strIdList) Then
            Dim bl As List(Of clsBookmark) = GatherBookmarks(strIdList, False)
            For Each b As clsBookmark In bl
                OpenBookmark(b)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Adds a folder as a sibling of the selected item: it gets the same ParentId and goes just
    ''' above the selected item. With no selection it goes at the end of the top level. The new node
    ''' gets no image index, so it shows the tree's default image 0.
    ''' </summary>
    Private Sub NewFolderToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewFolderToolStripMenuItem.Click
        Dim tnSelected As TreeNode = tvFavs.SelectedNode
        oSelectedNode = tvFavs.SelectedNode
        Dim p As Point = Cursor.Position
        bRenaming = True
        Dim infForm As New frmInputForm("New Folder", "Please enter a folder name.")
        If infForm.ShowDialog(Me) = DialogResult.OK Then
            Dim strFolderName As String = infForm.Input
            If Not String.IsNullOrEmpty(strFolderName) Then
                Dim iParentFolder As Integer
                Dim bmg As clsBookmarkManager = clsBookmarkManager.Instance
                If tnSelected Is Nothing Then
                    iParentFolder = 0
                Else
                    Dim bmk As clsBookmark = bmg.GetBookmark(Integer.Parse(tnSelected.Name))
                    iParentFolder = bmk.ParentId
                End If
                Dim bmNew As New clsBookmark
                bmNew.ParentId = iParentFolder
                If iParentFolder = 0 Then bmNew.PrimeFolderId = FolderID
                bmNew.Title = strFolderName
                bmNew.Type = clsBookmark.BookmarkTypes.Folder
                bmg.AddBookmark(bmNew, False)
                Dim tn As New TreeNode
                tn.Name = bmNew.Id.ToString
                tn.Text = strFolderName
                tn.Tag = bmNew
                If tnSelected Is Nothing Then
                    tvFavs.Nodes.Add(tn)
                Else
                    If tnSelected.Parent Is Nothing Then
                        tvFavs.Nodes.Insert(tnSelected.Index, tn)
                    Else
                        tnSelected.Parent.Nodes.Insert(tnSelected.Index, tn)
                    End If
                End If
            End If
        End If
        ' Puts the pointer back where it was when the command started, then restores the earlier
        ' selection. oSelectedNode stays set afterwards, which keeps Deactivate from hiding the
        ' popup until ShowTree runs.
        Cursor.Position = p
        bRenaming = False
        If Not IsNothing(oSelectedNode) Then
            tvFavs.SelectedNode = oSelectedNode
        End If
    End Sub

    ''' <summary>
    ''' Clones each listed bookmark into a detached list. Negative ids exist only in the tree, so
    ''' for those a bookmark is built from the node text. When _Cut is True, the unlocked originals
    ''' are deleted and their nodes removed, but only after all clones are taken.
    ''' </summary>
    Private Function GatherBookmarks(ByVal _IdList As String, ByVal _Cut As Boolean) As List(Of clsBookmark)
        Dim iSource As Integer
        Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
        Dim lbm As New List(Of clsBookmark)
        Dim arrBmIds() As String
        ' separate out with the comma
        arrBmIds = New String() {","}
        arrBmIds = _IdList.Split(arrBmIds, StringSplitOptions.RemoveEmptyEntries)
        For Each strBmId As String In arrBmIds
            Dim bmNew As New clsBookmark
            iSource = Integer.Parse(strBmId)
            If iSource < 0 Then
                Dim nd As TreeNode() = tvFavs.Nodes.Find(strBmId, True)
                bmNew.Url = nd(0).Text
                bmNew.Title = nd(0).Text
                bmNew.Type = clsBookmark.BookmarkTypes.Bookmark
                lbm.Add(bmNew)
            Else
                Dim bmSource As clsBookmark = bm.GetBookmark(Integer.Parse(strBmId))
                bmNew.Clone(bmSource)
                lbm.Add(bmNew)
            End If
        Next
        For Each strBmId As String In arrBmIds
            If _Cut Then
                Dim bmSource As clsBookmark = bm.GetBookmark(Integer.Parse(strBmId))
                If Not IsNothing(bmSource) AndAlso Not bmSource.Locked Then
                    bm.DeleteBookmark(bmSource)
                End If
                Dim tnDList As TreeNode() = tvFavs.Nodes.Find(strBmId, True)
                For Each tnD As TreeNode In tnDList
                    If IsNothing(bmSource) OrElse Not bmSource.Locked Then tnD.Remove()
                Next
            End If
        Next
        ' Rewrites each clone's ParentId as the list index of its parent, or -1 if the parent is
        ' not in the list; Paste reverses this mapping. For example, a folder with id 12 and its
        ' child with ParentId 12 become -1 and 0. This must run before ResetId, because it
        ' compares Ids.
        For Each b As clsBookmark In lbm
            Dim bFound As Boolean = False
            For i = 0 To lbm.Count - 1
                If lbm(i).Id = b.ParentId Then
                    b.ParentId = i
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                b.ParentId = -1
            End If
        Next
        For Each b As clsBookmark In lbm
            b.ResetId()
        Next

        Return lbm
    End Function
    ''' <summary>
    ''' Puts the clone list on the clipboard. Paste reads it back through the type's
    ''' assembly-qualified name.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Dim strIdList As String = ""
        Dim strId As String = ""
        'Get all of the checked nodes, and the currently selected node
        For Each tnTree As TreeNode In tvFavs.Nodes
            strId = GetCheckedNodeNames(tnTree)
            If Not String.IsNullOrEmpty(strIdList) Then
                strIdList = strIdList & ","
            End If
            strIdList = strIdList & strId
        Next
        'If there are no checked nodes, just use the selected one
        If String.IsNullOrEmpty(strIdList) And Not tvFavs.SelectedNode Is Nothing Then
            strIdList = tvFavs.SelectedNode.Name
        End If
        If Not String.IsNullOrEmpty(strIdList) Then
            Dim bl As List(Of clsBookmark) = GatherBookmarks(strIdList, False)
            Clipboard.SetDataObject(New DataObject(bl))
        End If
    End Sub

    ''' <summary>
    ''' Collects the checked items, or the selected one, and passes True to GatherBookmarks, which
    ''' deletes the unlocked originals and their nodes before the clones go onto the clipboard.
    ''' </summary>
    Private Sub CutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CutToolStripMenuItem.Click
        Dim strIdList As String = ""
        Dim strId As String = ""
        'Get all of the checked nodes, and the currently selected node
        For Each tnTree As TreeNode In tvFavs.Nodes
            strId = GetCheckedNodeNames(tnTree)
            If Not String.IsNullOrEmpty(strIdList) Then
                strIdList = strIdList & ","
            End If
            strIdList = strIdList & strId
        Next
        'If there are no checked nodes, just use the selected one
        If String.IsNullOrEmpty(strIdList) And Not tvFavs.SelectedNode Is Nothing Then
            strIdList = tvFavs.SelectedNode.Name
        End If
        If Not String.IsNullOrEmpty(strIdList) Then
            Dim bm As clsBookmarkManager = clsBookmarkManager.Instance
            Dim bl As List(Of clsBookmark) = GatherBookmarks(strIdList, True)
            Clipboard.SetDataObject(New DataObject(bl))
            For Each b As clsBookmark In bl
                If b.Locked Then
                    Continue For
                End If
                bm.DeleteBookmark(b)
                Dim tnDList As TreeNode() = tvFavs.Nodes.Find(b.Id.ToString, True)
                For Each tnD As TreeNode In tnDList
                    tnD.Remove()
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes through the cut path of GatherBookmarks without using the clipboard. If nothing is
    ''' checked or selected, the id list is empty and nothing is removed.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim strIdList As String = ""
        Dim strId As String = ""
        oSelectedNode = tvFavs.SelectedNode
        'Get all of the checked nodes, and the currently selected node
        For Each tnTree As TreeNode In tvFavs.Nodes
            strId = GetCheckedNodeNames(tnTree)
            If Not String.IsNullOrEmpty(strIdList) Then
                strIdList = strIdList & ","
            End If
            strIdList = strIdList & strId
        Next
        'If there are no checked nodes, just use the selected one
        If String.IsNullOrEmpty(strIdList) And Not tvFavs.SelectedNode Is Nothing Then
            strIdList = tvFavs.SelectedNode.Name
        End If
        Dim bmg As clsBookmarkManager = clsBookmarkManager.Instance
        Dim lb As List(Of clsBookmark) = GatherBookmarks(strIdList, True)
        For Each b As clsBookmark In lb
            If b.Locked Then
                Continue For
            End If
            bmg.DeleteBookmark(b)
            Dim tnDList As TreeNode() = tvFavs.Nodes.Find(b.Id.ToString, True)
            For Each tnD As TreeNode In tnDList
                tnD.Remove()
            Next
        Next
        ' The earlier selection is restored, and oSelectedNode stays set, so Deactivate will not
        ' hide the popup until ShowTree clears it.
        If Not IsNothing(oSelectedNode) Then
            tvFavs.SelectedNode = oSelectedNode
        End If
        bOpenMenu = False
    End Sub

    ''' <summary>
    ''' Pastes a clipboard list made by Copy or Cut, placing top-level items above the selected node
    ''' or at the end of the top level. The format name is built from the executable's file version,
    ''' so only a list whose type name carries that same version is found.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        Dim tnSelected As TreeNode = tvFavs.SelectedNode
        Dim vi As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim strListToString As String = String.Format("System.Collections.Generic.List`1[[CalsaVel.clsBookmark, CalsaVel, Version={0}, Culture=neutral, PublicKeyToken=null]]", vi.FileVersion)
        Dim idata As IDataObject = Clipboard.GetDataObject()
        If idata.GetDataPresent(strListToString) Then
            Dim lb As List(Of clsBookmark) = CType(idata.GetData(strListToString), List(Of clsBookmark))
            Dim oq As New Queue(Of clsBookmark)
            Dim bmg As clsBookmarkManager = clsBookmarkManager.Instance
            ' Stores each item first so it gets an id. PrimeFolderId is zeroed here, and top-level
            ' items get FolderID back when placed below, or the folder of the selected node as their
            ' parent when it is inside one.
            For Each b As clsBookmark In lb
                b.PrimeFolderId = 0
                bmg.AddBookmark(b, False)
                oq.Enqueue(b)
            Next
            ' Turns list-index parents back into real ids. For example, parents -1 and 0 on items
            ' that were given ids 40 and 41 become 0 and 40.
            For i = 0 To lb.Count - 1
                If lb(i).ParentId = -1 Then
                    lb(i).ParentId = 0
                Else
                    lb(i).ParentId = lb(lb(i).ParentId).Id
                End If
            Next
            ' A child whose parent node is not in the tree yet goes back on the queue to be tried
            ' after its parent is placed. Top-level items are inserted at the selected node's
            ' index, which moves down each time. For example, with the selection at 2, two items
            ' go to 2 and 3, keeping their order.
            While oq.Count > 0
                Dim b = oq.Dequeue()
                Dim tn As New TreeNode
                tn.Name = b.Id.ToString
                tn.Text = b.Title
                tn.Tag = b
                If b.Type = clsBookmark.BookmarkTypes.Folder Then
                    tn.ImageIndex = 0
                    tn.SelectedImageIndex = 0
                ElseIf b.Type = clsBookmark.BookmarkTypes.Bookmark Then
                    tn.ImageIndex = 2
                    tn.SelectedImageIndex = 2
                End If
                If b.ParentId = 0 Then
                    If tnSelected Is Nothing Then
                        tvFavs.Nodes.Add(tn)
                    Else
                        If tnSelected.Parent Is Nothing Then
                            tvFavs.Nodes.Insert(tnSelected.Index, tn)
                        Else
                            tnSelected.Parent.Nodes.Insert(tnSelected.Index, tn)
                            b.ParentId = Integer.Parse(tnSelected.Parent.Name)
                        End If
                    End If
                    If b.ParentId = 0 Then b.PrimeFolderId = FolderID
                Else
                    Dim tnFL() As TreeNode = tvFavs.Nodes.Find(b.ParentId.ToString, True)
                    If tnFL.Length = 0 Then
                        oq.Enqueue(b)
                    Else
                        tnFL(0).Nodes.Add(tn)

                    End If
                End If
            End While
            'save parent ids
            For i = 0 To lb.Count - 1
                lb(i).Save(False)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Renames the selected item in both the tree and storage. Locked items and an empty selection
    ''' return at once, and an empty answer from the dialog changes nothing.
    ''' </summary>
    Private Sub RenameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        Dim tnSelected As TreeNode = tvFavs.SelectedNode
        If tnSelected Is Nothing Then
            Exit Sub
        End If
        Dim bmg As clsBookmarkManager = clsBookmarkManager.Instance
        Dim bmk As clsBookmark = bmg.GetBookmark(Integer.Parse(tnSelected.Name))
        Dim p As Point = Cursor.Position
        If bmk.Locked Then
            Exit Sub
        End If
        bRenaming = True
        Dim infForm As frmInputForm
        If bmk.Type = clsBookmark.BookmarkTypes.Folder Then
            infForm = New frmInputForm("Rename Folder", "Please enter a new folder name.")
        Else
            infForm = New frmInputForm("Rename Bookmark", "Please enter a new bookmark name.")
        End If
        infForm.Input = bmk.Title
        If infForm.ShowDialog(Me) = DialogResult.OK Then
            Dim strFolderName As String = infForm.Input
            If Not String.IsNullOrEmpty(strFolderName) Then
                tnSelected.Text = strFolderName
                bmk.Title = strFolderName
                bmk.Save(False)
            End If
        End If
        Cursor.Position = p
        bRenaming = False

    End Sub

 
    ''' <summary>
    ''' Only raises the flag. The timer keeps ticking until a hover handler disables it.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        bHovering = True
    End Sub

    ''' <summary>
    ''' Hides the popup when it loses focus, unless a dialog, the menu, a drag or a remembered
    ''' selection is holding it open.
    ''' </summary>
    Private Sub frmTree_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not bRenaming And Not bOpenMenu And IsNothing(oSelectedNode) And Not bDragging Then
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Handles the form's own MouseLeave, not the tree's, and hides the form that contains the
    ''' tree.
    ''' </summary>
    Private Sub frmTree_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        If Not bRenaming And Not bOpenMenu And Not bDragging Then
            tvFavs.Parent.Visible = False
        End If
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        bOpenMenu = True
    End Sub

    Private Sub ContextMenuStrip1_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles ContextMenuStrip1.Closed
        bOpenMenu = False
        ' Gives focus back to the tree so the popup stays active after the menu closes.
        tvFavs.Focus()
    End Sub


    ''' <summary>
    ''' A left click is split by horizontal position. The band start is depth * 19 + 26, where depth
    ''' is the number of FullPath parts minus one; for a child of a root (depth 1) it is 45. Clicks
    ''' at 46 to 57 start or finish hover-expand, clicks from 60 on open the checked or selected
    ''' items, and 58 to 59 do nothing.
    ''' </summary>
    Private Sub tvFavs_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvFavs.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim p As Point = PointToClient(Cursor.Position)
            Dim tn As TreeNode = tvFavs.GetNodeAt(p)
            If Not IsNothing(tn) Then
                Dim intDepth, ixStart As Integer
                Dim strPath() As String = tn.FullPath.Split(CChar(tvFavs.PathSeparator))
                intDepth = strPath.Count - 1
                ixStart = intDepth * 19 + 26
                If p.X > ixStart And p.X < ixStart + 13 Then
                    If bHovering Then
                        tn.Expand()
                        Timer1.Enabled = False
                        bHovering = False
                    ElseIf Not tn.IsExpanded Then
                        Timer1.Enabled = True
                    End If
                ElseIf p.X > ixStart + 14 Then
                    Dim strIdList As String = ""
                    Dim strId As String = ""
                    'Get all of the checked nodes, and the currently selected node
                    For Each tnTree As TreeNode In tvFavs.Nodes
                        strId = GetCheckedNodeNames(tnTree)
                        If Not String.IsNullOrEmpty(strIdList) Then
                            strIdList = strIdList & ","
                        End If
                        strIdList = strIdList & strId
                    Next
                    'If there are no checked nodes, just use the selected one
                    If String.IsNullOrEmpty(strIdList) And Not tvFavs.SelectedNode Is Nothing Then
                        strIdList = tvFavs.SelectedNode.Name
                    End If
                    If Not String.IsNullOrEmpty(strIdList) Then
                        Dim bl As List(Of clsBookmark) = GatherBookmarks(strIdList, False)
                        For Each b As clsBookmark In bl
                            OpenBookmark(b)
                        Next
                    End If
                End If
            End If
            '' if the click is before the text, then open / close the node
        End If
    End Sub

    ''' <summary>
    ''' Launches the URL through the shell, then shows a wait cursor for 2 seconds, which blocks the
    ''' UI thread. Afterwards, if GetBookmarkByUrl finds no match for the URL in FolderID, a copy is
    ''' stored with PrimeFolderId 4.
    ''' </summary>
    Private Sub OpenBookmark(ByRef _bookmark As clsBookmark)
        If Not String.IsNullOrEmpty(_bookmark.Url) Then
            Process.Start(_bookmark.Url)
            Cursor.Current = Cursors.WaitCursor
            System.Threading.Thread.Sleep(2000)
            Cursor.Current = Cursors.Default

        End If
        Dim bmg As clsBookmarkManager = clsBookmarkManager.Instance
        Dim bmk As clsBookmark = bmg.GetBookmarkByUrl(_bookmark.Url, FolderID)
        If bmk Is Nothing Then
            bmk = New clsBookmark(_bookmark)
            bmk.PrimeFolderId = 4
            bmg.AddBookmark(bmk, False)
        End If
    End Sub

    ''' <summary>
    ''' The same hover-to-expand logic as DragOver, limited to a narrower band that starts at depth
    ''' * 18 + 9. For a top-level node (depth 0), the band is x = 10 to 17.
    ''' </summary>
    Private Sub tvFavs_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvFavs.MouseMove
        Dim p As Point = PointToClient(Cursor.Position)
        Dim tn As TreeNode = tvFavs.GetNodeAt(p)
        If Not IsNothing(tn) Then
            Dim intDepth, ixStart As Integer
            Dim strPath() As String = tn.FullPath.Split(CChar(tvFavs.PathSeparator))
            intDepth = strPath.Count - 1
            ixStart = intDepth * 2 * 9 + 9
            If p.X > ixStart And p.X < ixStart + 9 Then
                If bHovering Then
                    tn.Expand()
                    Timer1.Enabled = False
                    bHovering = False
                ElseIf Not tn.IsExpanded Then
                    Timer1.Enabled = True
                End If
            End If
        End If
    End Sub
End Class
