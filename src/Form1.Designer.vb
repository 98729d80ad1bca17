<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lv As System.Windows.Forms.ListView
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnUnpackAll As System.Windows.Forms.Button
    Friend WithEvents btnUnpack As System.Windows.Forms.Button
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents mainPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents datepanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnComment As System.Windows.Forms.Button
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenRARToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFiles As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnictxExtractTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents progressPanel As StatusBarPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.lv = New System.Windows.Forms.ListView
        Me.menuFiles = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnictxExtractTo = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.mainPanel = New System.Windows.Forms.StatusBarPanel
        Me.progressPanel = New System.Windows.Forms.StatusBarPanel
        Me.datepanel = New System.Windows.Forms.StatusBarPanel
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenRARToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnComment = New System.Windows.Forms.Button
        Me.btnUnpack = New System.Windows.Forms.Button
        Me.btnUnpackAll = New System.Windows.Forms.Button
        Me.btnOpen = New System.Windows.Forms.Button
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFiles.SuspendLayout()
        CType(Me.mainPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.datepanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'lv
        '
        Me.lv.AllowDrop = True
        Me.lv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lv.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lv.ContextMenuStrip = Me.menuFiles
        Me.lv.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lv.FullRowSelect = True
        Me.lv.Location = New System.Drawing.Point(8, 88)
        Me.lv.Name = "lv"
        Me.lv.Size = New System.Drawing.Size(657, 200)
        Me.lv.TabIndex = 4
        Me.lv.UseCompatibleStateImageBehavior = False
        '
        'menuFiles
        '
        Me.menuFiles.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnictxExtractTo})
        Me.menuFiles.Name = "menuFiles"
        Me.menuFiles.Size = New System.Drawing.Size(136, 26)
        '
        'mnictxExtractTo
        '
        Me.mnictxExtractTo.Name = "mnictxExtractTo"
        Me.mnictxExtractTo.Size = New System.Drawing.Size(135, 22)
        Me.mnictxExtractTo.Text = "Extract to ..."
        '
        'StatusBar1
        '
        Me.StatusBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar1.Location = New System.Drawing.Point(0, 296)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.mainPanel, Me.progressPanel, Me.datepanel})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(673, 16)
        Me.StatusBar1.TabIndex = 6
        '
        'mainPanel
        '
        Me.mainPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Text = "StatusBarPanel1"
        Me.mainPanel.Width = 531
        '
        'progressPanel
        '
        Me.progressPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.progressPanel.Name = "progressPanel"
        Me.progressPanel.Width = 10
        '
        'datepanel
        '
        Me.datepanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.datepanel.Name = "datepanel"
        Me.datepanel.Text = "StatusBarPanel1"
        Me.datepanel.Width = 115
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(673, 24)
        Me.MainMenu.TabIndex = 8
        Me.MainMenu.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenRARToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'OpenRARToolStripMenuItem
        '
        Me.OpenRARToolStripMenuItem.Name = "OpenRARToolStripMenuItem"
        Me.OpenRARToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.OpenRARToolStripMenuItem.Text = "&Open RAR"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem1, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AboutToolStripMenuItem.Text = "A&bout"
        '
        'btnCancel
        '
        Me.btnCancel.Image = My.Resources.Resources._stop
        Me.btnCancel.Location = New System.Drawing.Point(219, 26)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(62, 58)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnComment
        '
        Me.btnComment.Location = New System.Drawing.Point(285, 26)
        Me.btnComment.Name = "btnComment"
        Me.btnComment.Size = New System.Drawing.Size(62, 58)
        Me.btnComment.TabIndex = 5
        Me.btnComment.Text = "Comment"
        Me.btnComment.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnComment.UseVisualStyleBackColor = True
        '
        'btnUnpack
        '
        Me.btnUnpack.Image = My.Resources.Resources.play
        Me.btnUnpack.Location = New System.Drawing.Point(84, 26)
        Me.btnUnpack.Name = "btnUnpack"
        Me.btnUnpack.Size = New System.Drawing.Size(64, 58)
        Me.btnUnpack.TabIndex = 1
        Me.btnUnpack.Text = "Extract"
        Me.btnUnpack.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'btnUnpackAll
        '
        Me.btnUnpackAll.Image = My.Resources.Resources.fast_forward
        Me.btnUnpackAll.Location = New System.Drawing.Point(152, 26)
        Me.btnUnpackAll.Name = "btnUnpackAll"
        Me.btnUnpackAll.Size = New System.Drawing.Size(64, 58)
        Me.btnUnpackAll.TabIndex = 2
        Me.btnUnpackAll.Text = "Extract All"
        Me.btnUnpackAll.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'btnOpen
        '
        Me.btnOpen.Image = My.Resources.Resources.open
        Me.btnOpen.Location = New System.Drawing.Point(8, 26)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(72, 58)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "Open RAR"
        Me.btnOpen.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'HelpToolStripMenuItem1
        '
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.HelpToolStripMenuItem1.Text = "&Help"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(673, 312)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnComment)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.btnUnpack)
        Me.Controls.Add(Me.btnUnpackAll)
        Me.Controls.Add(Me.lv)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "Form1"
        Me.Text = "Trivial UnRAR Sample"
        Me.menuFiles.ResumeLayout(False)
        CType(Me.mainPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.datepanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
