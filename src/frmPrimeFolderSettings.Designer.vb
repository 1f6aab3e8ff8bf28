<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrimeFolderSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrimeFolderSettings))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.C1Button1 = New C1.Win.C1Input.C1Button()
        Me.c1BCancel = New C1.Win.C1Input.C1Button()
        Me.c1BSaveExit = New C1.Win.C1Input.C1Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.C1Font = New C1.Win.C1Input.C1TextBox()
        Me.C1BForeColor = New C1.Win.C1Input.C1Button()
        Me.c1BBackColor = New C1.Win.C1Input.C1Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblBackColor = New System.Windows.Forms.Label()
        Me.C1ForeColor = New C1.Win.C1Input.C1TextBox()
        Me.C1BackColor = New C1.Win.C1Input.C1TextBox()
        Me.c1FolderName = New C1.Win.C1Input.C1TextBox()
        Me.Panel1.SuspendLayout()
        CType(Me.C1Font, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ForeColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1BackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1FolderName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnClear)
        Me.Panel1.Controls.Add(Me.C1Button1)
        Me.Panel1.Controls.Add(Me.c1BCancel)
        Me.Panel1.Controls.Add(Me.c1BSaveExit)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.C1Font)
        Me.Panel1.Controls.Add(Me.C1BForeColor)
        Me.Panel1.Controls.Add(Me.c1BBackColor)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblBackColor)
        Me.Panel1.Controls.Add(Me.C1ForeColor)
        Me.Panel1.Controls.Add(Me.C1BackColor)
        Me.Panel1.Controls.Add(Me.c1FolderName)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(422, 112)
        Me.Panel1.TabIndex = 0
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(7, 80)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(75, 23)
        Me.btnClear.TabIndex = 28
        Me.btnClear.Text = "Delete"
        Me.btnClear.UseVisualStyleBackColor = True
        Me.btnClear.Visible = False
        '
        'C1Button1
        '
        Me.C1Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1Button1.Location = New System.Drawing.Point(387, 55)
        Me.C1Button1.Name = "C1Button1"
        Me.C1Button1.Size = New System.Drawing.Size(25, 20)
        Me.C1Button1.TabIndex = 27
        Me.C1Button1.Text = "..."
        Me.C1Button1.UseVisualStyleBackColor = True
        '
        'c1BCancel
        '
        Me.c1BCancel.Location = New System.Drawing.Point(337, 81)
        Me.c1BCancel.Name = "c1BCancel"
        Me.c1BCancel.Size = New System.Drawing.Size(75, 23)
        Me.c1BCancel.TabIndex = 26
        Me.c1BCancel.Text = "Cancel"
        Me.c1BCancel.UseVisualStyleBackColor = True
        '
        'c1BSaveExit
        '
        Me.c1BSaveExit.Location = New System.Drawing.Point(256, 81)
        Me.c1BSaveExit.Name = "c1BSaveExit"
        Me.c1BSaveExit.Size = New System.Drawing.Size(75, 23)
        Me.c1BSaveExit.TabIndex = 25
        Me.c1BSaveExit.Text = "Save && Exit"
        Me.c1BSaveExit.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Font Settings"
        '
        'C1Font
        '
        Me.C1Font.Location = New System.Drawing.Point(79, 55)
        Me.C1Font.Name = "C1Font"
        Me.C1Font.ReadOnly = True
        Me.C1Font.Size = New System.Drawing.Size(311, 20)
        Me.C1Font.TabIndex = 23
        Me.C1Font.Tag = Nothing
        Me.C1Font.TextDetached = True
        Me.C1Font.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'C1BForeColor
        '
        Me.C1BForeColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1BForeColor.Location = New System.Drawing.Point(387, 29)
        Me.C1BForeColor.Name = "C1BForeColor"
        Me.C1BForeColor.Size = New System.Drawing.Size(25, 20)
        Me.C1BForeColor.TabIndex = 22
        Me.C1BForeColor.Text = "..."
        Me.C1BForeColor.UseVisualStyleBackColor = True
        '
        'c1BBackColor
        '
        Me.c1BBackColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.c1BBackColor.Location = New System.Drawing.Point(177, 29)
        Me.c1BBackColor.Name = "c1BBackColor"
        Me.c1BBackColor.Size = New System.Drawing.Size(25, 20)
        Me.c1BBackColor.TabIndex = 21
        Me.c1BBackColor.Text = "..."
        Me.c1BBackColor.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Folder Name"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(229, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Fore Color"
        '
        'lblBackColor
        '
        Me.lblBackColor.AutoSize = True
        Me.lblBackColor.Location = New System.Drawing.Point(4, 32)
        Me.lblBackColor.Name = "lblBackColor"
        Me.lblBackColor.Size = New System.Drawing.Size(59, 13)
        Me.lblBackColor.TabIndex = 18
        Me.lblBackColor.Text = "Back Color"
        '
        'C1ForeColor
        '
        Me.C1ForeColor.Location = New System.Drawing.Point(290, 29)
        Me.C1ForeColor.Name = "C1ForeColor"
        Me.C1ForeColor.ReadOnly = True
        Me.C1ForeColor.Size = New System.Drawing.Size(100, 20)
        Me.C1ForeColor.TabIndex = 17
        Me.C1ForeColor.Tag = Nothing
        Me.C1ForeColor.TextDetached = True
        Me.C1ForeColor.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'C1BackColor
        '
        Me.C1BackColor.Location = New System.Drawing.Point(80, 29)
        Me.C1BackColor.Name = "C1BackColor"
        Me.C1BackColor.ReadOnly = True
        Me.C1BackColor.Size = New System.Drawing.Size(100, 20)
        Me.C1BackColor.TabIndex = 16
        Me.C1BackColor.Tag = Nothing
        Me.C1BackColor.TextDetached = True
        Me.C1BackColor.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'c1FolderName
        '
        Me.c1FolderName.Location = New System.Drawing.Point(80, 5)
        Me.c1FolderName.Name = "c1FolderName"
        Me.c1FolderName.Size = New System.Drawing.Size(332, 20)
        Me.c1FolderName.TabIndex = 15
        Me.c1FolderName.Tag = Nothing
        Me.c1FolderName.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'frmPrimeFolderSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 112)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPrimeFolderSettings"
        Me.ShowInTaskbar = False
        Me.Text = "frmPrimeFolderSettings"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.C1Font, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ForeColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1BackColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1FolderName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents C1Button1 As C1.Win.C1Input.C1Button
    Friend WithEvents c1BCancel As C1.Win.C1Input.C1Button
    Friend WithEvents c1BSaveExit As C1.Win.C1Input.C1Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents C1Font As C1.Win.C1Input.C1TextBox
    Friend WithEvents C1BForeColor As C1.Win.C1Input.C1Button
    Friend WithEvents c1BBackColor As C1.Win.C1Input.C1Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblBackColor As System.Windows.Forms.Label
    Friend WithEvents C1ForeColor As C1.Win.C1Input.C1TextBox
    Friend WithEvents C1BackColor As C1.Win.C1Input.C1TextBox
    Friend WithEvents c1FolderName As C1.Win.C1Input.C1TextBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
End Class
