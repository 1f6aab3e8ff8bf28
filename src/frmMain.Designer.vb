<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.c1BSearch = New C1.Win.C1Input.C1Button()
        Me.c1TSearch = New C1.Win.C1Input.C1TextBox()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.C1Button5 = New C1.Win.C1Input.C1Button()
        Me.C1Button7 = New C1.Win.C1Input.C1Button()
        Me.C1Button9 = New C1.Win.C1Input.C1Button()
        Me.c1gBookmarks = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1Button10 = New C1.Win.C1Input.C1Button()
        Me.llbTags = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel4 = New System.Windows.Forms.LinkLabel()
        Me.c1bShowStage = New C1.Win.C1Input.C1Button()
        Me.LinkLabel5 = New System.Windows.Forms.LinkLabel()
        Me.pnlStaged = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.c1gStage = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LinkLabel6 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel7 = New System.Windows.Forms.LinkLabel()
        Me.C1Button2 = New C1.Win.C1Input.C1Button()
        Me.C1Button3 = New C1.Win.C1Input.C1Button()
        Me.C1Button1 = New C1.Win.C1Input.C1Button()
        Me.pnlStageButtons = New System.Windows.Forms.Panel()
        Me.c1bRefreshURLs = New C1.Win.C1Input.C1Button()
        Me.c1bStageURLs = New C1.Win.C1Input.C1Button()
        Me.c1bClearStage = New C1.Win.C1Input.C1Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.c1bSocialMarkers = New C1.Win.C1Input.C1Button()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.C1Button4 = New C1.Win.C1Input.C1Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.c1TSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1gBookmarks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStaged.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1gStage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStageButtons.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'c1BSearch
        '
        Me.c1BSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1BSearch.Location = New System.Drawing.Point(569, 34)
        Me.c1BSearch.Name = "c1BSearch"
        Me.c1BSearch.Size = New System.Drawing.Size(26, 21)
        Me.c1BSearch.TabIndex = 1
        Me.c1BSearch.Text = ">"
        Me.c1BSearch.UseVisualStyleBackColor = True
        '
        'c1TSearch
        '
        Me.c1TSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.c1TSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllSystemSources
        Me.c1TSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1TSearch.Location = New System.Drawing.Point(101, 35)
        Me.c1TSearch.Name = "c1TSearch"
        Me.c1TSearch.Size = New System.Drawing.Size(470, 20)
        Me.c1TSearch.TabIndex = 0
        Me.c1TSearch.Tag = Nothing
        Me.c1TSearch.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.LogoPictureBox.Image = CType(resources.GetObject("LogoPictureBox.Image"), System.Drawing.Image)
        Me.LogoPictureBox.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LogoPictureBox.Location = New System.Drawing.Point(3, 4)
        Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(4)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(91, 49)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.LogoPictureBox.TabIndex = 9
        Me.LogoPictureBox.TabStop = False
        '
        'C1Button5
        '
        Me.C1Button5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button5.Location = New System.Drawing.Point(797, 8)
        Me.C1Button5.Name = "C1Button5"
        Me.C1Button5.Size = New System.Drawing.Size(27, 21)
        Me.C1Button5.TabIndex = 7
        Me.C1Button5.Text = "Undo"
        Me.C1Button5.UseVisualStyleBackColor = True
        '
        'C1Button7
        '
        Me.C1Button7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button7.Location = New System.Drawing.Point(853, 32)
        Me.C1Button7.Name = "C1Button7"
        Me.C1Button7.Size = New System.Drawing.Size(55, 21)
        Me.C1Button7.TabIndex = 9
        Me.C1Button7.Text = "Exit"
        Me.C1Button7.UseVisualStyleBackColor = True
        '
        'C1Button9
        '
        Me.C1Button9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button9.Location = New System.Drawing.Point(881, 8)
        Me.C1Button9.Name = "C1Button9"
        Me.C1Button9.Size = New System.Drawing.Size(27, 21)
        Me.C1Button9.TabIndex = 11
        Me.C1Button9.Text = "?"
        Me.C1Button9.UseVisualStyleBackColor = True
        '
        'c1gBookmarks
        '
        Me.c1gBookmarks.AllowEditing = False
        Me.c1gBookmarks.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.c1gBookmarks.ColumnInfo = "8,0,0,0,0,85,Columns:0{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Wid" & _
            "th:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "4{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "5{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "6{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9) & "7" & _
            "{Width:114;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1gBookmarks.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Automatic
        Me.c1gBookmarks.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1gBookmarks.Location = New System.Drawing.Point(0, 59)
        Me.c1gBookmarks.Name = "c1gBookmarks"
        Me.c1gBookmarks.Rows.Count = 20
        Me.c1gBookmarks.Rows.DefaultSize = 17
        Me.c1gBookmarks.Rows.Fixed = 0
        Me.c1gBookmarks.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.c1gBookmarks.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.c1gBookmarks.Size = New System.Drawing.Size(910, 172)
        Me.c1gBookmarks.StyleInfo = resources.GetString("c1gBookmarks.StyleInfo")
        Me.c1gBookmarks.TabIndex = 12
        Me.c1gBookmarks.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'C1Button10
        '
        Me.C1Button10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button10.Location = New System.Drawing.Point(825, 8)
        Me.C1Button10.Name = "C1Button10"
        Me.C1Button10.Size = New System.Drawing.Size(27, 21)
        Me.C1Button10.TabIndex = 10
        Me.C1Button10.Text = "Settings"
        Me.C1Button10.UseVisualStyleBackColor = True
        '
        'llbTags
        '
        Me.llbTags.AutoSize = True
        Me.llbTags.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llbTags.Location = New System.Drawing.Point(98, 11)
        Me.llbTags.Name = "llbTags"
        Me.llbTags.Size = New System.Drawing.Size(31, 14)
        Me.llbTags.TabIndex = 32
        Me.llbTags.TabStop = True
        Me.llbTags.Text = "Tags"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(167, 11)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(52, 14)
        Me.LinkLabel1.TabIndex = 33
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Shopping"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel2.Location = New System.Drawing.Point(220, 11)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(26, 14)
        Me.LinkLabel2.TabIndex = 34
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Wiki"
        '
        'LinkLabel3
        '
        Me.LinkLabel3.AutoSize = True
        Me.LinkLabel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel3.Location = New System.Drawing.Point(247, 11)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(42, 14)
        Me.LinkLabel3.TabIndex = 35
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Text = "Search"
        '
        'LinkLabel4
        '
        Me.LinkLabel4.AutoSize = True
        Me.LinkLabel4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel4.Location = New System.Drawing.Point(290, 11)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.Size = New System.Drawing.Size(34, 14)
        Me.LinkLabel4.TabIndex = 36
        Me.LinkLabel4.TabStop = True
        Me.LinkLabel4.Text = "Exact"
        '
        'c1bShowStage
        '
        Me.c1bShowStage.BackColor = System.Drawing.Color.LightBlue
        Me.c1bShowStage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1bShowStage.Location = New System.Drawing.Point(604, 8)
        Me.c1bShowStage.Name = "c1bShowStage"
        Me.c1bShowStage.Size = New System.Drawing.Size(83, 21)
        Me.c1bShowStage.TabIndex = 14
        Me.c1bShowStage.Text = "Show Staged"
        Me.c1bShowStage.UseVisualStyleBackColor = False
        '
        'LinkLabel5
        '
        Me.LinkLabel5.AutoSize = True
        Me.LinkLabel5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel5.Location = New System.Drawing.Point(130, 11)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.Size = New System.Drawing.Size(36, 14)
        Me.LinkLabel5.TabIndex = 48
        Me.LinkLabel5.TabStop = True
        Me.LinkLabel5.Text = "Social"
        '
        'pnlStaged
        '
        Me.pnlStaged.Controls.Add(Me.PictureBox1)
        Me.pnlStaged.Controls.Add(Me.c1gStage)
        Me.pnlStaged.Location = New System.Drawing.Point(0, 230)
        Me.pnlStaged.Name = "pnlStaged"
        Me.pnlStaged.Size = New System.Drawing.Size(910, 215)
        Me.pnlStaged.TabIndex = 49
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(910, 42)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'c1gStage
        '
        Me.c1gStage.AllowEditing = False
        Me.c1gStage.BackColor = System.Drawing.Color.White
        Me.c1gStage.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.c1gStage.ColumnInfo = resources.GetString("c1gStage.ColumnInfo")
        Me.c1gStage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1gStage.Location = New System.Drawing.Point(0, 42)
        Me.c1gStage.Name = "c1gStage"
        Me.c1gStage.Rows.Count = 0
        Me.c1gStage.Rows.DefaultSize = 17
        Me.c1gStage.Rows.Fixed = 0
        Me.c1gStage.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.c1gStage.Size = New System.Drawing.Size(910, 172)
        Me.c1gStage.StyleInfo = resources.GetString("c1gStage.StyleInfo")
        Me.c1gStage.TabIndex = 13
        Me.c1gStage.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'LinkLabel6
        '
        Me.LinkLabel6.AutoSize = True
        Me.LinkLabel6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel6.Location = New System.Drawing.Point(362, 11)
        Me.LinkLabel6.Name = "LinkLabel6"
        Me.LinkLabel6.Size = New System.Drawing.Size(23, 14)
        Me.LinkLabel6.TabIndex = 51
        Me.LinkLabel6.TabStop = True
        Me.LinkLabel6.Text = "GO"
        '
        'LinkLabel7
        '
        Me.LinkLabel7.AutoSize = True
        Me.LinkLabel7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel7.Location = New System.Drawing.Point(325, 11)
        Me.LinkLabel7.Name = "LinkLabel7"
        Me.LinkLabel7.Size = New System.Drawing.Size(36, 14)
        Me.LinkLabel7.TabIndex = 52
        Me.LinkLabel7.TabStop = True
        Me.LinkLabel7.Text = "Single"
        '
        'C1Button2
        '
        Me.C1Button2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button2.Location = New System.Drawing.Point(525, 8)
        Me.C1Button2.Name = "C1Button2"
        Me.C1Button2.Size = New System.Drawing.Size(70, 21)
        Me.C1Button2.TabIndex = 53
        Me.C1Button2.Text = "Show 80"
        Me.C1Button2.UseVisualStyleBackColor = True
        '
        'C1Button3
        '
        Me.C1Button3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button3.Location = New System.Drawing.Point(391, 8)
        Me.C1Button3.Name = "C1Button3"
        Me.C1Button3.Size = New System.Drawing.Size(51, 21)
        Me.C1Button3.TabIndex = 54
        Me.C1Button3.Text = "Drag 1"
        Me.ToolTip1.SetToolTip(Me.C1Button3, "First, click once on the browser URL.")
        Me.C1Button3.UseVisualStyleBackColor = True
        '
        'C1Button1
        '
        Me.C1Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button1.Location = New System.Drawing.Point(448, 8)
        Me.C1Button1.Name = "C1Button1"
        Me.C1Button1.Size = New System.Drawing.Size(71, 21)
        Me.C1Button1.TabIndex = 55
        Me.C1Button1.Text = "Read Later"
        Me.ToolTip1.SetToolTip(Me.C1Button1, "First, click once on the browser URL.")
        Me.C1Button1.UseVisualStyleBackColor = True
        '
        'pnlStageButtons
        '
        Me.pnlStageButtons.Controls.Add(Me.c1bRefreshURLs)
        Me.pnlStageButtons.Controls.Add(Me.c1bStageURLs)
        Me.pnlStageButtons.Controls.Add(Me.c1bClearStage)
        Me.pnlStageButtons.Location = New System.Drawing.Point(602, 6)
        Me.pnlStageButtons.Name = "pnlStageButtons"
        Me.pnlStageButtons.Size = New System.Drawing.Size(190, 52)
        Me.pnlStageButtons.TabIndex = 56
        '
        'c1bRefreshURLs
        '
        Me.c1bRefreshURLs.BackColor = System.Drawing.Color.LightBlue
        Me.c1bRefreshURLs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1bRefreshURLs.Location = New System.Drawing.Point(92, 28)
        Me.c1bRefreshURLs.Name = "c1bRefreshURLs"
        Me.c1bRefreshURLs.Size = New System.Drawing.Size(95, 21)
        Me.c1bRefreshURLs.TabIndex = 18
        Me.c1bRefreshURLs.Text = "Refresh URL's"
        Me.c1bRefreshURLs.UseVisualStyleBackColor = False
        '
        'c1bStageURLs
        '
        Me.c1bStageURLs.BackColor = System.Drawing.Color.LightBlue
        Me.c1bStageURLs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1bStageURLs.Location = New System.Drawing.Point(92, 2)
        Me.c1bStageURLs.Name = "c1bStageURLs"
        Me.c1bStageURLs.Size = New System.Drawing.Size(95, 21)
        Me.c1bStageURLs.TabIndex = 19
        Me.c1bStageURLs.Text = "Stage URL's"
        Me.c1bStageURLs.UseVisualStyleBackColor = False
        '
        'c1bClearStage
        '
        Me.c1bClearStage.BackColor = System.Drawing.Color.LightBlue
        Me.c1bClearStage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1bClearStage.Location = New System.Drawing.Point(3, 28)
        Me.c1bClearStage.Name = "c1bClearStage"
        Me.c1bClearStage.Size = New System.Drawing.Size(83, 21)
        Me.c1bClearStage.TabIndex = 20
        Me.c1bClearStage.Text = "Clear Stage"
        Me.c1bClearStage.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.c1bSocialMarkers)
        Me.Panel1.Location = New System.Drawing.Point(602, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(190, 52)
        Me.Panel1.TabIndex = 57
        '
        'c1bSocialMarkers
        '
        Me.c1bSocialMarkers.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1bSocialMarkers.Location = New System.Drawing.Point(92, 2)
        Me.c1bSocialMarkers.Name = "c1bSocialMarkers"
        Me.c1bSocialMarkers.Size = New System.Drawing.Size(95, 21)
        Me.c1bSocialMarkers.TabIndex = 20
        Me.c1bSocialMarkers.Text = "CloudMarkers™"
        Me.c1bSocialMarkers.UseVisualStyleBackColor = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Search-N-Mark™"
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(104, 48)
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ShowToolStripMenuItem.Text = "Show"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'C1Button4
        '
        Me.C1Button4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button4.Location = New System.Drawing.Point(853, 8)
        Me.C1Button4.Name = "C1Button4"
        Me.C1Button4.Size = New System.Drawing.Size(27, 21)
        Me.C1Button4.TabIndex = 58
        Me.C1Button4.Text = "-"
        Me.C1Button4.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Timer2
        '
        Me.Timer2.Interval = 3000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(910, 444)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1Button4)
        Me.Controls.Add(Me.c1bShowStage)
        Me.Controls.Add(Me.c1BSearch)
        Me.Controls.Add(Me.c1TSearch)
        Me.Controls.Add(Me.pnlStageButtons)
        Me.Controls.Add(Me.C1Button1)
        Me.Controls.Add(Me.c1gBookmarks)
        Me.Controls.Add(Me.C1Button3)
        Me.Controls.Add(Me.C1Button10)
        Me.Controls.Add(Me.C1Button2)
        Me.Controls.Add(Me.LinkLabel7)
        Me.Controls.Add(Me.LinkLabel6)
        Me.Controls.Add(Me.pnlStaged)
        Me.Controls.Add(Me.LinkLabel5)
        Me.Controls.Add(Me.LinkLabel4)
        Me.Controls.Add(Me.LinkLabel3)
        Me.Controls.Add(Me.LinkLabel2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.llbTags)
        Me.Controls.Add(Me.C1Button9)
        Me.Controls.Add(Me.C1Button7)
        Me.Controls.Add(Me.C1Button5)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Search-N-Mark"
        Me.TopMost = True
        CType(Me.c1TSearch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1gBookmarks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStaged.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1gStage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStageButtons.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents c1BSearch As C1.Win.C1Input.C1Button
    Friend WithEvents c1TSearch As C1.Win.C1Input.C1TextBox
    Private WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents C1Button5 As C1.Win.C1Input.C1Button
    Friend WithEvents C1Button7 As C1.Win.C1Input.C1Button
    Friend WithEvents C1Button9 As C1.Win.C1Input.C1Button
    Friend WithEvents c1gBookmarks As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents C1Button10 As C1.Win.C1Input.C1Button
    Friend WithEvents llbTags As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel4 As System.Windows.Forms.LinkLabel
    Friend WithEvents c1bShowStage As C1.Win.C1Input.C1Button
    Friend WithEvents LinkLabel5 As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlStaged As System.Windows.Forms.Panel
    Friend WithEvents c1gStage As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LinkLabel6 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel7 As System.Windows.Forms.LinkLabel
    Friend WithEvents C1Button2 As C1.Win.C1Input.C1Button
    Friend WithEvents C1Button3 As C1.Win.C1Input.C1Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents C1Button1 As C1.Win.C1Input.C1Button
    Friend WithEvents pnlStageButtons As System.Windows.Forms.Panel
    Friend WithEvents c1bRefreshURLs As C1.Win.C1Input.C1Button
    Friend WithEvents c1bStageURLs As C1.Win.C1Input.C1Button
    Friend WithEvents c1bClearStage As C1.Win.C1Input.C1Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents c1bSocialMarkers As C1.Win.C1Input.C1Button
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents C1Button4 As C1.Win.C1Input.C1Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
