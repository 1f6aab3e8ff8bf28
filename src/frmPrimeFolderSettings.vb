''' <summary>
''' Pop-up editor for one tile of the bookmark grid, kept as a single shared instance. Callers fill
''' RowPos, ColPos, FolderID, StagedDrag and AddPendingURL, then call ShowSettings, which loads an
''' existing folder (FolderID above -1) or blanks the fields for a new one. The colour and font
''' buttons store their picks as text and preview them on the name box. Save &amp; Exit writes the
''' folder through the folder manager, files every pending URL as a bookmark under its id, clears
''' matching stage-grid entries when StagedDrag is set, and empties the pending list. The form hides
''' when it loses activation unless Message is set, and a SubClassing hook attached at load also
''' hides it on one window message.
''' </summary>
Public Class frmPrimeFolderSettings
#Region "Form Variables"
    ''' <summary>
    ''' Cell of the tile on the main form's bookmark grid; Clear sets both positions to -1.
    ''' </summary>
    Private m_intRowPos As Integer
    Private m_intColPos As Integer
    ''' <summary>
    ''' -1 marks a new folder; any value above -1 makes the form load, edit and save the existing
    ''' folder with that id.
    ''' </summary>
    Private m_intFolderID As Integer = -1
    Private m_intFolderType As Integer = 1
    ''' <summary>
    ''' True when the pending links came from the stage grid, which makes Save &amp; Exit remove
    ''' them from it.
    ''' </summary>
    Private m_boolStagedDrag As Boolean = False
    ''' <summary>
    ''' While True, Deactivate leaves the form visible, so a colour, font or message dialog taking
    ''' focus does not hide it.
    ''' </summary>
    Private m_boolMessage As Boolean = False
    Private WithEvents oSubclass As SubClassing
#End Region

#Region "Form Properties"
    Public Property RowPos() As Integer
        Get
            Return m_intRowPos
        End Get
        Set(ByVal value As Integer)
            m_intRowPos = value
        End Set
    End Property

    Public Property ColPos() As Integer
        Get
            Return m_intColPos
        End Get
        Set(ByVal value As Integer)
            m_intColPos = value
        End Set
    End Property

    Public Property FolderID() As Integer
        Get
            Return m_intFolderID
        End Get
        Set(ByVal value As Integer)
            m_intFolderID = value
        End Set
    End Property

    Public Property FolderType() As Integer
        Get
            Return m_intFolderType
        End Get
        Set(ByVal value As Integer)
            m_intFolderType = value
        End Set
    End Property

    Public Property StagedDrag() As Boolean
        Get
            Return m_boolStagedDrag
        End Get
        Set(ByVal value As Boolean)
            m_boolStagedDrag = value
        End Set
    End Property

    Public Property Message() As Boolean
        Get
            Return m_boolMessage
        End Get
        Set(ByVal value As Boolean)
            m_boolMessage = value
        End Set
    End Property
#End Region

#Region "Form Singleton"
    Private Shared FInstance As frmPrimeFolderSettings = Nothing

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Built on first read; Release drops the reference so the next read builds a new form.
    ''' </summary>
    Public Shared ReadOnly Property Instance()
        Get
            If FInstance Is Nothing Then
                FInstance = New frmPrimeFolderSettings()
            End If
            Return FInstance
        End Get
    End Property

    Public Sub Release()
        If Not FInstance Is Nothing Then
            FInstance = Nothing
        End If
    End Sub
#End Region

#Region "Form Events"
    Private Sub frmPrimeFolderSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unhooks the window procedure installed in Load before the handle goes away.
        oSubclass.ReleaseHandle()
    End Sub

    Private Sub frmPrimeFolderSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim showPos As Point
        ' Puts the form's top-left corner 2 pixels up and left of the cursor, so the pointer
        ' starts over the form.
        showPos = MousePosition
        showPos.X = showPos.X - 2
        showPos.Y = showPos.Y - 2
        Me.Location = showPos
        ' Hooked here because the handle exists once Load runs.
        oSubclass = New SubClassing(Me.Handle)
        oSubclass.SubClass = True
    End Sub

    Public Sub Clear()
        ' Restores the same defaults as the field initialisers and empties the pending URL list, so
        ' the links of a pop-up that was left unsaved are not filed again, or added twice.
        dictPendingUrls.Clear()
        RowPos = -1
        ColPos = -1
        FolderID = -1
        FolderType = 1
        StagedDrag = False
        Message = False
    End Sub

    Public Sub ShowSettings()
        If Me.Visible = False Then Me.Visible = True

        Dim showPos As Point
        showPos = MousePosition
        showPos.X = showPos.X - 2
        showPos.Y = showPos.Y - 2
        Me.Location = showPos

        ' An id above -1 means an existing folder, so Delete is shown and its stored values
        ' loaded; otherwise every field is blanked for a new folder.
        If FolderID > -1 Then
            btnClear.Visible = True

            LoadPrimeFolder()
        Else
            c1FolderName.Text = ""
            C1BackColor.Text = ""
            C1ForeColor.Text = ""
            C1Font.Text = ""
            FolderType = 1
            btnClear.Visible = False
        End If

    End Sub
