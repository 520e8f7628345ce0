Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuFile_Process = New System.Windows.Forms.MenuItem()
        Me.mnuFile_UploadSettings = New System.Windows.Forms.MenuItem()
        Me.mnuFile_Exit = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuHelp_Contents = New System.Windows.Forms.MenuItem()
        Me.mnu_HelpDesk = New System.Windows.Forms.MenuItem()
        Me.mnuHelp_About = New System.Windows.Forms.MenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpUpload = New System.Windows.Forms.TabPage()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.dirFolderList = New LogicNP.FolderViewControl.FolderView()
        Me.gridSR = New LogicNP.FileViewControl.FileView(Me.components)
        Me.ShComboBox1 = New LogicNP.ShComboBoxControl.ShComboBox()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.cmdView = New System.Windows.Forms.Button()
        Me.cmdProcess = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.tpDownload = New System.Windows.Forms.TabPage()
        Me.grbDownload = New System.Windows.Forms.GroupBox()
        Me.lblEmailReport = New System.Windows.Forms.Label()
        Me.cmdEmail = New System.Windows.Forms.Button()
        Me.lblSaveReport = New System.Windows.Forms.Label()
        Me.lblOpenReport = New System.Windows.Forms.Label()
        Me.lblWorkOrder = New System.Windows.Forms.Label()
        Me.cmdExit2 = New System.Windows.Forms.Button()
        Me.cmdSaveReport = New System.Windows.Forms.Button()
        Me.txtWorkOrder = New System.Windows.Forms.TextBox()
        Me.cmdOpenReport = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.tpUpload.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.tpDownload.SuspendLayout()
        Me.grbDownload.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile_Process, Me.mnuFile_UploadSettings, Me.mnuFile_Exit})
        Me.MenuItem1.Text = "&File"
        '
        'mnuFile_Process
        '
        Me.mnuFile_Process.Index = 0
        Me.mnuFile_Process.Text = "&Process Report"
        '
        'mnuFile_UploadSettings
        '
        Me.mnuFile_UploadSettings.Index = 1
        Me.mnuFile_UploadSettings.Text = "&Upload Settings"
        '
        'mnuFile_Exit
        '
        Me.mnuFile_Exit.Index = 2
        Me.mnuFile_Exit.Text = "E&xit"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelp_Contents, Me.mnu_HelpDesk, Me.mnuHelp_About})
        Me.MenuItem2.Text = "&Help"
        '
        'mnuHelp_Contents
        '
        Me.mnuHelp_Contents.Index = 0
        Me.mnuHelp_Contents.Text = "&Contents"
        '
        'mnu_HelpDesk
        '
        Me.mnu_HelpDesk.Index = 1
        Me.mnu_HelpDesk.Text = "&Help Desk"
        '
        'mnuHelp_About
        '
        Me.mnuHelp_About.Index = 2
        Me.mnuHelp_About.Text = "&About "
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpUpload)
        Me.TabControl1.Controls.Add(Me.tpDownload)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ImageList = Me.ImageList1
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(774, 550)
        Me.TabControl1.TabIndex = 6
        '
        'tpUpload
        '
        Me.tpUpload.Controls.Add(Me.Frame2)
        Me.tpUpload.Controls.Add(Me.Frame1)
        Me.tpUpload.ImageIndex = 0
        Me.tpUpload.Location = New System.Drawing.Point(4, 39)
        Me.tpUpload.Name = "tpUpload"
        Me.tpUpload.Size = New System.Drawing.Size(766, 507)
        Me.tpUpload.TabIndex = 0
        Me.tpUpload.Text = "Upload Service Report"
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.Splitter1)
        Me.Frame2.Controls.Add(Me.dirFolderList)
        Me.Frame2.Controls.Add(Me.gridSR)
        Me.Frame2.Controls.Add(Me.ShComboBox1)
        Me.Frame2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Frame2.Location = New System.Drawing.Point(0, 0)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Size = New System.Drawing.Size(766, 459)
        Me.Frame2.TabIndex = 21
        Me.Frame2.TabStop = False
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(176, 38)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(8, 418)
        Me.Splitter1.TabIndex = 20
        Me.Splitter1.TabStop = False
        '
        'dirFolderList
        '
        Me.dirFolderList.Dock = System.Windows.Forms.DockStyle.Left
        Me.dirFolderList.Location = New System.Drawing.Point(3, 38)
        Me.dirFolderList.Name = "dirFolderList"
        Me.dirFolderList.QueryHasSubFolders = False
        Me.dirFolderList.ShowInfoTips = False
        Me.dirFolderList.Size = New System.Drawing.Size(173, 418)
        Me.dirFolderList.TabIndex = 16
        Me.dirFolderList.Text = "dirFolderList"
        Me.dirFolderList.BackColor = System.Drawing.SystemColors.Window
        Me.dirFolderList.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'gridSR
        '
        Me.gridSR.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridSR.FullRowSelect = True
        Me.gridSR.Location = New System.Drawing.Point(3, 38)
        Me.gridSR.Name = "gridSR"
        Me.gridSR.ShowInfoTips = False
        Me.gridSR.Size = New System.Drawing.Size(760, 418)
        Me.gridSR.TabIndex = 17
        Me.gridSR.Text = "gridSR"
        Me.gridSR.BackColor = System.Drawing.SystemColors.Window
        Me.gridSR.ForeColor = System.Drawing.SystemColors.ControlText
        '
        'ShComboBox1
        '
        Me.ShComboBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ShComboBox1.IncludeUrls = False
        Me.ShComboBox1.Location = New System.Drawing.Point(3, 16)
        Me.ShComboBox1.Name = "ShComboBox1"
        Me.ShComboBox1.ShowFullPath = True
        Me.ShComboBox1.ShowOverlayIcon = False
        Me.ShComboBox1.ShowVirtualFolders = False
        Me.ShComboBox1.Size = New System.Drawing.Size(760, 22)
        Me.ShComboBox1.TabIndex = 19
        Me.ShComboBox1.Text = "ShComboBox1"
        Me.ShComboBox1.TooltipType = LogicNP.ShComboBoxControl.TooltipTypes.ToolTip
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.cmdView)
        Me.Frame1.Controls.Add(Me.cmdProcess)
        Me.Frame1.Controls.Add(Me.cmdExit)
        Me.Frame1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(0, 459)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(766, 48)
        Me.Frame1.TabIndex = 20
        Me.Frame1.TabStop = False
        '
        'cmdView
        '
        Me.cmdView.BackColor = System.Drawing.SystemColors.Control
        Me.cmdView.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdView.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdView.Location = New System.Drawing.Point(8, 12)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdView.Size = New System.Drawing.Size(150, 25)
        Me.cmdView.TabIndex = 2
        Me.cmdView.Text = "&View Report"
        Me.cmdView.UseVisualStyleBackColor = False
        '
        'cmdProcess
        '
        Me.cmdProcess.BackColor = System.Drawing.SystemColors.Control
        Me.cmdProcess.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProcess.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProcess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdProcess.Location = New System.Drawing.Point(160, 12)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProcess.Size = New System.Drawing.Size(150, 25)
        Me.cmdProcess.TabIndex = 3
        Me.cmdProcess.Text = "&Process Report(s)"
        Me.cmdProcess.UseVisualStyleBackColor = False
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExit.Location = New System.Drawing.Point(312, 12)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExit.Size = New System.Drawing.Size(129, 25)
        Me.cmdExit.TabIndex = 4
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'tpDownload
        '
        Me.tpDownload.Controls.Add(Me.grbDownload)
        Me.tpDownload.ImageIndex = 1
        Me.tpDownload.Location = New System.Drawing.Point(4, 39)
        Me.tpDownload.Name = "tpDownload"
        Me.tpDownload.Size = New System.Drawing.Size(766, 507)
        Me.tpDownload.TabIndex = 1
        Me.tpDownload.Text = "Download Service Report"
        '
        'grbDownload
        '
        Me.grbDownload.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.grbDownload.Controls.Add(Me.lblEmailReport)
        Me.grbDownload.Controls.Add(Me.cmdEmail)
        Me.grbDownload.Controls.Add(Me.lblSaveReport)
        Me.grbDownload.Controls.Add(Me.lblOpenReport)
        Me.grbDownload.Controls.Add(Me.lblWorkOrder)
        Me.grbDownload.Controls.Add(Me.cmdExit2)
        Me.grbDownload.Controls.Add(Me.cmdSaveReport)
        Me.grbDownload.Controls.Add(Me.txtWorkOrder)
        Me.grbDownload.Controls.Add(Me.cmdOpenReport)
        Me.grbDownload.Location = New System.Drawing.Point(158, 66)
        Me.grbDownload.Name = "grbDownload"
        Me.grbDownload.Size = New System.Drawing.Size(450, 354)
        Me.grbDownload.TabIndex = 4
        Me.grbDownload.TabStop = False
        '
        'lblEmailReport
        '
        Me.lblEmailReport.Location = New System.Drawing.Point(203, 224)
        Me.lblEmailReport.Name = "lblEmailReport"
        Me.lblEmailReport.Size = New System.Drawing.Size(222, 61)
        Me.lblEmailReport.TabIndex = 8
        Me.lblEmailReport.Text = "Download and E-Mail Service Report file."
        '
        'cmdEmail
        '
        Me.cmdEmail.Location = New System.Drawing.Point(37, 224)
        Me.cmdEmail.Name = "cmdEmail"
        Me.cmdEmail.Size = New System.Drawing.Size(144, 32)
        Me.cmdEmail.TabIndex = 7
        Me.cmdEmail.Text = "&E-Mail Report"
        '
        'lblSaveReport
        '
        Me.lblSaveReport.Location = New System.Drawing.Point(203, 92)
        Me.lblSaveReport.Name = "lblSaveReport"
        Me.lblSaveReport.Size = New System.Drawing.Size(222, 58)
        Me.lblSaveReport.TabIndex = 5
        Me.lblSaveReport.Text = "Download work order from DBS and Save as a new service report."
        '
        'lblOpenReport
        '
        Me.lblOpenReport.Location = New System.Drawing.Point(203, 158)
        Me.lblOpenReport.Name = "lblOpenReport"
        Me.lblOpenReport.Size = New System.Drawing.Size(222, 61)
        Me.lblOpenReport.TabIndex = 6
        Me.lblOpenReport.Text = "Download, Save and Open inside standalone Service Report application."
        '
        'lblWorkOrder
        '
        Me.lblWorkOrder.AutoSize = True
        Me.lblWorkOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorkOrder.Location = New System.Drawing.Point(34, 43)
        Me.lblWorkOrder.Name = "lblWorkOrder"
        Me.lblWorkOrder.Size = New System.Drawing.Size(79, 15)
        Me.lblWorkOrder.TabIndex = 0
        Me.lblWorkOrder.Text = "&Work Order"
        '
        'cmdExit2
        '
        Me.cmdExit2.Location = New System.Drawing.Point(37, 286)
        Me.cmdExit2.Name = "cmdExit2"
        Me.cmdExit2.Size = New System.Drawing.Size(144, 32)
        Me.cmdExit2.TabIndex = 4
        Me.cmdExit2.Text = "E&xit"
        '
        'cmdSaveReport
        '
        Me.cmdSaveReport.Location = New System.Drawing.Point(37, 92)
        Me.cmdSaveReport.Name = "cmdSaveReport"
        Me.cmdSaveReport.Size = New System.Drawing.Size(144, 32)
        Me.cmdSaveReport.TabIndex = 2
        Me.cmdSaveReport.Text = "&Save Report"
        '
        'txtWorkOrder
        '
        Me.txtWorkOrder.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtWorkOrder.Location = New System.Drawing.Point(206, 43)
        Me.txtWorkOrder.Name = "txtWorkOrder"
        Me.txtWorkOrder.Size = New System.Drawing.Size(144, 20)
        Me.txtWorkOrder.TabIndex = 1
        '
        'cmdOpenReport
        '
        Me.cmdOpenReport.Location = New System.Drawing.Point(37, 158)
        Me.cmdOpenReport.Name = "cmdOpenReport"
        Me.cmdOpenReport.Size = New System.Drawing.Size(144, 32)
        Me.cmdOpenReport.TabIndex = 3
        Me.cmdOpenReport.Text = "&Open Report"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Silver
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(774, 550)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SIMS DBS Upload Utility"
        Me.TabControl1.ResumeLayout(False)
        Me.tpUpload.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.tpDownload.ResumeLayout(False)
        Me.grbDownload.ResumeLayout(False)
        Me.grbDownload.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grbDownload As System.Windows.Forms.GroupBox
    Friend WithEvents lblOpenReport As System.Windows.Forms.Label
    Friend WithEvents lblSaveReport As System.Windows.Forms.Label
    Friend WithEvents lblEmailReport As System.Windows.Forms.Label
    Friend WithEvents cmdEmail As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile_Process As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp_Contents As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_HelpDesk As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp_About As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile_UploadSettings As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpUpload As System.Windows.Forms.TabPage
    Friend WithEvents tpDownload As System.Windows.Forms.TabPage
    Friend WithEvents dirFolderList As LogicNP.FolderViewControl.FolderView
    Friend WithEvents gridSR As LogicNP.FileViewControl.FileView
    Friend WithEvents ShComboBox1 As LogicNP.ShComboBoxControl.ShComboBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdView As System.Windows.Forms.Button
    Public WithEvents cmdProcess As System.Windows.Forms.Button
    Public WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents lblWorkOrder As System.Windows.Forms.Label
    Friend WithEvents txtWorkOrder As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpenReport As System.Windows.Forms.Button
    Friend WithEvents cmdSaveReport As System.Windows.Forms.Button
    Friend WithEvents cmdExit2 As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
End Class
