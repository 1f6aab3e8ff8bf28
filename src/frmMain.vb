Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web
Imports Microsoft.Win32
Imports C1.Win.C1FlexGrid
Imports SHDocVw
Imports mshtml
Imports NDde.Client
Imports ManagedWinapi.Accessibility
Imports System.Runtime.InteropServices.Marshal
Imports Newtonsoft.Json


''' <summary>
''' Keeps a borderless, always-on-top panel in step with whichever browser window is active, and
''' lets the user file that page into a grid of coloured folder cells. Timer1 polls the browser
''' windows about every 100 ms: it fills DisplayedPage with the active page's title, URL and target
''' screen position, fades the panel when the mouse is away, and opens a folder's tree after a long
''' hover. The Ctrl+Shift hotkey drives ToggleStage. ToggleStage switches between a one-row strip,
''' 80- and 160-cell grids, a staging view and the tray, and PreviousStage is used to return to the
''' last layout. The staging grid c1gStage holds found pages in columns 4 and 5 and staged pages in
''' columns 1 and 2. Drag-and-drop carries a DragInfo object from the staging grid, the Drag 1
''' button, folder cells or the tree onto a folder cell in c1gBookmarks.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' Mirrors the Win32 RECT layout of four 32-bit edges, so that GetWindowRect can fill it by
    ''' reference; Right and Bottom are exclusive screen coordinates.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

#Region "Declarations Section"

    ''' <summary>
    ''' Returns the accessibility object of a window; the Chrome_AutocompleteEditView lookups read
    ''' its children to find the element named "Location".
    ''' </summary>
    Private Declare Auto Function AccessibleObjectFromWindow Lib "oleacc.dll" (ByVal hwnd As Integer, ByVal dwId As Integer, ByRef riid As Guid, <MarshalAs(UnmanagedType.IUnknown)> ByRef ppvObject As Object) As Integer
    Private Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpsz1 As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpsz2 As String) As Integer
    Public Declare Auto Function GetForegroundWindow Lib "user32.dll" () As Integer
    Public Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer
    Public Declare Auto Function GetWindowTextLength Lib "user32.dll" (ByVal hWnd As Integer) As Integer
    Private Declare Auto Function GetWindowRect Lib "user32.dll" Alias "GetWindowRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' The atom returned here is used as the hotkey id, so WM_HOTKEY messages can be matched
    ''' against hotkeyID, and the atom is deleted again on close.
    ''' </summary>
    Private Declare Function GlobalAddAtom Lib "kernel32.dll" Alias "GlobalAddAtomA" (ByVal lpString As String) As Integer
    Private Declare Function GlobalDeleteAtom Lib "kernel32.dll" (ByVal nAtom As Integer) As Integer
    Private Declare Function RegisterHotKey Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As modKeys, ByVal vk As Keys) As Integer
    Private Declare Function UnregisterHotKey Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal id As Integer) As Integer

    ''' <summary>
    ''' Set when the hotkey brings up stage One; a second hotkey press less than 3 seconds later
    ''' opens the staging view instead of hiding to the tray.
    ''' </summary>
    Private Stage1Time As Date = Now
    ''' <summary>
    ''' True while a Drag 1 drag has expanded the panel to stage Eighty; the drop handler uses it to
    ''' shrink back to stage One.
    ''' </summary>
    Private DragShow80 As Boolean = False
    ''' <summary>
    ''' Grid cell under the mouse on the previous Timer1 tick, or -1 when the mouse is not over a
    ''' cell.
    ''' </summary>
    Private DragCol As Integer = -1
    Private DragRow As Integer = -1
    ''' <summary>
    ''' Consecutive Timer1 ticks spent over the same DragRow/DragCol cell; above 12 (about 1.3 s at
    ''' the default 100 ms interval) the folder's tree opens, and setting it to -1 means a full 13
    ''' more ticks are needed before it fires again.
    ''' </summary>
    Private DragTickCount As Integer = 0
    ''' <summary>
    ''' Title, URL and target position of the page in the active browser, rewritten by Timer1; Top
    ''' and Left of -1 mean no position is known, and Position then leaves the form where it is.
    ''' </summary>
    Private DisplayedPage As DISPLAYED_PAGE = Nothing
    ''' <summary>
    ''' Kept True while the settings dialog is modal, so MouseOver reports True and Timer1 does not
    ''' fade the form behind the dialog.
    ''' </summary>
    Private bSettingsOpen As Boolean = False
    ''' <summary>
    ''' Holds the result of clsUniloc.saInitSA; while it differs from -1, every Timer1 tick also
    ''' calls clsUniloc.saIsOkay and closes the form on a negative result.
    ''' </summary>
    Private licenseState As Integer = -1
    ''' <summary>
    ''' One DDE conversation kept across ticks for the "FireFox" service; it is created lazily in
    ''' Timer1 and disconnected in FormClosing.
    ''' </summary>
    Private client As DdeClient = Nothing
    Private bFormMouseHover As Boolean = False
    Private bCellMouseHover As Boolean = False
    ''' <summary>
    ''' Reassigned on every Timer1 pass over the shell windows, so WithEvents rebinds to the browser
    ''' last examined.
    ''' </summary>
    Dim WithEvents IE As InternetExplorer
    Dim WithEvents CurrentDoc As HTMLDocument

    ''' <summary>
    ''' Panel layouts used by ToggleStage; ActiveStage and PreviousStage store these values as
    ''' Integers.
    ''' </summary>
    Private Enum Stages
        Staged = 0
        OneSixty = 1
        Eighty = 2
        One = 3
        Tray = 4
    End Enum

    ''' <summary>
    ''' Names match JSON property names in the session file; GetFFUrls parses the first property of
    ''' each object case-insensitively into this enum to know which kind of object it is inside.
    ''' </summary>
    Private Enum Tokens
        none
        state
        windows
        tabs
        entries
        url
    End Enum

    ''' <summary>
    ''' Modifier flags for RegisterHotKey; they are combined by addition, so CONTROL + SHIFT gives 2
    ''' + 4 = 6.
    ''' </summary>
    Private Enum modKeys
        ALT = &H1
        CONTROL = &H2
        SHIFT = &H4
        WIN = &H8
    End Enum

    ''' <summary>
    ''' Message the system posts to this window when the registered hotkey is pressed.
    ''' </summary>
    Private Const WM_HOTKEY = &H312
    Private hotkeyID As Integer

    Public Structure DISPLAYED_PAGE
        Dim Url As String
        Dim Title As String
        Dim Top As Integer
        Dim Left As Integer
    End Structure

#End Region


#Region "Searching"

    ''' <summary>
    ''' Backing fields for ActiveStage and PreviousStage; both start at 0, which is Stages.Staged,
    ''' until Load calls ToggleStage.
    ''' </summary>
    Private m_intActiveStage As Integer
    Private m_intPreviousStage As Integer
    Private m_enumSearchType As frmMain.SearchTypes = frmMain.SearchTypes.Search
    Private m_boolSearchSingle As Boolean = False

    ''' <summary>
    ''' Current layout as a Stages value; ToggleStage sets it and the click handlers read it to
    ''' decide where to go next.
    ''' </summary>
    Public Property ActiveStage() As Integer
        Get
            Return m_intActiveStage
        End Get
        Set(ByVal Value As Integer)
            m_intActiveStage = Value
        End Set
    End Property

    ''' <summary>
    ''' Layout that was active before the last ToggleStage call, used to restore the panel from the
    ''' tray or from the staging view.
    ''' </summary>
    Public Property PreviousStage() As Integer
        Get
            Return m_intPreviousStage
        End Get
        Set(ByVal Value As Integer)
            m_intPreviousStage = Value
        End Set
    End Property

    ''' <summary>
    ''' Search categories chosen by the link labels; DoSearch maps each one to the title of a
    ''' bookmark in the folder at cell (0,0).
    ''' </summary>
    Public Enum SearchTypes
        Tags
        Social
        Shopping
        Wiki
        Search
    End Enum

    Public Property SearchType() As SearchTypes
        Get
            Return m_enumSearchType
        End Get
        Set(ByVal Value As SearchTypes)
            m_enumSearchType = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, DoSearch opens only the first search URL of the chosen category instead of all of
    ''' them.
    ''' </summary>
    Public Property SearchSingle() As Boolean
        Get
            Return m_boolSearchSingle
        End Get
        Set(ByVal Value As Boolean)
            m_boolSearchSingle = Value
        End Set
    End Property

    ''' <summary>
    ''' Moves the form to the position Timer1 worked out under the browser's address bar; both
    ''' coordinates must be above -1, so the -1 reset after a failed read leaves the form in place.
    ''' </summary>
    Private Sub Position()
        If _
            DisplayedPage.Top > -1 And _
            DisplayedPage.Left > -1 _
        Then
            Me.Top = DisplayedPage.Top
            Me.Left = DisplayedPage.Left
        End If
    End Sub
#End Region

#Region "Form Methods"
    ''' <summary>
    ''' Applies a layout by fixing the form and bookmark grid heights and choosing which button
    ''' panel shows; with 17-pixel rows, a grid 172 pixels high shows 10 rows × 8 columns = 80
    ''' cells, and one 344 pixels high shows 20 × 8 = 160 cells.
    ''' </summary>
    Private Sub ToggleStage(ByVal intNewStage As Stages)
        PreviousStage = ActiveStage
        ActiveStage = intNewStage

        Select Case ActiveStage
            Case Stages.Staged
                NotifyIcon1.Visible = False
                Me.Visible = True
                Me.Opacity = 1
                ' The staging view keeps the bookmark grid at 10 rows and makes the form tall
                ' enough to show pnlStaged beneath it.
                Me.Height = 470
                pnlStageButtons.Visible = True
                Panel1.Visible = False
                c1gBookmarks.Height = 172
                c1bShowStage.Text = "Hide Stage"
            Case Stages.OneSixty
                ' 344 pixels fits all 20 rows set up by LoadPrimes.
                c1gBookmarks.Height = 344
                C1Button2.Text = "Show 1"
                Me.Height = 427
                pnlStageButtons.Visible = False
                Panel1.Visible = True
                Me.Visible = True
                NotifyIcon1.Visible = False
                Me.Opacity = 1
                c1bShowStage.Text = "Show Stage"
            Case Stages.Eighty
                Me.Height = 257
                C1Button2.Text = "Show 160"
                c1gBookmarks.Height = 172
                pnlStageButtons.Visible = False
                Panel1.Visible = True
                Me.Visible = True
                NotifyIcon1.Visible = False
                Me.Opacity = 1
                c1bShowStage.Text = "Show Stage"
            Case Stages.One
                Me.Height = 114
                Dim rkReg As RegistryKey
                Dim rkApp As RegistryKey
                Dim intSavedOpacity As Integer
                C1Button2.Text = "Show 80"
                ' 18 pixels shows just the first 17-pixel row of folder cells.
                c1gBookmarks.Height = 18
                pnlStageButtons.Visible = False
                Panel1.Visible = True
                Me.Visible = True
                NotifyIcon1.Visible = False
                ' CreateSubKey opens the application key when it exists and creates it otherwise,
                ' so the read below works on first run too.
                rkReg = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
                rkApp = rkReg.CreateSubKey("Search-n-Mark")
                intSavedOpacity = rkApp.GetValue("Opacity", 100)
                ' Saved opacity is a percentage plus a 0.1 floor; for example, a stored 50 gives
                ' 0.1 + 0.5 = 0.6, and the default 100 gives 1.1.
                Me.Opacity = 0.1 + (intSavedOpacity / 100)
                c1bShowStage.Text = "Show Stage"
            ' Hides the form and shows the tray icon; the tray icon and the click handlers use
            ' PreviousStage to bring the last layout back.
            Case Stages.Tray
                c1bShowStage.Text = "Show Stage"
                Me.Visible = False
                NotifyIcon1.Visible = True
        End Select

        ' Timer1 only polls browsers while the panel is on screen, so in the tray no browser
        ' polling or fading takes place.
        Timer1.Enabled = Me.Visible

        ' Popups opened from the old layout are always hidden, so they cannot stay over cells that
        ' have moved.
        frmTree.Instance.Visible = False
        frmPrimeFolderSettings.Instance.Visible = False

    End Sub

    ''' <summary>
    ''' Handles the global hotkey. When the panel is hidden, the hotkey shows the one-row strip. A
    ''' second press within 3 seconds of that opens the staging view and collects open pages. Any
    ''' other press hides the panel to the tray.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case (m.Msg)
            Case WM_HOTKEY
                ' WParam carries the id passed to RegisterHotKey, so other hotkeys aimed at this
                ' window are ignored.
                If m.WParam.ToInt32 = hotkeyID Then
                    If Me.Visible = False Then
                        ToggleStage(Stages.One)
                        Stage1Time = Now
                        Position()
                    Else
                        ' DateDiff in seconds counts whole second boundaries, so a press 2.9 s
                        ' after Stage1Time can count as 2 or 3 depending on where the boundaries
                        ' fall.
                        If ActiveStage = Stages.One And DateDiff(DateInterval.Second, Stage1Time, Now) < 3 Then
                            ToggleStage(Stages.Staged)
                            ' Refills the found columns from every browser source and then moves
                            ' the new entries into the staged columns.
                            GetIEUrls()
                            GetFFUrls()
                            GetChromeUrls()
                            AddToStage()
                            Position()
                        Else
                            ToggleStage(Stages.Tray)
                        End If
                    End If
                End If
        End Select
        ' Every message, the hotkey included, still reaches the base form procedure.
        MyBase.WndProc(m)
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Releases the hotkey and its atom, so the Ctrl+Shift combination is free again after
        ' exit.
        Dim result As Integer = UnregisterHotKey(Handle, hotkeyID)
        GlobalDeleteAtom(hotkeyID)

        ' Disconnect fails when no DDE client was ever created; the exception is ignored so that
        ' closing always goes on.
        Try
            client.Disconnect()
        Catch ex As Exception

        End Try
        client = Nothing
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Colours the search link labels to match the default category before the form is first
        ' shown.
        ToggleSearchState()

        Dim result As Integer

        ' The panel always starts as the one-row strip.
        ToggleStage(Stages.One)
        c1bShowStage.BackColor = Color.FromArgb(153, 204, 255)
        c1bClearStage.BackColor = Color.FromArgb(153, 204, 255)
        c1bRefreshURLs.BackColor = Color.FromArgb(153, 204, 255)
        c1bStageURLs.BackColor = Color.FromArgb(153, 204, 255)

        ' The atom value doubles as the hotkey id; vk 0 with CONTROL + SHIFT registers the
        ' modifier pair on its own.
        hotkeyID = GlobalAddAtom("Ctrl-Shft")
        result = RegisterHotKey(Handle, hotkeyID, modKeys.CONTROL + modKeys.SHIFT, 0)

        CreateDatabase()
        LoadPrimes()
        ' Each popup is shown once with this form as owner and then hidden, so later code only
        ' toggles Visible on an existing owned window.
        frmTree.Instance.Show(Me)
        frmTree.Instance.Visible = False

        frmPrimeFolderSettings.Instance.Show(Me)
        frmPrimeFolderSettings.Instance.Visible = False

        ' With -1 coordinates, Position does nothing until Timer1 has found a browser.
        DisplayedPage.Top = -1
        DisplayedPage.Left = -1
        DisplayedPage.Url = ""
        DisplayedPage.Title = ""

        ' A result other than -1 turns on the periodic clsUniloc.saIsOkay check in Timer1_Tick.
        licenseState = clsUniloc.saInitSA(0)

    End Sub

    ''' <summary>
    ''' Rebuilds every folder cell from clsPrimeFolderManager. Each folder's name becomes the cell
    ''' text, the folder object is stored as cell user data, and a style named after the folder
    ''' carries its font and colours.
    ''' </summary>
    Public Sub LoadPrimes()
        Dim FolderMgr As clsPrimeFolderManager = clsPrimeFolderManager.Instance
        Dim Folders As List(Of clsPrimeFolder) = FolderMgr.GetAllFolders

        ' Setting the row count to 0 and then back to 20 discards all cell text, user data and
        ' styles, so folders that were moved or deleted leave no trace.
        Me.c1gBookmarks.Rows.Count = 0
        Me.c1gBookmarks.Rows.Count = 20

        Dim Style As CellStyle

        For Each Folder As clsPrimeFolder In Folders
            Me.c1gBookmarks.Item(Folder.Row, Folder.Column) = Folder.FolderName
            Me.c1gBookmarks.SetUserData(Folder.Row, Folder.Column, Folder)
            ' Styles are keyed by folder name, so two folders with the same name work on a style
            ' of the same name.
            Style = Me.c1gBookmarks.Styles.Add(Folder.FolderName)
            Style.Font = MakeFont(Folder.FolderFont)

            If String.IsNullOrEmpty(Folder.BackColor) Then
                Style.BackColor = Color.White
            Else
                ' Colours are stored as signed ARGB integers in text; for example, "-1" parses to
                ' opaque white and "-16777216" to opaque black.
                Style.BackColor = Color.FromArgb(Integer.Parse(Folder.BackColor.Trim))
            End If

            If Not String.IsNullOrEmpty(Folder.ForeColor) Then
                Style.ForeColor = Color.FromArgb(Integer.Parse(Folder.ForeColor.Trim))
            End If

            Me.c1gBookmarks.SetCellStyle(Folder.Row, Folder.Column, Style)
        Next
    End Sub

    Public Sub DisplayError(ByVal message As String)
        MessageBox.Show(Me, message, "Search-n-Mark", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Redraws a single folder cell the same way LoadPrimes does; when no folder exists at that row
    ''' and column, the cell is left unchanged.
    ''' </summary>
    Public Sub LoadPrime(ByVal Row As Integer, ByVal Column As Integer)
        Dim FolderMgr As clsPrimeFolderManager = clsPrimeFolderManager.Instance
        Dim Folder As clsPrimeFolder

        Folder = FolderMgr.GetPrimeFolder(Row, Column)

        If Not Folder Is Nothing Then

            Me.c1gBookmarks.Item(Folder.Row, Folder.Column) = Folder.FolderName
            Me.c1gBookmarks.SetUserData(Folder.Row, Folder.Column, Folder)
            Dim Style As CellStyle = Me.c1gBookmarks.Styles.Add(Folder.FolderName)
            Style.Font = MakeFont(Folder.FolderFont)

            If String.IsNullOrEmpty(Folder.BackColor) Then
                Style.BackColor = Color.White
            Else
                Style.BackColor = Color.FromArgb(Integer.Parse(Folder.BackColor.Trim))
            End If

            If Not String.IsNullOrEmpty(Folder.ForeColor) Then
                Style.ForeColor = Color.FromArgb(Integer.Parse(Folder.ForeColor.Trim))
            End If

            Me.c1gBookmarks.SetCellStyle(Folder.Row, Folder.Column, Style)

        End If

    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Toggles the staging view; leaving it restores whatever layout was active before, because
    ''' ToggleStage recorded it in PreviousStage.
    ''' </summary>
    Private Sub c1bShowStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1bShowStage.Click
        If ActiveStage = Stages.Staged Then
            ToggleStage(PreviousStage)
        Else
            ToggleStage(Stages.Staged)
        End If
    End Sub

    ''' <summary>
    ''' The button's caption, set by ToggleStage, holds the next layout, so repeated clicks cycle
    ''' One → Eighty → OneSixty → One.
    ''' </summary>
    Private Sub C1Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button2.Click
        If C1Button2.Text = "Show 1" Then
            ToggleStage(Stages.One)
        ElseIf C1Button2.Text = "Show 80" Then
            ToggleStage(Stages.Eighty)
        ElseIf C1Button2.Text = "Show 160" Then

            ' The 160-cell view can be gated: when the registry value s160Chk is the text "True",
            ' the typed input must equal the stored s160Pass value.
            Dim rkReg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            Dim rkApp As RegistryKey = rkReg.CreateSubKey("Search-n-Mark")

            Dim Password As String = rkApp.GetValue("s160Chk")
            If "True" = Password Then
                Password = rkApp.GetValue("s160Pass")
                ' When the gate is on but no password is stored, the click does nothing.
                If Not String.IsNullOrEmpty(Password) Then
                    Dim InputForm As frmInputForm = New frmInputForm("Show 160", "Please enter your password.")
                    Dim Result As DialogResult = InputForm.ShowDialog(Me)
                    If Result = Windows.Forms.DialogResult.OK Then
                        Dim Input As String = InputForm.Input
                        If Password = Input Then
                            ToggleStage(Stages.OneSixty)
                        Else
                            MessageBox.Show(Me, "Invalid Password", "Error", MessageBoxButtons.OK)
                        End If
                    End If
                End If
            Else
                ToggleStage(Stages.OneSixty)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The flag set around the modal dialog keeps MouseOver True, so Timer1 leaves the form opaque
    ''' while settings are open.
    ''' </summary>
    Private Sub C1Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button10.Click
        bSettingsOpen = True
        Dim frmSettingsDialog As New frmSettings
        frmSettingsDialog.ShowDialog(Me)
        bSettingsOpen = False
    End Sub

    Private Sub C1Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button7.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles a press on a folder cell. On a user folder, a drag starts first and blocks until it
    ''' ends. The click is then handled: a right click opens folder settings, and a left click opens
    ''' the folder's tree.
    ''' </summary>
    Private Sub c1gBookmarks_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles c1gBookmarks.MouseDown
        Dim hti As HitTestInfo
        Dim lPoint As Point

        lPoint.X = e.X
        lPoint.Y = e.Y
        hti = Me.c1gBookmarks.HitTest(lPoint)

        Dim clickedFolder As clsPrimeFolder = Nothing

        ' HitTest returns -1 for a row or column outside the cells, and then no cell is selected
        ' and no folder is read.
        If hti.Column > -1 And hti.Row > -1 Then
            Me.c1gBookmarks.Select(hti.Row, hti.Column)
            clickedFolder = Me.c1gBookmarks.GetUserData(hti.Row, hti.Column)
        End If

        ' Only user folders can be dragged; system folders stay where they are.
        If Not IsNothing(clickedFolder) Then
            If clickedFolder.FolderType = clsPrimeFolder.FolderTypes.User Then
                Dim dragInfo As New DragInfo
                dragInfo.Source = DragInfo.DragSource.PrimeFolder
                dragInfo.PrimeFolderId = clickedFolder.FolderId
                Me.DoDragDrop(dragInfo, DragDropEffects.Copy)
            End If
        End If

        ' Turns a never-written cell into "", so the ToString calls below have a value to work on.
        If Me.c1gBookmarks.Item(Me.c1gBookmarks.Row, Me.c1gBookmarks.Col) Is Nothing Then
            Me.c1gBookmarks.Item(Me.c1gBookmarks.Row, Me.c1gBookmarks.Col) = ""
        End If

        ' Right click on an empty cell opens settings for a new folder (FolderID -1) at that
        ' position; on a filled cell it opens them for the existing folder, but only when its
        ' FolderType is above 0.
        If e.Button = Windows.Forms.MouseButtons.Right Then

            If String.IsNullOrEmpty(Me.c1gBookmarks.Item(Me.c1gBookmarks.Row, Me.c1gBookmarks.Col).ToString.Trim) Then

                frmPrimeFolderSettings.Instance.Clear()
                frmPrimeFolderSettings.Instance.FolderID = -1
                frmPrimeFolderSettings.Instance.RowPos = Me.c1gBookmarks.Row
                frmPrimeFolderSettings.Instance.ColPos = Me.c1gBookmarks.Col
                frmPrimeFolderSettings.Instance.ShowSettings()

            Else

                Dim folder As clsPrimeFolder = Me.c1gBookmarks.GetUserData(Me.c1gBookmarks.Row, Me.c1gBookmarks.Col)

                frmPrimeFolderSettings.Instance.Clear()

                frmPrimeFolderSettings.Instance.FolderID = folder.FolderId
                frmPrimeFolderSettings.Instance.RowPos = Me.c1gBookmarks.Row
                frmPrimeFolderSettings.Instance.ColPos = Me.c1gBookmarks.Col
                If folder.FolderType > 0 Then
                    frmPrimeFolderSettings.Instance.ShowSettings()
                End If
            End If

            ' Redraws all cells in case the settings popup changed a folder.
            LoadPrimes()

        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

            If Not IsNothing(clickedFolder) AndAlso Not String.IsNullOrEmpty(Me.c1gBookmarks.Item(Me.c1gBookmarks.Row, Me.c1gBookmarks.Col).ToString.Trim) Then
                frmTree.Instance.FolderID = clickedFolder.FolderId
                frmTree.Instance.ShowTree()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Polling is paused while the modal dialog is open and started again afterwards.
    ''' </summary>
    Private Sub c1bSocialMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1bSocialMarkers.Click
        Timer1.Enabled = False
        Dim frmCloudMarkersDialog As New frmCloudMarkers
        frmCloudMarkersDialog.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Toggles between the tray and the last visible layout.
    ''' </summary>
    Private Sub ShowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowToolStripMenuItem.Click
        If Me.Visible Then
            ToggleStage(Stages.Tray)
        Else
            ToggleStage(PreviousStage)
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking the tray icon hides the panel, or restores the layout that was active before
    ''' the tray.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        If Me.Visible Then
            ToggleStage(Stages.Tray)
        Else
            ToggleStage(PreviousStage)
        End If
    End Sub

    Private Sub C1Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button4.Click
        ToggleStage(Stages.Tray)
    End Sub

    ''' <summary>
    ''' Clears only the found columns 4 and 5, keeping the staged pages, then reads the open pages
    ''' again.
    ''' </summary>
    Private Sub c1bRefreshURLs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1bRefreshURLs.Click
        c1gStage.Clear(ClearFlags.Content, 0, 4, c1gStage.Rows.Count - 1, 5)
        c1gStage.ScrollBars = System.Windows.Forms.ScrollBars.None
        GetIEUrls()
        GetFFUrls()
        GetChromeUrls()
    End Sub

    ''' <summary>
    ''' Reads open pages from the first top-level window of class Chrome_XPFrame. Each
    ''' Chrome_AutocompleteEditView child gives a URL through its accessible "Location" child. Every
    ''' child gets the frame's caption as its title.
    ''' </summary>
    Public Sub GetChromeUrls()
        '-------------------------------------------------------------------
        ' Description: Get list of urls from Google Chrome.
        '-------------------------------------------------------------------

        Dim lHwnd1 As Integer = 0
        Dim lHwnd2 As Integer = 0

        Dim lHwnd As Integer
        ' A zero parent and zero child-after search the top-level windows, and the call returns
        ' only the first match.
        Dim retVal As Integer = FindWindowEx(lHwnd1, lHwnd2, "Chrome_XPFrame", vbNullString)
        lHwnd = retVal

        If retVal Then

            Dim lHwnd3 As Integer = retVal
            Dim lHwnd4 As Integer = 0

            ' Passing the previous match as the child-after handle walks all such children one by
            ' one until FindWindowEx returns 0.
            retVal = FindWindowEx(lHwnd3, lHwnd4, "Chrome_AutocompleteEditView", vbNullString)

            Do Until retVal <= 0

                '*** Get information for this candidate
                Dim doc As Accessibility.IAccessible = Nothing
                ' Argument required by AccessibleObjectFromWindow()
                Dim id As Integer = 0 'OBJID_CLIENT = &HFFFFFFFC
                ' The interface ID of the requested interface
                Dim riid As New Guid("618736E0-3C3D-11CF-810C-00AA00389B71")
                ' Get the IAccessible
                Dim hr As Integer = AccessibleObjectFromWindow(retVal, id, riid, doc)

                Dim url As String = ""
                Dim title As String = ""

                Dim sao As New SystemAccessibleObject(doc, 0)
                For Each a As SystemAccessibleObject In sao.Children
                    If a.Name = "Location" Then
                        url = a.Value
                        Exit For
                    End If
                Next

                ' The StringBuilder gets one extra character so GetWindowText has room for the
                ' terminating null.
                Dim textLen As Integer = GetWindowTextLength(lHwnd)
                Dim sb As New StringBuilder(textLen + 1)
                GetWindowText(lHwnd, sb, sb.Capacity)
                ' The browser suffix is removed so that only the page title is stored.
                title = sb.ToString.Replace(" - Google Chrome", "")

                AddToUrlList(title, url)

                lHwnd3 = lHwnd
                lHwnd4 = retVal

                retVal = FindWindowEx(lHwnd3, lHwnd4, "Chrome_AutocompleteEditView", vbNullString)

            Loop

        End If


    End Sub

    ''' <summary>
    ''' Reads the session file found by clsImportFF.FFPath with a streaming JSON reader. It collects
    ''' each entry's url and title. When a tab's 1-based "index" appears, it adds that entry and
    ''' starts collecting for the next tab. Any exception ends the scan silently, and entries added
    ''' before it are kept.
    ''' </summary>
    Public Sub GetFFUrls()
        Dim fname As String = clsImportFF.FFPath("sessionstore.js")
        ' Nothing is added when the session file does not exist.
        If Not System.IO.File.Exists(fname) Then Exit Sub

        Dim ffJSON As List(Of String) = New List(Of String)
        Dim ffJSON_Titles As List(Of String) = New List(Of String)

        Dim startObj As Boolean = False
        Dim children As Boolean = False
        Dim Token As Tokens = Tokens.none
        Dim propName As String = ""
        Dim jsonString As String = ""
        Dim jsonTitle As String = ""
        Dim textReader As System.IO.TextReader = System.IO.File.OpenText(fname)
        ' Reads and discards the first character, so JSON parsing starts at the second character.
        textReader.Read()
        Dim reader As JsonTextReader = New JsonTextReader(textReader)

        Try

            ' The reader is a state machine: Token records the first property of the current
            ' object, propName the latest property, and children is True from a "children"
            ' property until the next EndArray.
            While reader.Read
                Select Case reader.TokenType.ToString
                    Case "StartObject"
                        startObj = True
                    Case "StartArray"

                    Case "PropertyName"
                        ' Only the first property after StartObject sets Token; a name that is not
                        ' a Tokens member leaves Token as it was.
                        If startObj Then
                            Dim named As Tokens
                            If [Enum].TryParse(reader.Value.ToString, True, named) Then Token = named
                            startObj = False
                        End If
                        propName = reader.Value.ToString
                        ' While children is True, string values are ignored, so nested child
                        ' entries do not overwrite the values of the entry that contains them.
                        If reader.Value.ToString = "children" Then
                            children = True
                        End If
                    Case "String"
                        If Not children Then
                            If Token = Tokens.url And propName = "url" Then
                                jsonString = reader.Value.ToString
                            ElseIf Token = Tokens.url And propName = "title" Then
                                jsonTitle = reader.Value.ToString
                            End If
                        End If
                    Case "Integer"
                        ' The index is 1-based; for example, with entries A, B and C collected and
                        ' index 2, the list adds B, then both lists are emptied for the next tab.
                        If Token = Tokens.url And propName = "index" Then
                            Dim index As Integer = Integer.Parse(reader.Value)
                            If index >= 1 And index <= ffJSON.Count Then AddToUrlList(ffJSON_Titles(index - 1), ffJSON(index - 1))
                            ffJSON_Titles.Clear()
                            ffJSON.Clear()
                        End If
                    Case "EndObject"
                        ' Closes an entry object: the title is stored, or the URL when the title
                        ' is empty, and the pair is queued by position in the two lists.
                        If Token = Tokens.url And Not children And Not String.IsNullOrEmpty(jsonString) Then
                            If String.IsNullOrEmpty(jsonTitle) Then
                                ffJSON_Titles.Add(jsonString)
                            Else
                                ffJSON_Titles.Add(jsonTitle)
                            End If
                            ffJSON.Add(jsonString)
                            jsonString = ""
                            jsonTitle = ""
                        End If

                    ' The first EndArray after a "children" property clears the flag.
                    Case "EndArray"
                        If children Then
                            children = False
                        End If
                End Select
            End While
        Catch ex As Exception

        End Try


        reader.Close()
    End Sub

    ''' <summary>
    ''' Lists the windows in ShellWindows and adds each one whose document is an HTMLDocument, which
    ''' leaves out windows that hold no web page. An exception stops the loop and keeps what was
    ''' already added.
    ''' </summary>
    Private Sub GetIEUrls()
        Dim things As ShellWindows = New ShellWindows
        Dim thing As InternetExplorer

        Try
            For Each thing In things
                If Not IsNothing(thing.Document) Then

                    If TypeOf thing.Document Is HTMLDocument Then
                        AddToUrlList(thing.LocationName, thing.LocationURL)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the name or the URL already appears on either side of any row: staged in
    ''' columns 1 and 2, or found in columns 4 and 5.
    ''' </summary>
    Private Function IsStageDup(ByVal sName As String, ByVal sURL As String) As Boolean
        Dim i As Integer
        For i = 0 To c1gStage.Rows.Count - 1
            If Not IsNothing(c1gStage.Item(i, 1)) Then
                ' A match on the name alone counts, so two different URLs with the same title are
                ' treated as duplicates.
                If c1gStage.Item(i, 1) = sName Or c1gStage.Item(i, 2) = sURL Then
                    Return True
                End If
            End If
            If Not IsNothing(c1gStage.Item(i, 4)) Then
                If c1gStage.Item(i, 4) = sName Or c1gStage.Item(i, 5) = sURL Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Puts a found page into columns 4 and 5 of the first row whose column 4 is empty, and adds a
    ''' new row when every row is filled. Duplicates of anything already on the grid are skipped.
    ''' </summary>
    Private Sub AddToUrlList(ByVal strName As String, ByVal strURL As String)

        Dim bFound As Boolean = False
        Dim iCol As Integer

        If IsStageDup(strName, strURL) Then
            Exit Sub
        End If

        Dim iRow As Integer
        ' When the loop finds no free row, iRow ends one past the last row, and the block below
        ' appends a row to replace it.
        For iRow = 0 To c1gStage.Rows.Count - 1
            If IsNothing(c1gStage.Item(iRow, 4)) Then
                bFound = True
                iCol = 4
                Exit For
            End If
        Next

        If Not bFound Then

            c1gStage.Rows.Count = c1gStage.Rows.Count + 1
            iRow = c1gStage.Rows.Count - 1
            iCol = 4

        End If

        ' 10 rows fill the 172-pixel grid at 17 pixels each, so the vertical scrollbar is shown
        ' from the eleventh row on.
        If c1gStage.Rows.Count > 10 Then
            c1gStage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        End If

        c1gStage.Item(iRow, iCol) = strName

        c1gStage.Item(iRow, iCol + 1) = strURL

    End Sub

    ''' <summary>
    ''' Moves every found page (columns 4 and 5) into the first row whose staged URL (column 2) is
    ''' empty, adding a row when none is free. The found cells are then cleared. A found URL already
    ''' staged is left where it is.
    ''' </summary>
    Private Sub AddToStage()

        For i As Integer = 0 To c1gStage.Rows.Count - 1

            ' Each found row is compared against the staged URLs, so one call costs rows × rows
            ' comparisons.
            If Not String.IsNullOrEmpty(c1gStage.Item(i, 5)) Then

                Dim dupFound = False
                Dim firstBlank = -1

                For ii As Integer = 0 To c1gStage.Rows.Count - 1
                    If Not String.IsNullOrEmpty(c1gStage.Item(ii, 2)) Then
                        If c1gStage.Item(ii, 2) = c1gStage.Item(i, 5) Then
                            dupFound = True
                        End If
                    Else
                        If firstBlank = -1 Then firstBlank = ii
                    End If
                Next

                ' firstBlank is the first row with an empty staged URL at the time of the scan;
                ' when a found page is moved into its own row, that row is cleared on the found
                ' side only.
                If Not dupFound Then

                    If firstBlank = -1 Then
                        c1gStage.Rows.Add(1)
                        firstBlank = c1gStage.Rows.Count - 1
                    End If

                    c1gStage.Item(firstBlank, 1) = c1gStage.Item(i, 4)
                    c1gStage.Item(firstBlank, 2) = c1gStage.Item(i, 5)
                    ' Only the found pair is cleared; check marks in column 3 stay as they are.
                    c1gStage.Clear(ClearFlags.Content, i, 4, i, 5)

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Clears the text of both the found and the staged columns, but leaves the rows, so the row
    ''' count and the checkbox columns are unchanged.
    ''' </summary>
    Private Sub c1bClearStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1bClearStage.Click
        c1gStage.Clear(ClearFlags.Content, 0, 4, c1gStage.Rows.Count - 1, 5)
        c1gStage.Clear(ClearFlags.Content, 0, 1, c1gStage.Rows.Count - 1, 2)
        c1gStage.ScrollBars = System.Windows.Forms.ScrollBars.None
    End Sub

    Private Sub c1bStageURLs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1bStageURLs.Click
        AddToStage()
    End Sub

    ''' <summary>
    ''' Clicking column 0 or 3 flips that row's checkbox. A drag then starts with every checked row
    ''' on both sides. When nothing is checked, the drag carries the pair in the clicked row on the
    ''' clicked side.
    ''' </summary>
    Private Sub c1gStage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles c1gStage.MouseDown
        Dim sToolTip As String = ""
        If c1gStage.Row > -1 Then
            If c1gStage.Col = 0 Or c1gStage.Col = 3 Then
                If c1gStage.GetCellCheck(c1gStage.Row, c1gStage.Col) = CheckEnum.Unchecked Then
                    c1gStage.SetCellCheck(c1gStage.Row, c1gStage.Col, CheckEnum.Checked)
                Else
                    c1gStage.SetCellCheck(c1gStage.Row, c1gStage.Col, CheckEnum.Unchecked)
                End If
            End If

            'Begin Dragging
            Dim dragInfo As New DragInfo

            dragInfo.Source = DragInfo.DragSource.StagedBookmark

            'Add Checked rows
            Dim i As Integer
            ' A row is taken only when both its title and URL are set, so a checked but empty row
            ' adds nothing.
            For i = 0 To c1gStage.Rows.Count - 1
                If c1gStage.GetCellCheck(i, 0) = CheckEnum.Checked Then
                    If Not String.IsNullOrEmpty(c1gStage.Item(i, 1)) And Not String.IsNullOrEmpty(c1gStage.Item(i, 2)) Then
                        Dim bookmark As New clsBookmark
                        bookmark.Title = c1gStage.Item(i, 1).ToString
                        bookmark.Url = c1gStage.Item(i, 2).ToString
                        bookmark.Type = clsBookmark.BookmarkTypes.Bookmark

                        dragInfo.Bookmarks.Add(bookmark)
                    End If
                End If
                If c1gStage.GetCellCheck(i, 3) = CheckEnum.Checked Then
                    If Not String.IsNullOrEmpty(c1gStage.Item(i, 4)) And Not String.IsNullOrEmpty(c1gStage.Item(i, 5)) Then
                        Dim bookmark As New clsBookmark
                        bookmark.Title = c1gStage.Item(i, 4).ToString
                        bookmark.Url = c1gStage.Item(i, 5).ToString
                        bookmark.Type = clsBookmark.BookmarkTypes.Bookmark

                        dragInfo.Bookmarks.Add(bookmark)
                    End If
                End If
            Next

            'Add selected cells (one row only).
            If dragInfo.Bookmarks.Count = 0 Then
                ' Fallback when nothing is checked: the title/URL pair is selected so the user
                ' sees what is being dragged.
                Dim bookmark As New clsBookmark
                If c1gStage.Col = 1 Or c1gStage.Col = 2 Then
                    c1gStage.Select(c1gStage.Row, 1, c1gStage.Row, 2)
                    If Not String.IsNullOrEmpty(c1gStage.Item(c1gStage.Row, 1)) And Not String.IsNullOrEmpty(c1gStage.Item(c1gStage.Row, 2)) Then
                        bookmark.Title = c1gStage.Item(c1gStage.Row, 1).ToString
                        bookmark.Url = c1gStage.Item(c1gStage.Row, 2).ToString
                        bookmark.Type = clsBookmark.BookmarkTypes.Bookmark
                        dragInfo.Bookmarks.Add(bookmark)
                    End If
                ElseIf c1gStage.Col = 4 Or c1gStage.Col = 5 Then
                    c1gStage.Select(c1gStage.Row, 4, c1gStage.Row, 5)
                    If Not String.IsNullOrEmpty(c1gStage.Item(c1gStage.Row, 4)) And Not String.IsNullOrEmpty(c1gStage.Item(c1gStage.Row, 5)) Then
                        bookmark.Title = c1gStage.Item(c1gStage.Row, 4).ToString
                        bookmark.Url = c1gStage.Item(c1gStage.Row, 5).ToString
                        bookmark.Type = clsBookmark.BookmarkTypes.Bookmark
                        dragInfo.Bookmarks.Add(bookmark)
                    End If
                End If
            End If

            ' Blocks until the drop ends; c1gBookmarks_DragDrop reads the DragInfo as the
            ' StagedBookmark source.
            c1gStage.DoDragDrop(dragInfo, DragDropEffects.Copy)
        End If
    End Sub

    Private Sub c1BSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles c1BSearch.Click
        DoSearch()
    End Sub

    Private Sub LinkLabel6_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked
        DoSearch()
    End Sub

    ''' <summary>
    ''' Opens a search for c1TSearch.Text. The category selects a bookmark by title among the
    ''' bookmarks of the folder at cell (0,0). Each child URL of that bookmark has "TEST" replaced
    ''' by the URL-encoded query and is opened with the shell.
    ''' </summary>
    Private Sub DoSearch()
        If String.IsNullOrEmpty(c1TSearch.Text) Then
            MessageBox.Show("Please enter search criteria.")
            Exit Sub
        End If

        Dim strType As String
        Select Case SearchType
            Case frmMain.SearchTypes.Tags
                strType = "Tags"
            Case frmMain.SearchTypes.Search
                strType = "Search"
            Case frmMain.SearchTypes.Shopping
                strType = "Shop"
            Case frmMain.SearchTypes.Social
                strType = "Social"
            Case frmMain.SearchTypes.Wiki
                strType = "Wiki"
            Case Else
                strType = "Error"
        End Select

        Dim primeMgr As clsPrimeFolderManager = clsPrimeFolderManager.Instance
        ' Nothing is opened when no folder exists at cell (0,0) or none of its bookmarks has the
        ' category title.
        Dim primeFolder As clsPrimeFolder = primeMgr.GetPrimeFolder(0, 0)

        If primeFolder IsNot Nothing Then
            Dim bookmarkMgr As clsBookmarkManager = clsBookmarkManager.Instance

            Dim primeBookmarks As List(Of clsBookmark) = bookmarkMgr.GetPrimeBookmarks(primeFolder.FolderId)

            For Each bookmark As clsBookmark In primeBookmarks
                If bookmark.Title = strType Then
                    Dim searchBookmarks As List(Of clsBookmark) = bookmarkMgr.GetChildBookmarks(bookmark.Id)
                    For Each searchBookmark As clsBookmark In searchBookmarks
                        Dim strSearch As String = searchBookmark.Url
                        ' UrlEncode turns the query red shoes into red+shoes before it is put into
                        ' each URL.
                        strSearch = strSearch.Replace("TEST", HttpUtility.UrlEncode(c1TSearch.Text))

                        Process.Start(strSearch)
                        ' With SearchSingle on, only the first child URL is opened; only the first
                        ' bookmark with a matching title is ever used.
                        If SearchSingle Then
                            Exit For
                        End If
                    Next
                    Exit Sub
                End If
            Next
        End If
        Exit Sub

    End Sub