#End Region

#Region "SubClassing Functions"
    Private Sub oSubclass_CallBackProc(ByRef m As System.Windows.Forms.Message) Handles oSubclass.CallBackProc
        ' Message 134 with both parameters zero unhooks the window and hides the form; every other
        ' message is ignored here.
        If m.Msg = 134 AndAlso m.LParam = 0 And m.WParam = 0 Then
            oSubclass.ReleaseHandle()
            Me.Visible = False
        End If
    End Sub
#End Region

#Region "Private Functions"
    Private Sub LoadPrimeFolder()
        Dim mngPrimeFolder As clsPrimeFolderManager
        Dim fldr As clsPrimeFolder

        mngPrimeFolder = clsPrimeFolderManager.Instance()
        fldr = mngPrimeFolder.GetPrimeFolder(FolderID)

        If Not IsNothing(fldr) Then
            ' Colours are stored as ARGB integer text and converted back implicitly here; an empty
            ' value leaves the name box's current colour or font as it was.
            FolderType = fldr.FolderType
            c1FolderName.Text = fldr.FolderName

            C1BackColor.Text = fldr.BackColor
            If Not String.IsNullOrEmpty(C1BackColor.Text) Then c1FolderName.BackColor = Color.FromArgb(C1BackColor.Text)

            C1ForeColor.Text = fldr.ForeColor
            If Not String.IsNullOrEmpty(C1ForeColor.Text) Then c1FolderName.ForeColor = Color.FromArgb(C1ForeColor.Text)

            C1Font.Text = fldr.FolderFont
            If Not String.IsNullOrEmpty(C1Font.Text) Then c1FolderName.Font = MakeFont(C1Font.Text)
        End If
    End Sub

    Private Sub c1BBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1BBackColor.Click
        Dim ColDial As New ColorDialog
        Dim cp As Point

        ' Starts the dialog on the stored colour, kept as ARGB integer text, so opaque red is
        ' stored as -65536.
        If C1BackColor.Text <> "" Then ColDial.Color = Color.FromArgb(Integer.Parse(C1BackColor.Text))

        ' Raised so the dialog does not hide the form through Deactivate; the cursor is put back
        ' to where it was when the dialog opened.
        Me.Message = True
        cp = Cursor.Position
        If ColDial.ShowDialog(Me) = DialogResult.OK Then
            C1BackColor.Text = ColDial.Color.ToArgb.ToString
            ApplyBackColor(ColDial.Color)
        End If
        Cursor.Position = cp
        Me.Message = False
    End Sub

    Private Sub C1BForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1BForeColor.Click
        Dim ColDial As New ColorDialog
        Dim cp As Point

        If C1ForeColor.Text <> "" Then ColDial.Color = Color.FromArgb(Integer.Parse(C1ForeColor.Text))

        Me.Message = True
        cp = Cursor.Position
        ' Same flow as the back colour button, without passing this form as the dialog owner.
        If ColDial.ShowDialog = DialogResult.OK Then
            C1ForeColor.Text = ColDial.Color.ToArgb.ToString
            ApplyForeColor(ColDial.Color)
        End If
        Cursor.Position = cp
        Me.Message = False
    End Sub

    Private Sub C1Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button1.Click
        Dim FontDial As New FontDialog
        Dim cp As Point

        If C1Font.Text <> "" Then FontDial.Font = MakeFont(C1Font.Text)

        Me.Message = True
        cp = Cursor.Position
        If FontDial.ShowDialog = DialogResult.OK Then
            ' Font.ToString ends in ']', which is cut off so the style flags can be appended
            ' before closing it again: '[Font: Name=Arial, Size=9, ...]' becomes '[Font:
            ' Name=Arial, Size=9, ..., Bold=True, Italics=False, Underline=False,
            ' Strikethrough=False]', the text later passed to MakeFont.
            C1Font.Text = FontDial.Font.ToString.Substring(0, FontDial.Font.ToString.Length - 1) & _
                ", Bold=" & FontDial.Font.Bold.ToString & _
                ", Italics=" & FontDial.Font.Italic.ToString & _
                ", Underline=" & FontDial.Font.Underline.ToString & _
                ", Strikethrough=" & FontDial.Font.Strikeout.ToString & _
                "]"
            ApplyFont(FontDial.Font)
        End If
        Cursor.Position = cp
        Me.Message = False
    End Sub

    ''' <summary>
    ''' The Apply methods only preview on the name box; nothing is stored until Save &amp; Exit.
    ''' </summary>
    Private Sub ApplyFont(ByVal fnt As Object)
        c1FolderName.Font = fnt
    End Sub

    Private Sub ApplyBackColor(ByVal clr As Color)
        c1FolderName.BackColor = clr
    End Sub

    Private Sub ApplyForeColor(ByVal clr As Color)
        c1FolderName.ForeColor = clr
    End Sub

    Private Sub c1BCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1BCancel.Click
        Me.Visible = False
    End Sub

    Private Sub c1BSaveExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1BSaveExit.Click
        Dim mngPrimeFolder As clsPrimeFolderManager
        Dim fldr As clsPrimeFolder
        Dim mngBookmarks As clsBookmarkManager
        Dim bkmk As clsBookmark

        ' An empty name stops the save, and Message stays True so the form remains open behind the
        ' message box.
        If String.IsNullOrEmpty(c1FolderName.Text) Then
            Me.Message = True
            MessageBox.Show("Please enter a folder name.", "Search-N-Mark")
            Exit Sub
        End If

        mngPrimeFolder = clsPrimeFolderManager.Instance()
        ' Existing folders are fetched and updated with Save(False); new ones are built here and
        ' handed to AddFolder together with their cell.
        If FolderID > -1 Then
            fldr = mngPrimeFolder.GetPrimeFolder(FolderID)
        Else
            fldr = New clsPrimeFolder
        End If
        fldr.FolderFont = C1Font.Text
        fldr.BackColor = C1BackColor.Text
        fldr.ForeColor = C1ForeColor.Text
        fldr.FolderType = FolderType
        fldr.FolderName = c1FolderName.Text
        fldr.Column = ColPos
        fldr.Row = RowPos
        If FolderID > -1 Then
            fldr.Save(False)
        Else
            mngPrimeFolder.AddFolder(fldr, RowPos, ColPos)
        End If
        ' Takes the id back from the folder object so the bookmarks below are filed under it.
        FolderID = fldr.FolderId

        ' Asks the main form to reload the tile at this cell after the save.
        frmMain.LoadPrime(RowPos, ColPos)

        ' Each pending key is a URL and its value the title; every bookmark goes in at the top
        ' level (ParentId 0) of this folder.
        For Each pUrl As String In dictPendingUrls.Keys
            bkmk = New clsBookmark()
            bkmk.ParentId = 0
            bkmk.Url = pUrl
            bkmk.Title = dictPendingUrls(pUrl)
            bkmk.PrimeFolderId = FolderID
            bkmk.Type = clsBookmark.BookmarkTypes.Bookmark
            mngBookmarks = clsBookmarkManager.Instance()
            mngBookmarks.AddBookmark(bkmk, False)
        Next

        If StagedDrag = True Then
            'If drag source was Stage Grid then remove entry from it
            If dictPendingUrls.Count > 1 Then  'check if multiple rows were dragged from either the Stage Grid or the View Area and remove all current folder entries from the Stage Grid
                For Each pUrl As String In dictPendingUrls.Keys
                    Dim i As Integer
                    For i = 0 To frmMain.c1gStage.Rows.Count - 1
                        If frmMain.c1gStage.GetCellCheck(i, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked Then frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, i, 0, i, 2)
                        If frmMain.c1gStage.GetCellCheck(i, 3) = C1.Win.C1FlexGrid.CheckEnum.Checked Then frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, i, 3, i, 5)
                    Next
                Next
            ElseIf dictPendingUrls.Count = 1 Then  'if a single row is dragged from Stage Grid just process that entry
                ' The single pending URL and its title are the only keys used to find the staged
                ' row to clear.
                Dim strUrl As String = dictPendingUrls.Keys(0)
                Dim iTitleRow, iUrlRow, i As Integer
                Dim iLastRow As Integer
                Dim row As Integer
                'Determine the end row position by taking the last row and subtracting 1
                row = frmMain.c1gStage.Rows.Count
                iLastRow = row - 1
                For i = 0 To iLastRow
                    ' Looks for the URL in column 2 and the title in column 1 from row i on, or in
                    ' columns 5 and 4 when neither is staged; a row is cleared only when both
                    ' searches land on it, and the search ends when either finds nothing.
                    iUrlRow = frmMain.c1gStage.FindRow(strUrl, i, 2, True, True, False)
                    iTitleRow = frmMain.c1gStage.FindRow(dictPendingUrls(strUrl), i, 1, True, True, False)
                    If iUrlRow = -1 And iTitleRow = -1 Then
                        iUrlRow = frmMain.c1gStage.FindRow(strUrl, i, 5, True, True, False)
                        iTitleRow = frmMain.c1gStage.FindRow(dictPendingUrls(strUrl), i, 4, True, True, False)
                    End If
                    If iUrlRow = -1 Or iTitleRow = -1 Then Exit For
                    'Remove folder entry and note the column position since the position could be different
                    If iTitleRow = iUrlRow Then
                        ' Checks the left half (title in 1, URL in 2) first, then the right half
                        ' (title in 4, URL in 5), clearing only the half that matched.
                        If frmMain.c1gStage(iTitleRow, 1) = dictPendingUrls(strUrl) And frmMain.c1gStage(iTitleRow, 2) = strUrl Then
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, iTitleRow, 0, iTitleRow, 2)
                            Exit For
                        ElseIf frmMain.c1gStage(iTitleRow, 4) = dictPendingUrls(strUrl) And frmMain.c1gStage(iTitleRow, 5) = strUrl Then
                            frmMain.c1gStage.Clear(C1.Win.C1FlexGrid.ClearFlags.Content, iTitleRow, 4, iTitleRow, 5)
                            Exit For
                        End If
                    Else
                        ' Hits on different rows move the search past the earlier one: URL at row
                        ' 7 and title at row 3 set i to 4, and the loop step starts the next
                        ' search at 5.
                        i = Math.Min(iUrlRow, iTitleRow) + 1
                    End If
                Next
            End If
        End If

        ' Emptied after every save, so the same links are not filed again with the next folder.
        dictPendingUrls.Clear()

        Me.Visible = False
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.Message = True
        ' Confirming removes the folder, then every bookmark filed under this id, then the tile's
        ' style and contents on the main grid.
        If MessageBox.Show("This will also delete any sub-folders and bookmarks contained by this folder.  Are you sure you want to delete the '" & c1FolderName.Text & "' folder?", _
                           "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim mngPrimeFolder As clsPrimeFolderManager
            Dim fldr As clsPrimeFolder
            Dim mngBookmarks As clsBookmarkManager

            mngPrimeFolder = clsPrimeFolderManager.Instance()
            fldr = mngPrimeFolder.GetPrimeFolder(FolderID)
            mngPrimeFolder.DeleteFolder(fldr)

            mngBookmarks = clsBookmarkManager.Instance()
            mngBookmarks.DeletePrimeBookmarks(FolderID)

            Me.Visible = False

            'Clear cell style of current cell
            frmMain.c1gBookmarks.Styles.Remove(frmMain.c1gBookmarks(RowPos, ColPos))

            'Clear cell contents
            frmMain.c1gBookmarks.Clear(C1.Win.C1FlexGrid.ClearFlags.All, RowPos, ColPos)
        End If
        Me.Message = False
    End Sub

    ''' <summary>
    ''' Pending links keyed by URL, filled by AddPendingURL and drained by Save &amp; Exit and by
    ''' Clear; Cancel leaves it untouched.
    ''' </summary>
    Dim dictPendingUrls As New System.Collections.Generic.Dictionary(Of String, String)

    Public Sub AddPendingURL(ByVal _url As String, ByVal _title As String)
        'add a url to our cache only if url and title are legit
        If (Not String.IsNullOrEmpty(_url) And Not String.IsNullOrEmpty(_title)) Then
            ' Both values must be non-empty; a URL that is already pending makes Add throw, since
            ' dictionary keys are unique.
            dictPendingUrls.Add(_url, _title)
        End If

    End Sub

    Private Sub frmPrimeFolderSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Clicking elsewhere hides the pop-up unless a dialog or message box is open.
        If Not Me.Message Then Me.Visible = False
    End Sub

    Private Sub Panel1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.MouseEnter
        ' Moving onto the panel resets Message, ending the guard left on by the empty-name message
        ' box.
        frmPrimeFolderSettings.Instance.Message = False
    End Sub
#End Region

End Class
