<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCloudMarkers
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCloudMarkers))
        Me.radUpload = New System.Windows.Forms.RadioButton
        Me.radDownload = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pbxUpload = New System.Windows.Forms.PictureBox
        Me.pbxDownload = New System.Windows.Forms.PictureBox
        Me.ttpHelp = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbxUpload, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxDownload, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'radUpload
        '
        Me.radUpload.AutoSize = True
        Me.radUpload.Checked = True
        Me.radUpload.Location = New System.Drawing.Point(68, 33)
        Me.radUpload.Name = "radUpload"
        Me.radUpload.Size = New System.Drawing.Size(59, 17)
        Me.radUpload.TabIndex = 0
        Me.radUpload.TabStop = True
        Me.radUpload.Text = "Upload"
        Me.radUpload.UseVisualStyleBackColor = True
        '
        'radDownload
        '
        Me.radDownload.AutoSize = True
        Me.radDownload.Location = New System.Drawing.Point(68, 58)
        Me.radDownload.Name = "radDownload"
        Me.radDownload.Size = New System.Drawing.Size(73, 17)
        Me.radDownload.TabIndex = 1
        Me.radDownload.Text = "Download"
        Me.radDownload.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select an option:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(25, 82)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(122, 82)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pbxUpload
        '
        Me.pbxUpload.Image = My.Resources.Resources.cat_icon_basics_help
        Me.pbxUpload.InitialImage = My.Resources.Resources.cat_icon_basics_help
        Me.pbxUpload.Location = New System.Drawing.Point(122, 33)
        Me.pbxUpload.Name = "pbxUpload"
        Me.pbxUpload.Size = New System.Drawing.Size(24, 24)
        Me.pbxUpload.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxUpload.TabIndex = 6
        Me.pbxUpload.TabStop = False
        Me.ttpHelp.SetToolTip(Me.pbxUpload, resources.GetString("pbxUpload.ToolTip"))
        '
        'pbxDownload
        '
        Me.pbxDownload.Image = My.Resources.Resources.cat_icon_basics_help
        Me.pbxDownload.InitialImage = My.Resources.Resources.cat_icon_basics_help
        Me.pbxDownload.Location = New System.Drawing.Point(141, 57)
        Me.pbxDownload.Name = "pbxDownload"
        Me.pbxDownload.Size = New System.Drawing.Size(24, 24)
        Me.pbxDownload.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxDownload.TabIndex = 7
        Me.pbxDownload.TabStop = False
        Me.ttpHelp.SetToolTip(Me.pbxDownload, resources.GetString("pbxDownload.ToolTip"))
        '
        'frmCloudMarkers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(222, 113)
        Me.Controls.Add(Me.pbxDownload)
        Me.Controls.Add(Me.pbxUpload)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.radDownload)
        Me.Controls.Add(Me.radUpload)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCloudMarkers"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CloudMarkers"
        Me.TopMost = True
        CType(Me.pbxUpload, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxDownload, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents radUpload As System.Windows.Forms.RadioButton
    Friend WithEvents radDownload As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pbxUpload As System.Windows.Forms.PictureBox
    Friend WithEvents pbxDownload As System.Windows.Forms.PictureBox
    Friend WithEvents ttpHelp As System.Windows.Forms.ToolTip
End Class