#End Region

    ''' <summary>
    ''' Starts a drag with the title and URL Timer1 last saw in the active browser, tagged as
    ''' Drag1Bookmark.
    ''' </summary>
    Private Sub C1Button3_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles C1Button3.MouseDown
        ' Timer2's interval is 3000 ms; if it fires during the drag, before MouseUp or MouseLeave
        ' stops it, Timer2_Tick widens the panel to stage Eighty so more folder cells can take the
        ' drop.
        Timer2.Enabled = True

        If Not IsNothing(DisplayedPage) Then


            Dim dragInfo As New DragInfo

            dragInfo.Source = DragInfo.DragSource.Drag1Bookmark

            Dim bookmark As New clsBookmark
            bookmark.Title = DisplayedPage.Title
            bookmark.Url = DisplayedPage.Url
            bookmark.Type = clsBookmark.BookmarkTypes.Bookmark

            dragInfo.Bookmarks.Add(bookmark)

            C1Button3.DoDragDrop(dragInfo, DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Shows the tree for the folder in a cell; when the tree is already showing that folder,
    ''' nothing happens, so repeated hover events do not reload it.
    ''' </summary>
    Private Sub OpenPrimeFolder(ByVal row As Integer, ByVal col As Integer)
        If Not String.IsNullOrEmpty(c1gBookmarks.Item(row, col)) Then
            Dim folder As clsPrimeFolder = c1gBookmarks.GetUserData(row, col)
            If frmTree.Instance.Visible = False Or frmTree.Instance.FolderID <> folder.FolderId Then
                frmTree.Instance.FolderID = folder.FolderId
                frmTree.Instance.ShowTree()
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Runs every Timer1 interval while the panel is visible. It hides the tree when the mouse
    ''' leaves it and counts hover ticks on a cell to open that folder. It then finds the focused
    ''' browser and fills DisplayedPage with its title, URL and target position. Last, it sets the
    ''' fade level. Each browser check runs only when the checks before it did not set Handled.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim Handled As Boolean = False
        Dim hWndT As Integer

        Dim app As New ShellWindowsClass
        Dim browser As InternetExplorer
        Dim h1 As Integer
        Dim h2 As Integer
        Dim ForegroundHwnd As Integer
        Dim addressbarHwnd As Integer
        Dim rst As RECT

        ' The tree hides as soon as the cursor is outside it, so it stays open only while the
        ' mouse is over it.
        If frmTree.Instance.Bounds.Contains(Windows.Forms.Cursor.Position.X, Windows.Forms.Cursor.Position.Y) = False Then frmTree.Instance.Visible = False

        ' Counting resets when the mouse is off the grid or the cursor is a hand.
        If c1gBookmarks.MouseRow = -1 And c1gBookmarks.MouseCol = -1 Or Windows.Forms.Cursor.Current = Cursors.Hand Then
            DragRow = -1
            DragCol = -1
            DragTickCount = 0
        Else
            If c1gBookmarks.MouseRow = DragRow And c1gBookmarks.MouseCol = DragCol Then
                DragTickCount = DragTickCount + 1
            Else
                DragRow = c1gBookmarks.MouseRow
                DragCol = c1gBookmarks.MouseCol
                DragTickCount = 0
            End If
        End If


        ' Opens after 13 ticks on one cell; the -1 reset means 13 further ticks are needed before
        ' it opens again.
        If DragTickCount > 12 Then
            DragTickCount = -1
            OpenPrimeFolder(DragRow, DragCol)

        End If
        ' A negative result from clsUniloc.saIsOkay closes the form.
        If licenseState <> -1 Then
            Dim checkIt As Integer = clsUniloc.saIsOkay()
            If checkIt < 0 Then
                'License failure
                Me.Close()
            End If
        End If

        ' Hover counting is held at 0 while the folder settings popup is open, so the tree does
        ' not open over it.
        If frmPrimeFolderSettings.Instance.Visible Then

            DragTickCount = 0

        End If

        ' Internet Explorer check: every shell window with an HTML document is examined, and the
        ' one whose document has focus gives the page. An exception on any window resets
        ' DisplayedPage to the unknown state.
        For Each browser In app
            Try
                If Not TypeOf browser.Document Is HTMLDocument Then
                    Continue For
                End If

                ' The loop ends at the focused window that gives a position, so no later window
                ' that throws can clear it through the Catch.
                IE = browser


                If IE.Document.hasFocus Then
                    CurrentDoc = IE.Document
                    DisplayedPage.Title = CurrentDoc.title
                    DisplayedPage.Url = CurrentDoc.url

                    If IE.AddressBar Then
                        'Get the hWnd for the IE address bar toolbar
                        addressbarHwnd = FindWindowEx(IE.HWND, 0, "WorkerW", Nothing)

                        ' The WorkerW child of the frame is taken as the address bar strip, and
                        ' the panel is placed just under its bottom edge.
                        If Not addressbarHwnd = 0 Then
                            'Get the coordinates to the window
                            If GetWindowRect(addressbarHwnd, rst) Then
                                'Position. Also takes multiple monitors into consideration.
                                Dim w As Integer
                                Dim w2 As Integer
                                w = rst.Right - rst.Left
                                w2 = Me.Right - Me.Left

                                ' Centres the form on the strip: with a strip 600 pixels wide at
                                ' Left 100 and a form 910 pixels wide, Left = 100 − (310 / 2) =
                                ' −55. The Double result is rounded to Integer.
                                DisplayedPage.Left = rst.Left - ((w2 - w) / 2)
                                DisplayedPage.Top = rst.Bottom

                                frmTree.Instance.Visible = False

                                Handled = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                DisplayedPage.Title = ""
                DisplayedPage.Url = ""
                DisplayedPage.Top = -1
                DisplayedPage.Left = -1
                Handled = False
            End Try
        Next

        ' Chrome_XPFrame check: runs only when that frame is the foreground window.
        If Not Handled Then 'Check for Chrome
            h1 = 0
            h2 = 0
            ' Only the first top-level window of the class is looked at, so a second frame of the
            ' same class in the foreground is not matched.
            hWndT = FindWindowEx(h1, h2, "Chrome_XPFrame", Nothing)

            If Not hWndT = 0 Then
                ForegroundHwnd = GetForegroundWindow()

                If ForegroundHwnd = hWndT Then
                    h1 = hWndT
                    h2 = 0
                    ' The edit child gives both the URL, through its accessible "Location" child,
                    ' and the rectangle the panel is placed under.
                    hWndT = FindWindowEx(h1, h2, "Chrome_AutocompleteEditView", Nothing)
                    If Not hWndT = 0 Then
                        Try
                            'Get the ToolBarAutoCompleteEdit Control
                            Dim textbox As Accessibility.IAccessible = Nothing
                            ' Argument required by AccessibleObjectFromWindow()
                            Dim id As Integer = 0 'OBJID_CLIENT = &HFFFFFFFC
                            ' The interface ID of the requested interface
                            Dim riid As New Guid("618736E0-3C3D-11CF-810C-00AA00389B71")
                            ' Get the IAccessible
                            Dim hr As Integer = AccessibleObjectFromWindow(hWndT, id, riid, textbox)
                            'Get the URL
                            Dim sao As New SystemAccessibleObject(textbox, 0)
                            ' When no child is named "Location", DisplayedPage.Url keeps whatever
                            ' it held before.
                            For Each a As SystemAccessibleObject In sao.Children
                                If a.Name = "Location" Then
                                    DisplayedPage.Url = a.Value
                                    Exit For
                                End If
                            Next

                            'GetTitle
                            Dim iLen As Integer = GetWindowTextLength(ForegroundHwnd)

                            Dim lActiveWindowCaption As New StringBuilder(iLen + 1)
                            GetWindowText(ForegroundHwnd, lActiveWindowCaption, lActiveWindowCaption.Capacity)
                            ' The title comes from the foreground frame caption with the browser
                            ' suffix removed.
                            DisplayedPage.Title = lActiveWindowCaption.ToString.Replace(" - Google Chrome", "")

                            'Get the coordinates to the window
                            If GetWindowRect(hWndT, rst) Then
                                'Position. Also takes multiple monitors into consideration.
                                Dim w As Integer
                                Dim w2 As Integer
                                w = rst.Right - rst.Left
                                w2 = Me.Right - Me.Left

                                ' Same centring as the address bar case, but under the edit
                                ' control's bottom edge.
                                DisplayedPage.Left = rst.Left - ((w2 - w) / 2)
                                DisplayedPage.Top = rst.Bottom

                                frmTree.Instance.Visible = False

                                Handled = True
                            End If
                        Catch ex As Exception
                            DisplayedPage.Title = ""
                            DisplayedPage.Url = ""
                            DisplayedPage.Top = -1
                            DisplayedPage.Left = -1
                            Handled = False
                        End Try
                    End If
                End If
            End If
        End If

        ' MozillaUIWindowClass check: runs only when that window is in the foreground, and asks
        ' the "FireFox" DDE service for WWW_GetWindowInfo.
        If Not Handled Then 'Check for Firefox
            h1 = 0
            h2 = 0
            hWndT = FindWindowEx(h1, h2, "MozillaUIWindowClass", Nothing)

            If Not hWndT = 0 Then
                ForegroundHwnd = GetForegroundWindow()

                If ForegroundHwnd = hWndT Then
                    Try
                        ' The conversation is created once and kept in client; later ticks reuse
                        ' it, and connect it again while it is not connected.
                        If client Is Nothing Then
                            client = New DdeClient("FireFox", "WWW_GetWindowInfo", Me)
                        End If
                        If Not client.IsConnected Then client.Connect()

                        Dim result As String = ""
                        If client.IsConnected Then
                            ' A 2000 ms timeout blocks the UI thread for at most two seconds per
                            ' request.
                            result = client.Request("WWW_GetWindowInfo", 2000)
                        End If

                        Dim delims() As String = {","}
                        Dim ffValues() As String
                        ' The reply is split on every comma: the first piece is the quoted URL and
                        ' the second the quoted title, so a title that contains a comma keeps only
                        ' its first part.
                        ffValues = result.Split(delims, StringSplitOptions.RemoveEmptyEntries)
                        If ffValues.Count >= 2 Then
                            DisplayedPage.Url = ffValues(0).Replace("""", "")
                            DisplayedPage.Title = ffValues(1).Replace("""", "")
                        End If


                        'Get the coordinates to the window
                        If GetWindowRect(hWndT, rst) Then
                            'Position. Also takes multiple monitors into consideration.
                            Dim w As Integer
                            Dim w2 As Integer
                            w = rst.Right - rst.Left
                            w2 = Me.Right - Me.Left

                            DisplayedPage.Left = rst.Left - ((w2 - w) / 2)
                            ' This frame gives no address bar rectangle, so the panel goes a fixed
                            ' 82 pixels below the window's top edge.
                            DisplayedPage.Top = rst.Top + 82

                            frmTree.Instance.Visible = False

                            Handled = True
                        End If
                    Catch ex As Exception
                        DisplayedPage.Title = ""
                        DisplayedPage.Url = ""
                        DisplayedPage.Top = -1
                        DisplayedPage.Left = -1
                        Handled = False
                    End Try

                End If
            End If
        End If

        ' OpWindow check: runs only when that window is in the foreground, and asks the "Opera"
        ' DDE service for WWW_GetWindowInfo.
        If Not Handled Then 'Check for Opera
            h1 = 0
            h2 = 0
            hWndT = FindWindowEx(h1, h2, "OpWindow", Nothing)

            If Not hWndT = 0 Then
                ForegroundHwnd = GetForegroundWindow()

                If ForegroundHwnd = hWndT Then
                    Try
                        ' A new DDE conversation is opened and closed on every tick that reaches
                        ' this point.
                        Dim opClient As New DdeClient("Opera", "WWW_GetWindowInfo", Me)
                        opClient.Connect()

                        'blocking request returns directly 
                        Dim result As String = opClient.Request("WWW_GetWindowInfo", 2000)

                        opClient.Disconnect()

                        Dim values() As String = DecodeCSV(result)

                        ' The second decoded value is the window title; the "Opera - [" prefix and
                        ' every "]" character are removed from it.
                        If values.Count >= 2 Then
                            DisplayedPage.Url = values(0).Replace("""", "")

                            DisplayedPage.Title = values(1).Replace("""", "")
                            DisplayedPage.Title = DisplayedPage.Title.Replace("Opera - [", "")
                            DisplayedPage.Title = DisplayedPage.Title.Replace("]", "")

                        End If
                    
                        'Get the coordinates to the window
                        If GetWindowRect(hWndT, rst) Then
                            'Position. Also takes multiple monitors into consideration.
                            Dim w As Integer
                            Dim w2 As Integer
                            w = rst.Right - rst.Left
                            w2 = Me.Right - Me.Left

                            DisplayedPage.Left = rst.Left - ((w2 - w) / 2)
                            ' Fixed 114-pixel offset below the window's top edge.
                            DisplayedPage.Top = rst.Top + 114

                            frmTree.Instance.Visible = False
                            Handled = True
                        End If
                    Catch ex As Exception
                        DisplayedPage.Title = ""
                        DisplayedPage.Url = ""
                        DisplayedPage.Top = -1
                        DisplayedPage.Left = -1
                        Handled = False
                    End Try

                End If
            End If
        End If

        ' The form is opaque while MouseOver holds. Otherwise it fades to the registry opacity,
        ' and the tree and settings popups close.
        If Me.MouseOver Then
            Me.Opacity = 1
        Else 'hide this puppy
            ' The registry is read on every tick, so a changed Opacity value takes effect without
            ' a restart.
            Dim rkReg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            Dim rkApp As RegistryKey = rkReg.CreateSubKey("Search-n-Mark")

            Dim intSavedOpacity As Integer = rkApp.GetValue("Opacity", 100)
            rkApp.Close()
            rkReg.Close()
            Me.Opacity = 0.1 + (intSavedOpacity / 100)
            frmTree.Instance.Visible = False
            frmPrimeFolderSettings.Instance.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' True when the panel should stay fully shown: in any layout but the one-row strip, while
    ''' settings are open, with the cursor over the form, or with the cursor or hold state on an
    ''' open popup.
    ''' </summary>
    Private ReadOnly Property MouseOver() As Boolean
        Get
            Dim pt As Point = Windows.Forms.Cursor.Position
            Dim result As Boolean = False

            ' Only the one-row strip fades; every other layout counts as hovered.
            If ActiveStage <> Stages.One Then

                result = True

            ElseIf bSettingsOpen Then

                result = True

            ElseIf Me.Bounds.Contains(pt) Then

                result = True

            Else 'Hide tree
                ' The tree's context menu and its HoldOpen flag keep the panel up while a menu or
                ' action on the tree is in progress.
                If frmTree.Instance.Visible And (frmTree.Instance.Bounds.Contains(pt) Or frmTree.Instance.ContextMenuStrip1.Bounds.Contains(pt) Or frmTree.Instance.HoldOpen) Then

                    result = True

                ElseIf frmPrimeFolderSettings.Instance.Visible And (frmPrimeFolderSettings.Instance.Bounds.Contains(pt) Or frmPrimeFolderSettings.Instance.Message = True) Then

                    result = True

                Else

                    result = False

                End If
            End If

            Return result
        End Get

    End Property

    ''' <summary>
    ''' Walks the accessibility tree depth first. A child is kept only when the recursive call on it
    ''' returns an object whose Description equals desc. With several such children, the last one
    ''' wins.
    ''' </summary>
    Private Function FindAccessibleWindowByDescription(ByVal accObj As SystemAccessibleObject, ByVal desc As String) As SystemAccessibleObject
        Dim result As SystemAccessibleObject = Nothing

        ' Returns Nothing for a Nothing object or an empty description.
        If Not IsNothing(accObj) And Not String.IsNullOrEmpty(desc) Then
            For Each child As ManagedWinapi.Accessibility.SystemAccessibleObject In accObj.Children
                Dim innerChild As ManagedWinapi.Accessibility.SystemAccessibleObject = FindAccessibleWindowByDescription(child, desc)
                If Not IsNothing(innerChild) Then
                    If Not String.IsNullOrEmpty(innerChild.Description) And innerChild.Description = desc Then
                        result = child
                    End If
                End If
            Next
        End If

        Return result
    End Function

    'Dragging
    Private Sub c1gBookmarks_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles c1gBookmarks.DragEnter
        ' Accepts only DragInfo payloads, which are stored under the type's full name, so links
        ' and text dragged from other programs are refused.
        If e.Data.GetDataPresent("CalsaVel.DragInfo") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

    ''' <summary>
    ''' Files dragged items according to their source. Single pages and staged pages go into the
    ''' folder under the cursor, or into a new folder's settings when the cell is empty. Folders
    ''' move to empty cells, and tree bookmarks change folder. The DragInfo is emptied at the end.
    ''' </summary>
    Private Sub c1gBookmarks_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles c1gBookmarks.DragDrop

        Dim lPoint As Point
        Dim hti As HitTestInfo
        lPoint.X = e.X
        lPoint.Y = e.Y

        ' Drag coordinates arrive in screen space and must be made client-relative before HitTest.
        lPoint = Me.c1gBookmarks.PointToClient(lPoint)
        hti = Me.c1gBookmarks.HitTest(lPoint)

        Dim dragInfo As DragInfo = e.Data.GetData("CalsaVel.DragInfo")

        'Dragged object from IE is not caught, so dragInfo is nothing
        If dragInfo Is Nothing Then
            Exit Sub
        End If

        ' A payload with no bookmarks and PrimeFolderId 0 has nothing to file.
        If dragInfo.Bookmarks.Count = 0 And dragInfo.PrimeFolderId = 0 Then
            Exit Sub
        End If

        ' Nothing when the drop cell has no folder; the cases below use that to choose between
        ' creating a folder and adding to one.
        Dim droppedFolder As clsPrimeFolder = Me.c1gBookmarks.GetUserData(hti.Row, hti.Column)

       Select Case dragInfo.Source
            Case DragInfo.DragSource.Drag1Bookmark
                ' An empty cell opens the settings popup for a new folder at that position with
                ' the page waiting to be added.
                If droppedFolder Is Nothing Then
                    'Entering a New Prime Folder
                    frmPrimeFolderSettings.Instance.Clear()
                    frmPrimeFolderSettings.Instance.FolderID = -1
                    frmPrimeFolderSettings.Instance.RowPos = hti.Row
                    frmPrimeFolderSettings.Instance.ColPos = hti.Column
                    frmPrimeFolderSettings.Instance.AddPendingURL(dragInfo.Bookmarks(0).Url, dragInfo.Bookmarks(0).Title)
                    frmPrimeFolderSettings.Instance.ShowSettings()
                Else
                    'Drop into an existing folder
                    dragInfo.Bookmarks(0).PrimeFolderId = droppedFolder.FolderId
                    ' ParentId 0 puts the bookmark at the top level of the folder.
                    dragInfo.Bookmarks(0).ParentId = 0

                    Dim bookmarkMgr As clsBookmarkManager = clsBookmarkManager.Instance
                    bookmarkMgr.AddBookmark(dragInfo.Bookmarks(0), False)

                End If

                ' Undoes the automatic widening done by Timer2_Tick.
                If DragShow80 Then
                    DragShow80 = False
                    ToggleStage(Stages.One)
                End If

            ' Moves a folder: the drag started in c1gBookmarks_MouseDown, which selected the
            ' source cell, so RowSel and ColSel still point at it.
            Case DragInfo.DragSource.PrimeFolder
                Dim folderManager As clsPrimeFolderManager = clsPrimeFolderManager.Instance
                Dim origFolder As clsPrimeFolder = folderManager.GetPrimeFolder(dragInfo.PrimeFolderId)


                If droppedFolder Is Nothing Then

                    If Not IsNothing(origFolder) Then
                        'Moving PrimeFolder
                        origFolder.Row = hti.Row
                        ' The new position is saved first; then the text, user data and style are
                        ' copied to the target cell and the source cell is cleared.
                        origFolder.Column = hti.Column
                        origFolder.Save(False)

                        Me.c1gBookmarks.Item(hti.Row, hti.Column) = Me.c1gBookmarks.Item(Me.c1gBookmarks.RowSel, Me.c1gBookmarks.ColSel)
                        Me.c1gBookmarks.SetUserData(hti.Row, hti.Column, Me.c1gBookmarks.GetUserData(Me.c1gBookmarks.RowSel, Me.c1gBookmarks.ColSel))
                        Me.c1gBookmarks.SetCellStyle(hti.Row, hti.Column, Me.c1gBookmarks.GetCellStyle(Me.c1gBookmarks.RowSel, Me.c1gBookmarks.ColSel))

                        Me.c1gBookmarks.Clear(ClearFlags.All, Me.c1gBookmarks.RowSel, Me.c1gBookmarks.ColSel)
                    End If
                Else
                    ' Dropping a folder onto itself does nothing and shows no message.
                    If Not origFolder.FolderId = droppedFolder.FolderId Then
                        MessageBox.Show(Me, "Dropping one prime folder into another is not allowed.", "Search-n-Mark", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Case DragInfo.DragSource.StagedBookmark

                ' With no folder under the cursor, every dragged page is queued in a new folder's
                ' settings; StagedDrag marks where they came from.
                If droppedFolder Is Nothing Then
                    'Open the Folder Entry panel
                    frmPrimeFolderSettings.Instance.Clear()
                    frmPrimeFolderSettings.Instance.FolderID = -1
                    frmPrimeFolderSettings.Instance.RowPos = hti.Row
                    frmPrimeFolderSettings.Instance.ColPos = hti.Column
                    frmPrimeFolderSettings.Instance.StagedDrag = True
                    For Each Bookmark As clsBookmark In dragInfo.Bookmarks
                        frmPrimeFolderSettings.Instance.AddPendingURL(Bookmark.Url, Bookmark.Title)
                    Next


                    frmPrimeFolderSettings.Instance.ShowSettings()

                Else

                    ' Each page is added to the folder, and the staged grid rows that share its
                    ' title are unchecked and cleared.
                    Dim bookmarkMgr As clsBookmarkManager = clsBookmarkManager.Instance

                    For i As Integer = 0 To dragInfo.Bookmarks.Count - 1
                        dragInfo.Bookmarks(i).PrimeFolderId = droppedFolder.FolderId
                        dragInfo.Bookmarks(i).ParentId = 0
                        bookmarkMgr.AddBookmark(dragInfo.Bookmarks(i), False)

                        ' Rows are matched by title; the staged side (columns 1–2) is checked
                        ' first, and the found side only when the staged title differs.
                        For j As Integer = 0 To c1gStage.Rows.Count - 1
                            If c1gStage.Item(j, 1) = dragInfo.Bookmarks(i).Title Then
                                c1gStage.SetCellCheck(j, 0, CheckEnum.Unchecked)
                                c1gStage.Clear(ClearFlags.Content, j, 1)
                                c1gStage.Clear(ClearFlags.Content, j, 2)
                            ElseIf c1gStage.Item(j, 4) = dragInfo.Bookmarks(i).Title Then
                                c1gStage.SetCellCheck(j, 3, CheckEnum.Unchecked)
                                c1gStage.Clear(ClearFlags.Content, j, 4)
                                c1gStage.Clear(ClearFlags.Content, j, 5)
                            End If
                        Next

                    Next
                End If
            ' Tree bookmarks are moved to the top level of the drop folder and saved one by one;
            ' an empty cell takes none of them.
            Case DragInfo.DragSource.TreeBookmark
                If droppedFolder Is Nothing Then Exit Select
                For Each Bookmark As clsBookmark In dragInfo.Bookmarks
                    Bookmark.PrimeFolderId = droppedFolder.FolderId
                    Bookmark.ParentId = 0
                    Bookmark.Save(False)
                    frmTree.Instance.Visible = False

                Next
            ' Source values not listed above are refused with a message.
            Case Else
                MessageBox.Show("Cannot perform that operation", "Error")
        End Select

        ' Empties the shared bookmark list, so the dragged bookmark objects are not used again.
        dragInfo.Bookmarks.Clear()
        dragInfo = Nothing

    End Sub

    ''' <summary>
    ''' Scans row by row, left to right, for the first cell with no text. With 8 columns, when row 0
    ''' is full and (1,0) is empty, Row becomes 1 and Column 0. When every cell is filled, both
    ''' arguments are set to -1, which the importers test to refuse the import.
    ''' </summary>
    Public Sub NextAvailableCell(ByRef Row As Integer, ByRef Column As Integer)
        For iRow As Integer = 0 To Me.c1gBookmarks.Rows.Count - 1
            For iCol As Integer = 0 To Me.c1gBookmarks.Cols.Count - 1
                If String.IsNullOrEmpty(Me.c1gBookmarks.Item(iRow, iCol)) Then
                    Row = iRow
                    Column = iCol
                    Exit Sub
                End If
            Next
        Next
        Row = -1
        Column = -1
    End Sub

    ''' <summary>
    ''' Cancels any drag while the selected cell holds a system folder, so system folders cannot be
    ''' moved.
    ''' </summary>
    Private Sub c1gBookmarks_QueryContinueDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs) Handles c1gBookmarks.QueryContinueDrag
        If Me.c1gBookmarks.ColSel > -1 And Me.c1gBookmarks.RowSel > -1 Then

            Dim folder As clsPrimeFolder = Me.c1gBookmarks.GetUserData(Me.c1gBookmarks.RowSel, Me.c1gBookmarks.ColSel)

            ' The And evaluates both sides, so folder.FolderType is read even when the selected
            ' cell has no folder.
            If Not folder Is Nothing And folder.FolderType = clsPrimeFolder.FolderTypes.System Then
                e.Action = DragAction.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing or leaving the Drag 1 button stops Timer2, so the panel widens only on a press
    ''' that lasts 3 seconds.
    ''' </summary>
    Private Sub C1Button3_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles C1Button3.MouseUp
        Timer2.Enabled = False
    End Sub

    Private Sub C1Button3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1Button3.MouseLeave
        Timer2.Enabled = False
    End Sub

    ''' <summary>
    ''' Fires once per arm; DragShow80 tells the drop handler to go back to stage One afterwards.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        DragShow80 = True
        ToggleStage(Stages.Eighty)
        Timer2.Enabled = False
    End Sub

#Region "80 Window"

    ''' <summary>
    ''' Refuses every drop on the staging grid; items only leave it.
    ''' </summary>
    Private Sub c1gStage_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles c1gStage.DragEnter
        e.Effect = DragDropEffects.None
    End Sub

#End Region

    ''' <summary>
    ''' Files the page Timer1 last saw straight into the Read Later folder at the top level, without
    ''' showing any popup.
    ''' </summary>
    Private Sub C1Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button1.Click
       
        If Not IsNothing(DisplayedPage) Then


            Dim bm As New clsBookmark

            bm.Title = DisplayedPage.Title
            bm.Url = DisplayedPage.Url
            bm.PrimeFolderId = 3 'ReadLater
            bm.ParentId = 0
            bm.Type = clsBookmark.BookmarkTypes.Bookmark

            Dim bookmarkMgr As clsBookmarkManager = clsBookmarkManager.Instance
            bookmarkMgr.AddBookmark(bm, False)

        End If
    End Sub

    ''' <summary>
    ''' Puts the query in quotes for an exact phrase: red shoes becomes "red shoes", and a quote
    ''' already at either end is not doubled.
    ''' </summary>
    Private Sub LinkLabel4_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel4.LinkClicked
        If Not String.IsNullOrEmpty(c1TSearch.Text) Then
            If Not c1TSearch.Text.Chars(0) = """" Then
                c1TSearch.Text = """" & c1TSearch.Text
            End If

            If Not c1TSearch.Text.Chars(c1TSearch.TextLength - 1) = """" Then
                c1TSearch.Text = c1TSearch.Text & """"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each category link sets SearchType and recolours the links; the search itself starts from
    ''' the GO link or the search button.
    ''' </summary>
    Private Sub llbTags_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbTags.LinkClicked
        SearchType = frmMain.SearchTypes.Tags
        ToggleSearchState()
    End Sub

    Private Sub LinkLabel5_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel5.LinkClicked
        SearchType = frmMain.SearchTypes.Social
        ToggleSearchState()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        SearchType = frmMain.SearchTypes.Shopping
        ToggleSearchState()
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        SearchType = frmMain.SearchTypes.Wiki
        ToggleSearchState()
    End Sub

    Private Sub LinkLabel3_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked
        SearchType = frmMain.SearchTypes.Search
        ToggleSearchState()
    End Sub

    Private Sub LinkLabel7_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel7.LinkClicked
        ' Flips between opening every search URL of a category and only the first.
        SearchSingle = Not (SearchSingle)
        ToggleSearchState()
    End Sub

    ''' <summary>
    ''' Shows the chosen category and the Single toggle in red and all the others in blue.
    ''' </summary>
    Private Sub ToggleSearchState()
        If SearchType = frmMain.SearchTypes.Tags Then
            llbTags.LinkColor = Color.Red
        Else
            llbTags.LinkColor = Color.Blue
        End If


        If SearchType = frmMain.SearchTypes.Social Then
            LinkLabel5.LinkColor = Color.Red
        Else
            LinkLabel5.LinkColor = Color.Blue
        End If

        If SearchType = frmMain.SearchTypes.Shopping Then
            LinkLabel1.LinkColor = Color.Red
        Else
            LinkLabel1.LinkColor = Color.Blue
        End If

        If SearchType = frmMain.SearchTypes.Wiki Then
            LinkLabel2.LinkColor = Color.Red
        Else
            LinkLabel2.LinkColor = Color.Blue
        End If

        If SearchType = frmMain.SearchTypes.Search Then
            LinkLabel3.LinkColor = Color.Red
        Else
            LinkLabel3.LinkColor = Color.Blue
        End If

        If SearchSingle Then
            LinkLabel7.LinkColor = Color.Red
        Else
            LinkLabel7.LinkColor = Color.Blue
        End If

    End Sub

    ''' <summary>
    ''' Opens the help page in the default browser.
    ''' </summary>
    Private Sub C1Button9_Click(sender As Object, e As EventArgs) Handles C1Button9.Click
        System.Diagnostics.Process.Start("http://www.product-help.example/FAQ/tabid/233/Default.aspx")
    End Sub
End Class
