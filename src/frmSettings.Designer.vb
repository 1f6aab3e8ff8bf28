<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim C1TopicPage1 As C1.Win.C1Command.C1TopicPage = New C1.Win.C1Command.C1TopicPage()
        Dim C1TopicLink1 As C1.Win.C1Command.C1TopicLink = New C1.Win.C1Command.C1TopicLink()
        Dim C1TopicLink2 As C1.Win.C1Command.C1TopicLink = New C1.Win.C1Command.C1TopicLink()
        Dim C1TopicLink3 As C1.Win.C1Command.C1TopicLink = New C1.Win.C1Command.C1TopicLink()
        Dim C1TopicLink4 As C1.Win.C1Command.C1TopicLink = New C1.Win.C1Command.C1TopicLink()
        Dim C1TopicLink5 As C1.Win.C1Command.C1TopicLink = New C1.Win.C1Command.C1TopicLink()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.C1TopicBar1 = New C1.Win.C1Command.C1TopicBar()
        Me.pnlImportExport = New System.Windows.Forms.Panel()
        Me.lblImport = New System.Windows.Forms.Label()
        Me.lblBrowserSelection = New System.Windows.Forms.Label()
        Me.C1BImport = New C1.Win.C1Input.C1Button()
        Me.pnlBrowsers = New System.Windows.Forms.Panel()
        Me.radOpera = New System.Windows.Forms.RadioButton()
        Me.radFirefox3 = New System.Windows.Forms.RadioButton()
        Me.radChrome = New System.Windows.Forms.RadioButton()
        Me.radFirefox12 = New System.Windows.Forms.RadioButton()
        Me.radInternetExplorer = New System.Windows.Forms.RadioButton()
        Me.C1Button2 = New C1.Win.C1Input.C1Button()
        Me.C1Button1 = New C1.Win.C1Input.C1Button()
        Me.pnlSocialMarkers = New System.Windows.Forms.Panel()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlShow160 = New System.Windows.Forms.Panel()
        Me.tbxNewPass160 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPassShow160 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkPassword = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlAppearance = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.OpacityTrackBar = New System.Windows.Forms.TrackBar()
        Me.Label6 = New System.Windows.Forms.Label()
        CType(Me.C1TopicBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImportExport.SuspendLayout()
        Me.pnlBrowsers.SuspendLayout()
        Me.pnlSocialMarkers.SuspendLayout()
        Me.pnlShow160.SuspendLayout()
        Me.pnlAppearance.SuspendLayout()
        CType(Me.OpacityTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1TopicBar1
        '
        Me.C1TopicBar1.AutoScrollMinSize = New System.Drawing.Size(0, 144)
        Me.C1TopicBar1.BackColor = System.Drawing.SystemColors.WindowFrame
        Me.C1TopicBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.C1TopicBar1.ImageList = Nothing
        Me.C1TopicBar1.Location = New System.Drawing.Point(0, 0)
        Me.C1TopicBar1.Name = "C1TopicBar1"
        Me.C1TopicBar1.PagePadding = New System.Windows.Forms.Padding(10)
        C1TopicPage1.ImageList = Nothing
        C1TopicLink1.Text = "Import"
        C1TopicLink1.ToolTipText = "Import your bookmarks for use with Search-N-Mark"
        C1TopicLink2.Text = "CloudMarkers"
        C1TopicLink3.Text = "Password"
        C1TopicLink4.Text = "Appearance"
        C1TopicLink5.Text = "Default Browser"
        C1TopicLink5.Visible = False
        C1TopicPage1.Links.Add(C1TopicLink1)
        C1TopicPage1.Links.Add(C1TopicLink2)
        C1TopicPage1.Links.Add(C1TopicLink3)
        C1TopicPage1.Links.Add(C1TopicLink4)
        C1TopicPage1.Links.Add(C1TopicLink5)
        C1TopicPage1.SpecialStyle = True
        C1TopicPage1.Text = "Sections"
        Me.C1TopicBar1.Pages.Add(C1TopicPage1)
        Me.C1TopicBar1.Size = New System.Drawing.Size(192, 152)
        Me.C1TopicBar1.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.C1TopicBar1.VisualStyleBase = C1.Win.C1Command.VisualStyle.System
        '
        'pnlImportExport
        '
        Me.pnlImportExport.Controls.Add(Me.lblImport)
        Me.pnlImportExport.Controls.Add(Me.lblBrowserSelection)
        Me.pnlImportExport.Controls.Add(Me.C1BImport)
        Me.pnlImportExport.Controls.Add(Me.pnlBrowsers)
        Me.pnlImportExport.Location = New System.Drawing.Point(198, 12)
        Me.pnlImportExport.Name = "pnlImportExport"
        Me.pnlImportExport.Size = New System.Drawing.Size(468, 108)
        Me.pnlImportExport.TabIndex = 58
        '
        'lblImport
        '
        Me.lblImport.AutoSize = True
        Me.lblImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImport.Location = New System.Drawing.Point(267, 46)
        Me.lblImport.Name = "lblImport"
        Me.lblImport.Size = New System.Drawing.Size(172, 26)
        Me.lblImport.TabIndex = 53
        Me.lblImport.Text = "Performing import...." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This may take a few minutes."
        Me.lblImport.Visible = False
        '
        'lblBrowserSelection
        '
        Me.lblBrowserSelection.AutoSize = True
        Me.lblBrowserSelection.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBrowserSelection.Location = New System.Drawing.Point(3, 2)
        Me.lblBrowserSelection.Name = "lblBrowserSelection"
        Me.lblBrowserSelection.Size = New System.Drawing.Size(107, 15)
        Me.lblBrowserSelection.TabIndex = 52
        Me.lblBrowserSelection.Text = "Browser Selection"
        '
        'C1BImport
        '
        Me.C1BImport.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1BImport.Location = New System.Drawing.Point(267, 21)
        Me.C1BImport.Name = "C1BImport"
        Me.C1BImport.Size = New System.Drawing.Size(96, 22)
        Me.C1BImport.TabIndex = 29
        Me.C1BImport.Text = "Import NOW"
        Me.C1BImport.UseVisualStyleBackColor = True
        '
        'pnlBrowsers
        '
        Me.pnlBrowsers.Controls.Add(Me.radOpera)
        Me.pnlBrowsers.Controls.Add(Me.radFirefox3)
        Me.pnlBrowsers.Controls.Add(Me.radChrome)
        Me.pnlBrowsers.Controls.Add(Me.radFirefox12)
        Me.pnlBrowsers.Controls.Add(Me.radInternetExplorer)
        Me.pnlBrowsers.Location = New System.Drawing.Point(3, 19)
        Me.pnlBrowsers.Name = "pnlBrowsers"
        Me.pnlBrowsers.Size = New System.Drawing.Size(246, 86)
        Me.pnlBrowsers.TabIndex = 50
        '
        'radOpera
        '
        Me.radOpera.AutoSize = True
        Me.radOpera.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radOpera.Location = New System.Drawing.Point(3, 54)
        Me.radOpera.Name = "radOpera"
        Me.radOpera.Size = New System.Drawing.Size(59, 19)
        Me.radOpera.TabIndex = 28
        Me.radOpera.Text = "Opera"
        Me.radOpera.UseVisualStyleBackColor = True
        '
        'radFirefox3
        '
        Me.radFirefox3.AutoSize = True
        Me.radFirefox3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radFirefox3.Location = New System.Drawing.Point(122, 29)
        Me.radFirefox3.Name = "radFirefox3"
        Me.radFirefox3.Size = New System.Drawing.Size(79, 19)
        Me.radFirefox3.TabIndex = 27
        Me.radFirefox3.Text = "Firefox 3.x"
        Me.radFirefox3.UseVisualStyleBackColor = True
        '
        'radChrome
        '
        Me.radChrome.AutoSize = True
        Me.radChrome.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radChrome.Location = New System.Drawing.Point(3, 29)
        Me.radChrome.Name = "radChrome"
        Me.radChrome.Size = New System.Drawing.Size(70, 19)
        Me.radChrome.TabIndex = 25
        Me.radChrome.Text = "Chrome"
        Me.radChrome.UseVisualStyleBackColor = True
        '
        'radFirefox12
        '
        Me.radFirefox12.AutoSize = True
        Me.radFirefox12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radFirefox12.Location = New System.Drawing.Point(122, 3)
        Me.radFirefox12.Name = "radFirefox12"
        Me.radFirefox12.Size = New System.Drawing.Size(111, 19)
        Me.radFirefox12.TabIndex = 24
        Me.radFirefox12.Text = "Firefox 1.x or 2.x"
        Me.radFirefox12.UseVisualStyleBackColor = True
        '
        'radInternetExplorer
        '
        Me.radInternetExplorer.AutoSize = True
        Me.radInternetExplorer.Checked = True
        Me.radInternetExplorer.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radInternetExplorer.Location = New System.Drawing.Point(3, 3)
        Me.radInternetExplorer.Name = "radInternetExplorer"
        Me.radInternetExplorer.Size = New System.Drawing.Size(114, 19)
        Me.radInternetExplorer.TabIndex = 23
        Me.radInternetExplorer.TabStop = True
        Me.radInternetExplorer.Text = "Internet Explorer"
        Me.radInternetExplorer.UseVisualStyleBackColor = True
        '
        'C1Button2
        '
        Me.C1Button2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button2.Location = New System.Drawing.Point(468, 126)
        Me.C1Button2.Name = "C1Button2"
        Me.C1Button2.Size = New System.Drawing.Size(96, 22)
        Me.C1Button2.TabIndex = 64
        Me.C1Button2.Text = "Close"
        Me.C1Button2.UseVisualStyleBackColor = True
        '
        'C1Button1
        '
        Me.C1Button1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button1.Location = New System.Drawing.Point(570, 126)
        Me.C1Button1.Name = "C1Button1"
        Me.C1Button1.Size = New System.Drawing.Size(96, 22)
        Me.C1Button1.TabIndex = 63
        Me.C1Button1.Text = "Save && Exit"
        Me.C1Button1.UseVisualStyleBackColor = True
        '
        'pnlSocialMarkers
        '
        Me.pnlSocialMarkers.Controls.Add(Me.txtEmail)
        Me.pnlSocialMarkers.Controls.Add(Me.Label8)
        Me.pnlSocialMarkers.Controls.Add(Me.txtPassword)
        Me.pnlSocialMarkers.Controls.Add(Me.Label3)
        Me.pnlSocialMarkers.Controls.Add(Me.txtUsername)
        Me.pnlSocialMarkers.Controls.Add(Me.Label2)
        Me.pnlSocialMarkers.Controls.Add(Me.Label1)
        Me.pnlSocialMarkers.Location = New System.Drawing.Point(74, 111)
        Me.pnlSocialMarkers.Name = "pnlSocialMarkers"
        Me.pnlSocialMarkers.Size = New System.Drawing.Size(465, 108)
        Me.pnlSocialMarkers.TabIndex = 66
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(71, 69)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(200, 20)
        Me.txtEmail.TabIndex = 6
        Me.txtEmail.UseSystemPasswordChar = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 71)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 13)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(71, 46)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(200, 20)
        Me.txtPassword.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "E-mail:"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(71, 23)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(200, 20)
        Me.txtUsername.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Username:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CloudMarkers"
        '
        'pnlShow160
        '
        Me.pnlShow160.Controls.Add(Me.tbxNewPass160)
        Me.pnlShow160.Controls.Add(Me.Label9)
        Me.pnlShow160.Controls.Add(Me.txtPassShow160)
        Me.pnlShow160.Controls.Add(Me.Label5)
        Me.pnlShow160.Controls.Add(Me.chkPassword)
        Me.pnlShow160.Controls.Add(Me.Label4)
        Me.pnlShow160.Location = New System.Drawing.Point(12, 130)
        Me.pnlShow160.Name = "pnlShow160"
        Me.pnlShow160.Size = New System.Drawing.Size(362, 108)
        Me.pnlShow160.TabIndex = 5
        '
        'tbxNewPass160
        '
        Me.tbxNewPass160.Location = New System.Drawing.Point(127, 69)
        Me.tbxNewPass160.Name = "tbxNewPass160"
        Me.tbxNewPass160.Size = New System.Drawing.Size(200, 20)
        Me.tbxNewPass160.TabIndex = 6
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(22, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(93, 13)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "Current Password:"
        '
        'txtPassShow160
        '
        Me.txtPassShow160.Location = New System.Drawing.Point(127, 43)
        Me.txtPassShow160.Name = "txtPassShow160"
        Me.txtPassShow160.Size = New System.Drawing.Size(200, 20)
        Me.txtPassShow160.TabIndex = 4
        Me.txtPassShow160.UseSystemPasswordChar = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(22, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "New Password:"
        '
        'chkPassword
        '
        Me.chkPassword.AutoSize = True
        Me.chkPassword.Location = New System.Drawing.Point(4, 24)
        Me.chkPassword.Name = "chkPassword"
        Me.chkPassword.Size = New System.Drawing.Size(160, 17)
        Me.chkPassword.TabIndex = 2
        Me.chkPassword.Text = "Password Protect Show 160"
        Me.chkPassword.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Password"
        '
        'pnlAppearance
        '
        Me.pnlAppearance.Controls.Add(Me.Label7)
        Me.pnlAppearance.Controls.Add(Me.OpacityTrackBar)
        Me.pnlAppearance.Controls.Add(Me.Label6)
        Me.pnlAppearance.Location = New System.Drawing.Point(394, 12)
        Me.pnlAppearance.Name = "pnlAppearance"
        Me.pnlAppearance.Size = New System.Drawing.Size(468, 108)
        Me.pnlAppearance.TabIndex = 68
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(151, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Opacity (In Show 1 mode only)"
        '
        'OpacityTrackBar
        '
        Me.OpacityTrackBar.Location = New System.Drawing.Point(6, 36)
        Me.OpacityTrackBar.Maximum = 100
        Me.OpacityTrackBar.Name = "OpacityTrackBar"
        Me.OpacityTrackBar.Size = New System.Drawing.Size(456, 45)
        Me.OpacityTrackBar.TabIndex = 3
        Me.OpacityTrackBar.TickStyle = System.Windows.Forms.TickStyle.None
        Me.OpacityTrackBar.Value = 100
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Appearance"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(672, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlImportExport)
        Me.Controls.Add(Me.pnlShow160)
        Me.Controls.Add(Me.pnlSocialMarkers)
        Me.Controls.Add(Me.C1Button2)
        Me.Controls.Add(Me.C1Button1)
        Me.Controls.Add(Me.C1TopicBar1)
        Me.Controls.Add(Me.pnlAppearance)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        CType(Me.C1TopicBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImportExport.ResumeLayout(False)
        Me.pnlImportExport.PerformLayout()
        Me.pnlBrowsers.ResumeLayout(False)
        Me.pnlBrowsers.PerformLayout()
        Me.pnlSocialMarkers.ResumeLayout(False)
        Me.pnlSocialMarkers.PerformLayout()
        Me.pnlShow160.ResumeLayout(False)
        Me.pnlShow160.PerformLayout()
        Me.pnlAppearance.ResumeLayout(False)
        Me.pnlAppearance.PerformLayout()
        CType(Me.OpacityTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents C1TopicBar1 As C1.Win.C1Command.C1TopicBar
    Friend WithEvents pnlImportExport As System.Windows.Forms.Panel
    Friend WithEvents lblBrowserSelection As System.Windows.Forms.Label
    Friend WithEvents C1BImport As C1.Win.C1Input.C1Button
    Friend WithEvents pnlBrowsers As System.Windows.Forms.Panel
    Friend WithEvents radFirefox3 As System.Windows.Forms.RadioButton
    Friend WithEvents radChrome As System.Windows.Forms.RadioButton
    Friend WithEvents radFirefox12 As System.Windows.Forms.RadioButton
    Friend WithEvents radInternetExplorer As System.Windows.Forms.RadioButton
    Friend WithEvents C1Button2 As C1.Win.C1Input.C1Button
    Friend WithEvents C1Button1 As C1.Win.C1Input.C1Button
    Friend WithEvents radOpera As System.Windows.Forms.RadioButton
    Friend WithEvents pnlSocialMarkers As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlShow160 As System.Windows.Forms.Panel
    Friend WithEvents chkPassword As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPassShow160 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnlAppearance As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents OpacityTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbxNewPass160 As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblImport As System.Windows.Forms.Label

End Class
