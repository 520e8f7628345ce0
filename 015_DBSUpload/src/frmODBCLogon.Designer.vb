<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmODBCLogon
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
	End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

	Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents chkLabor As System.Windows.Forms.CheckBox
    Public WithEvents chkSIMS As System.Windows.Forms.CheckBox
    Public WithEvents chkBackground As System.Windows.Forms.CheckBox
    Public WithEvents cboNotes As System.Windows.Forms.ComboBox
    Public WithEvents cboApply As System.Windows.Forms.ComboBox
    Public WithEvents chkSMU As System.Windows.Forms.CheckBox
    Public WithEvents lblUploadSettings As System.Windows.Forms.Label
    Public WithEvents txtPWD As System.Windows.Forms.TextBox
    Public WithEvents txtUID As System.Windows.Forms.TextBox
    Public WithEvents txtDatabase As System.Windows.Forms.TextBox
    Public WithEvents cboDSNList As System.Windows.Forms.ComboBox
    Public WithEvents txtServer As System.Windows.Forms.TextBox
    Public WithEvents cboDrivers As System.Windows.Forms.ComboBox
    Public WithEvents lblDatabaseSettings As System.Windows.Forms.Label
    Public WithEvents chkMoveFile As System.Windows.Forms.CheckBox
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents lblFileSettings As System.Windows.Forms.Label
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents chkMiscellaneous As System.Windows.Forms.CheckBox
    Public WithEvents chkMileage As System.Windows.Forms.CheckBox
    Friend WithEvents lstDisplay As System.Windows.Forms.ListBox
    Friend WithEvents lstColumn As System.Windows.Forms.ListBox
    Public WithEvents lblDefaultLocation As System.Windows.Forms.Label
    Public WithEvents chkDefaultLocation As System.Windows.Forms.CheckBox
    Public WithEvents cmdBrowse As System.Windows.Forms.Button
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents lblDsn As System.Windows.Forms.Label
    Public WithEvents lblNotesType As System.Windows.Forms.Label
    Public WithEvents lblApplyTo As System.Windows.Forms.Label
    Friend WithEvents lblDisplayDescription As System.Windows.Forms.Label
    Public WithEvents grpDBS2 As System.Windows.Forms.GroupBox
    Public WithEvents grpDBS1 As System.Windows.Forms.GroupBox
    Friend WithEvents grpReportLocation As System.Windows.Forms.GroupBox
    Public WithEvents grpFileManagement As System.Windows.Forms.GroupBox
    Public WithEvents tabDBS As System.Windows.Forms.TabPage
    Public WithEvents tabFileManagement As System.Windows.Forms.TabPage
    Friend WithEvents tabDisplaySettings As System.Windows.Forms.TabPage
    Friend WithEvents grpUploadStat As System.Windows.Forms.GroupBox
    Friend WithEvents chkUploadStat As System.Windows.Forms.CheckBox
    Friend WithEvents cmdMoveRight As System.Windows.Forms.Button
    Friend WithEvents cmdMoveLeft As System.Windows.Forms.Button
    Friend WithEvents lblDisplayNote As System.Windows.Forms.Label
    Friend WithEvents cmdDownloadLocationBrowse As System.Windows.Forms.Button
    Friend WithEvents chkDefaultDownloadLocation As System.Windows.Forms.CheckBox
    Friend WithEvents txtDefaultDownloadLocation As System.Windows.Forms.TextBox
    Friend WithEvents lblDefaultDownloadLocation As System.Windows.Forms.Label
    Friend WithEvents ButtonODBC As System.Windows.Forms.Button
    Friend WithEvents txtDefaultLocation As System.Windows.Forms.TextBox
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmODBCLogon))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.tabDBS = New System.Windows.Forms.TabPage
        Me.grpDBS2 = New System.Windows.Forms.GroupBox
        Me.chkLabor = New System.Windows.Forms.CheckBox
        Me.chkSIMS = New System.Windows.Forms.CheckBox
        Me.chkBackground = New System.Windows.Forms.CheckBox
        Me.cboNotes = New System.Windows.Forms.ComboBox
        Me.cboApply = New System.Windows.Forms.ComboBox
        Me.chkSMU = New System.Windows.Forms.CheckBox
        Me.lblNotesType = New System.Windows.Forms.Label
        Me.lblApplyTo = New System.Windows.Forms.Label
        Me.lblUploadSettings = New System.Windows.Forms.Label
        Me.chkMiscellaneous = New System.Windows.Forms.CheckBox
        Me.chkMileage = New System.Windows.Forms.CheckBox
        Me.grpDBS1 = New System.Windows.Forms.GroupBox
        Me.ButtonODBC = New System.Windows.Forms.Button
        Me.txtPWD = New System.Windows.Forms.TextBox
        Me.txtUID = New System.Windows.Forms.TextBox
        Me.txtDatabase = New System.Windows.Forms.TextBox
        Me.cboDSNList = New System.Windows.Forms.ComboBox
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.cboDrivers = New System.Windows.Forms.ComboBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblDsn = New System.Windows.Forms.Label
        Me.lblDatabaseSettings = New System.Windows.Forms.Label
        Me.tabFileManagement = New System.Windows.Forms.TabPage
        Me.grpUploadStat = New System.Windows.Forms.GroupBox
        Me.chkUploadStat = New System.Windows.Forms.CheckBox
        Me.grpReportLocation = New System.Windows.Forms.GroupBox
        Me.txtDefaultLocation = New System.Windows.Forms.TextBox
        Me.cmdDownloadLocationBrowse = New System.Windows.Forms.Button
        Me.chkDefaultDownloadLocation = New System.Windows.Forms.CheckBox
        Me.txtDefaultDownloadLocation = New System.Windows.Forms.TextBox
        Me.lblDefaultDownloadLocation = New System.Windows.Forms.Label
        Me.lblDefaultLocation = New System.Windows.Forms.Label
        Me.chkDefaultLocation = New System.Windows.Forms.CheckBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.grpFileManagement = New System.Windows.Forms.GroupBox
        Me.txtLocation = New System.Windows.Forms.TextBox
        Me.chkMoveFile = New System.Windows.Forms.CheckBox
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.lblFileSettings = New System.Windows.Forms.Label
        Me.SSTab1 = New System.Windows.Forms.TabControl
        Me.tabDisplaySettings = New System.Windows.Forms.TabPage
        Me.cmdMoveRight = New System.Windows.Forms.Button
        Me.lstDisplay = New System.Windows.Forms.ListBox
        Me.lblDisplayDescription = New System.Windows.Forms.Label
        Me.lstColumn = New System.Windows.Forms.ListBox
        Me.cmdMoveLeft = New System.Windows.Forms.Button
        Me.lblDisplayNote = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabDBS.SuspendLayout()
        Me.grpDBS2.SuspendLayout()
        Me.grpDBS1.SuspendLayout()
        Me.tabFileManagement.SuspendLayout()
        Me.grpUploadStat.SuspendLayout()
        Me.grpReportLocation.SuspendLayout()
        Me.grpFileManagement.SuspendLayout()
        Me.SSTab1.SuspendLayout()
        Me.tabDisplaySettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(200, 469)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(96, 30)
        Me.cmdOK.TabIndex = 21
        Me.cmdOK.Text = "&Save"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'tabDBS
        '
        Me.tabDBS.Controls.Add(Me.grpDBS2)
        Me.tabDBS.Controls.Add(Me.grpDBS1)
        Me.tabDBS.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabDBS.Location = New System.Drawing.Point(4, 22)
        Me.tabDBS.Name = "tabDBS"
        Me.tabDBS.Size = New System.Drawing.Size(395, 429)
        Me.tabDBS.TabIndex = 0
        Me.tabDBS.Text = "DBS Settings"
        Me.tabDBS.UseVisualStyleBackColor = True
        '
        'grpDBS2
        '
        Me.grpDBS2.BackColor = System.Drawing.SystemColors.Control
        Me.grpDBS2.Controls.Add(Me.chkLabor)
        Me.grpDBS2.Controls.Add(Me.chkSIMS)
        Me.grpDBS2.Controls.Add(Me.chkBackground)
        Me.grpDBS2.Controls.Add(Me.cboNotes)
        Me.grpDBS2.Controls.Add(Me.cboApply)
        Me.grpDBS2.Controls.Add(Me.chkSMU)
        Me.grpDBS2.Controls.Add(Me.lblNotesType)
        Me.grpDBS2.Controls.Add(Me.lblApplyTo)
        Me.grpDBS2.Controls.Add(Me.lblUploadSettings)
        Me.grpDBS2.Controls.Add(Me.chkMiscellaneous)
        Me.grpDBS2.Controls.Add(Me.chkMileage)
        Me.grpDBS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDBS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDBS2.Location = New System.Drawing.Point(8, 181)
        Me.grpDBS2.Name = "grpDBS2"
        Me.grpDBS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpDBS2.Size = New System.Drawing.Size(377, 240)
        Me.grpDBS2.TabIndex = 9
        Me.grpDBS2.TabStop = False
        '
        'chkLabor
        '
        Me.chkLabor.BackColor = System.Drawing.SystemColors.Control
        Me.chkLabor.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLabor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLabor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLabor.Location = New System.Drawing.Point(16, 72)
        Me.chkLabor.Name = "chkLabor"
        Me.chkLabor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLabor.Size = New System.Drawing.Size(345, 17)
        Me.chkLabor.TabIndex = 11
        Me.chkLabor.Text = "Upload Labor and Travel Times"
        Me.chkLabor.UseVisualStyleBackColor = False
        '
        'chkSIMS
        '
        Me.chkSIMS.BackColor = System.Drawing.SystemColors.Control
        Me.chkSIMS.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSIMS.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSIMS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSIMS.Location = New System.Drawing.Point(16, 91)
        Me.chkSIMS.Name = "chkSIMS"
        Me.chkSIMS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSIMS.Size = New System.Drawing.Size(345, 17)
        Me.chkSIMS.TabIndex = 12
        Me.chkSIMS.Text = "Upload Parts Causing Failure (SIMS)"
        Me.chkSIMS.UseVisualStyleBackColor = False
        '
        'chkBackground
        '
        Me.chkBackground.BackColor = System.Drawing.SystemColors.Control
        Me.chkBackground.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkBackground.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBackground.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkBackground.Location = New System.Drawing.Point(16, 167)
        Me.chkBackground.Name = "chkBackground"
        Me.chkBackground.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkBackground.Size = New System.Drawing.Size(345, 17)
        Me.chkBackground.TabIndex = 16
        Me.chkBackground.Text = "Upload Repair Background Notes"
        Me.chkBackground.UseVisualStyleBackColor = False
        '
        'cboNotes
        '
        Me.cboNotes.BackColor = System.Drawing.SystemColors.Window
        Me.cboNotes.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboNotes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNotes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboNotes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboNotes.ItemHeight = 14
        Me.cboNotes.Location = New System.Drawing.Point(28, 208)
        Me.cboNotes.Name = "cboNotes"
        Me.cboNotes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboNotes.Size = New System.Drawing.Size(144, 22)
        Me.cboNotes.TabIndex = 18
        '
        'cboApply
        '
        Me.cboApply.BackColor = System.Drawing.SystemColors.Window
        Me.cboApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboApply.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboApply.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboApply.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboApply.ItemHeight = 14
        Me.cboApply.Location = New System.Drawing.Point(180, 208)
        Me.cboApply.Name = "cboApply"
        Me.cboApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboApply.Size = New System.Drawing.Size(144, 22)
        Me.cboApply.TabIndex = 20
        '
        'chkSMU
        '
        Me.chkSMU.BackColor = System.Drawing.SystemColors.Control
        Me.chkSMU.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSMU.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSMU.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSMU.Location = New System.Drawing.Point(16, 110)
        Me.chkSMU.Name = "chkSMU"
        Me.chkSMU.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSMU.Size = New System.Drawing.Size(345, 17)
        Me.chkSMU.TabIndex = 13
        Me.chkSMU.Text = "Upload SMU Value"
        Me.chkSMU.UseVisualStyleBackColor = False
        '
        'lblNotesType
        '
        Me.lblNotesType.BackColor = System.Drawing.SystemColors.Control
        Me.lblNotesType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNotesType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotesType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNotesType.Location = New System.Drawing.Point(25, 191)
        Me.lblNotesType.Name = "lblNotesType"
        Me.lblNotesType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNotesType.Size = New System.Drawing.Size(136, 17)
        Me.lblNotesType.TabIndex = 17
        Me.lblNotesType.Text = "&Notes Type:"
        '
        'lblApplyTo
        '
        Me.lblApplyTo.BackColor = System.Drawing.SystemColors.Control
        Me.lblApplyTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblApplyTo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplyTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblApplyTo.Location = New System.Drawing.Point(177, 191)
        Me.lblApplyTo.Name = "lblApplyTo"
        Me.lblApplyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblApplyTo.Size = New System.Drawing.Size(136, 17)
        Me.lblApplyTo.TabIndex = 19
        Me.lblApplyTo.Text = "&Apply To:"
        '
        'lblUploadSettings
        '
        Me.lblUploadSettings.BackColor = System.Drawing.SystemColors.Control
        Me.lblUploadSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUploadSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUploadSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUploadSettings.Location = New System.Drawing.Point(7, 16)
        Me.lblUploadSettings.Name = "lblUploadSettings"
        Me.lblUploadSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUploadSettings.Size = New System.Drawing.Size(364, 48)
        Me.lblUploadSettings.TabIndex = 10
        Me.lblUploadSettings.Text = "Select which portions of the Service Report to upload to DBS. Repair Background " & _
            "Notes requires the selection of both a Notes Type and the Apply To values."
        '
        'chkMiscellaneous
        '
        Me.chkMiscellaneous.BackColor = System.Drawing.SystemColors.Control
        Me.chkMiscellaneous.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMiscellaneous.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMiscellaneous.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMiscellaneous.Location = New System.Drawing.Point(16, 129)
        Me.chkMiscellaneous.Name = "chkMiscellaneous"
        Me.chkMiscellaneous.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMiscellaneous.Size = New System.Drawing.Size(345, 17)
        Me.chkMiscellaneous.TabIndex = 14
        Me.chkMiscellaneous.Text = "Upload Miscellaneous Cost"
        Me.chkMiscellaneous.UseVisualStyleBackColor = False
        '
        'chkMileage
        '
        Me.chkMileage.BackColor = System.Drawing.SystemColors.Control
        Me.chkMileage.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMileage.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMileage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMileage.Location = New System.Drawing.Point(16, 148)
        Me.chkMileage.Name = "chkMileage"
        Me.chkMileage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMileage.Size = New System.Drawing.Size(345, 17)
        Me.chkMileage.TabIndex = 15
        Me.chkMileage.Text = "Upload Mileage"
        Me.chkMileage.UseVisualStyleBackColor = False
        '
        'grpDBS1
        '
        Me.grpDBS1.BackColor = System.Drawing.SystemColors.Control
        Me.grpDBS1.Controls.Add(Me.ButtonODBC)
        Me.grpDBS1.Controls.Add(Me.txtPWD)
        Me.grpDBS1.Controls.Add(Me.txtUID)
        Me.grpDBS1.Controls.Add(Me.txtDatabase)
        Me.grpDBS1.Controls.Add(Me.cboDSNList)
        Me.grpDBS1.Controls.Add(Me.txtServer)
        Me.grpDBS1.Controls.Add(Me.cboDrivers)
        Me.grpDBS1.Controls.Add(Me.lblPassword)
        Me.grpDBS1.Controls.Add(Me.lblUserName)
        Me.grpDBS1.Controls.Add(Me.lblDsn)
        Me.grpDBS1.Controls.Add(Me.lblDatabaseSettings)
        Me.grpDBS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDBS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpDBS1.Location = New System.Drawing.Point(8, 8)
        Me.grpDBS1.Name = "grpDBS1"
        Me.grpDBS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpDBS1.Size = New System.Drawing.Size(377, 167)
        Me.grpDBS1.TabIndex = 8
        Me.grpDBS1.TabStop = False
        '
        'ButtonODBC
        '
        Me.ButtonODBC.BackgroundImage = CType(resources.GetObject("ButtonODBC.BackgroundImage"), System.Drawing.Image)
        Me.ButtonODBC.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonODBC.Location = New System.Drawing.Point(326, 58)
        Me.ButtonODBC.Name = "ButtonODBC"
        Me.ButtonODBC.Size = New System.Drawing.Size(35, 39)
        Me.ButtonODBC.TabIndex = 18
        Me.ButtonODBC.UseVisualStyleBackColor = True
        '
        'txtPWD
        '
        Me.txtPWD.AcceptsReturn = True
        Me.txtPWD.BackColor = System.Drawing.SystemColors.Window
        Me.txtPWD.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPWD.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPWD.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPWD.Location = New System.Drawing.Point(120, 127)
        Me.txtPWD.MaxLength = 0
        Me.txtPWD.Name = "txtPWD"
        Me.txtPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPWD.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPWD.Size = New System.Drawing.Size(241, 20)
        Me.txtPWD.TabIndex = 7
        '
        'txtUID
        '
        Me.txtUID.AcceptsReturn = True
        Me.txtUID.BackColor = System.Drawing.SystemColors.Window
        Me.txtUID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUID.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUID.Location = New System.Drawing.Point(120, 103)
        Me.txtUID.MaxLength = 0
        Me.txtUID.Name = "txtUID"
        Me.txtUID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUID.Size = New System.Drawing.Size(241, 20)
        Me.txtUID.TabIndex = 5
        '
        'txtDatabase
        '
        Me.txtDatabase.AcceptsReturn = True
        Me.txtDatabase.BackColor = System.Drawing.SystemColors.Window
        Me.txtDatabase.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDatabase.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabase.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatabase.Location = New System.Drawing.Point(-666, 100)
        Me.txtDatabase.MaxLength = 0
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDatabase.Size = New System.Drawing.Size(262, 20)
        Me.txtDatabase.TabIndex = 17
        Me.txtDatabase.Visible = False
        '
        'cboDSNList
        '
        Me.cboDSNList.BackColor = System.Drawing.SystemColors.Window
        Me.cboDSNList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDSNList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDSNList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDSNList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDSNList.ItemHeight = 14
        Me.cboDSNList.Location = New System.Drawing.Point(120, 71)
        Me.cboDSNList.Name = "cboDSNList"
        Me.cboDSNList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDSNList.Size = New System.Drawing.Size(193, 22)
        Me.cboDSNList.Sorted = True
        Me.cboDSNList.TabIndex = 3
        '
        'txtServer
        '
        Me.txtServer.AcceptsReturn = True
        Me.txtServer.BackColor = System.Drawing.SystemColors.Window
        Me.txtServer.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServer.Enabled = False
        Me.txtServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServer.Location = New System.Drawing.Point(-666, 145)
        Me.txtServer.MaxLength = 0
        Me.txtServer.Name = "txtServer"
        Me.txtServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServer.Size = New System.Drawing.Size(262, 20)
        Me.txtServer.TabIndex = 16
        Me.txtServer.Visible = False
        '
        'cboDrivers
        '
        Me.cboDrivers.BackColor = System.Drawing.SystemColors.Window
        Me.cboDrivers.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDrivers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDrivers.Enabled = False
        Me.cboDrivers.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDrivers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDrivers.ItemHeight = 14
        Me.cboDrivers.Location = New System.Drawing.Point(-666, 122)
        Me.cboDrivers.Name = "cboDrivers"
        Me.cboDrivers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDrivers.Size = New System.Drawing.Size(262, 22)
        Me.cboDrivers.Sorted = True
        Me.cboDrivers.TabIndex = 15
        Me.cboDrivers.Visible = False
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(16, 127)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(60, 14)
        Me.lblPassword.TabIndex = 6
        Me.lblPassword.Text = "&Password:"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(16, 103)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(59, 14)
        Me.lblUserName.TabIndex = 4
        Me.lblUserName.Text = "&Username:"
        '
        'lblDsn
        '
        Me.lblDsn.AutoSize = True
        Me.lblDsn.BackColor = System.Drawing.SystemColors.Control
        Me.lblDsn.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDsn.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDsn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDsn.Location = New System.Drawing.Point(16, 74)
        Me.lblDsn.Name = "lblDsn"
        Me.lblDsn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDsn.Size = New System.Drawing.Size(31, 14)
        Me.lblDsn.TabIndex = 2
        Me.lblDsn.Text = "&DSN:"
        '
        'lblDatabaseSettings
        '
        Me.lblDatabaseSettings.BackColor = System.Drawing.SystemColors.Control
        Me.lblDatabaseSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabaseSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabaseSettings.Location = New System.Drawing.Point(10, 10)
        Me.lblDatabaseSettings.Name = "lblDatabaseSettings"
        Me.lblDatabaseSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDatabaseSettings.Size = New System.Drawing.Size(329, 49)
        Me.lblDatabaseSettings.TabIndex = 1
        Me.lblDatabaseSettings.Text = "Provide the ODBC Data Source Name for the connection to DBS, along with the usern" & _
            "ame and password used to connect to DBS."
        Me.lblDatabaseSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabFileManagement
        '
        Me.tabFileManagement.Controls.Add(Me.grpUploadStat)
        Me.tabFileManagement.Controls.Add(Me.grpReportLocation)
        Me.tabFileManagement.Controls.Add(Me.grpFileManagement)
        Me.tabFileManagement.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabFileManagement.Location = New System.Drawing.Point(4, 22)
        Me.tabFileManagement.Name = "tabFileManagement"
        Me.tabFileManagement.Size = New System.Drawing.Size(395, 429)
        Me.tabFileManagement.TabIndex = 2
        Me.tabFileManagement.Text = "File Management"
        Me.tabFileManagement.UseVisualStyleBackColor = True
        '
        'grpUploadStat
        '
        Me.grpUploadStat.Controls.Add(Me.chkUploadStat)
        Me.grpUploadStat.Location = New System.Drawing.Point(9, 277)
        Me.grpUploadStat.Name = "grpUploadStat"
        Me.grpUploadStat.Size = New System.Drawing.Size(373, 52)
        Me.grpUploadStat.TabIndex = 26
        Me.grpUploadStat.TabStop = False
        '
        'chkUploadStat
        '
        Me.chkUploadStat.Location = New System.Drawing.Point(16, 7)
        Me.chkUploadStat.Name = "chkUploadStat"
        Me.chkUploadStat.Size = New System.Drawing.Size(347, 40)
        Me.chkUploadStat.TabIndex = 39
        Me.chkUploadStat.Text = "Enable &Upload Statistics to Bellatec"
        '
        'grpReportLocation
        '
        Me.grpReportLocation.Controls.Add(Me.txtDefaultLocation)
        Me.grpReportLocation.Controls.Add(Me.cmdDownloadLocationBrowse)
        Me.grpReportLocation.Controls.Add(Me.chkDefaultDownloadLocation)
        Me.grpReportLocation.Controls.Add(Me.txtDefaultDownloadLocation)
        Me.grpReportLocation.Controls.Add(Me.lblDefaultDownloadLocation)
        Me.grpReportLocation.Controls.Add(Me.lblDefaultLocation)
        Me.grpReportLocation.Controls.Add(Me.chkDefaultLocation)
        Me.grpReportLocation.Controls.Add(Me.cmdBrowse)
        Me.grpReportLocation.Location = New System.Drawing.Point(9, 128)
        Me.grpReportLocation.Name = "grpReportLocation"
        Me.grpReportLocation.Size = New System.Drawing.Size(373, 149)
        Me.grpReportLocation.TabIndex = 24
        Me.grpReportLocation.TabStop = False
        '
        'txtDefaultLocation
        '
        Me.txtDefaultLocation.AcceptsReturn = True
        Me.txtDefaultLocation.Location = New System.Drawing.Point(16, 32)
        Me.txtDefaultLocation.Name = "txtDefaultLocation"
        Me.txtDefaultLocation.Size = New System.Drawing.Size(259, 20)
        Me.txtDefaultLocation.TabIndex = 43
        '
        'cmdDownloadLocationBrowse
        '
        Me.cmdDownloadLocationBrowse.Location = New System.Drawing.Point(287, 95)
        Me.cmdDownloadLocationBrowse.Name = "cmdDownloadLocationBrowse"
        Me.cmdDownloadLocationBrowse.Size = New System.Drawing.Size(80, 24)
        Me.cmdDownloadLocationBrowse.TabIndex = 41
        Me.cmdDownloadLocationBrowse.Text = "Browse"
        '
        'chkDefaultDownloadLocation
        '
        Me.chkDefaultDownloadLocation.Location = New System.Drawing.Point(16, 126)
        Me.chkDefaultDownloadLocation.Name = "chkDefaultDownloadLocation"
        Me.chkDefaultDownloadLocation.Size = New System.Drawing.Size(347, 16)
        Me.chkDefaultDownloadLocation.TabIndex = 42
        Me.chkDefaultDownloadLocation.Text = "Enable Default &Download Location"
        '
        'txtDefaultDownloadLocation
        '
        Me.txtDefaultDownloadLocation.AcceptsReturn = True
        Me.txtDefaultDownloadLocation.Location = New System.Drawing.Point(16, 95)
        Me.txtDefaultDownloadLocation.Name = "txtDefaultDownloadLocation"
        Me.txtDefaultDownloadLocation.Size = New System.Drawing.Size(259, 20)
        Me.txtDefaultDownloadLocation.TabIndex = 40
        '
        'lblDefaultDownloadLocation
        '
        Me.lblDefaultDownloadLocation.Location = New System.Drawing.Point(16, 79)
        Me.lblDefaultDownloadLocation.Name = "lblDefaultDownloadLocation"
        Me.lblDefaultDownloadLocation.Size = New System.Drawing.Size(320, 16)
        Me.lblDefaultDownloadLocation.TabIndex = 39
        Me.lblDefaultDownloadLocation.Text = "Default Download Location"
        '
        'lblDefaultLocation
        '
        Me.lblDefaultLocation.BackColor = System.Drawing.SystemColors.Control
        Me.lblDefaultLocation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDefaultLocation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaultLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDefaultLocation.Location = New System.Drawing.Point(16, 16)
        Me.lblDefaultLocation.Name = "lblDefaultLocation"
        Me.lblDefaultLocation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDefaultLocation.Size = New System.Drawing.Size(320, 16)
        Me.lblDefaultLocation.TabIndex = 31
        Me.lblDefaultLocation.Text = "Default Report Location"
        '
        'chkDefaultLocation
        '
        Me.chkDefaultLocation.BackColor = System.Drawing.SystemColors.Control
        Me.chkDefaultLocation.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkDefaultLocation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDefaultLocation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDefaultLocation.Location = New System.Drawing.Point(16, 59)
        Me.chkDefaultLocation.Name = "chkDefaultLocation"
        Me.chkDefaultLocation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkDefaultLocation.Size = New System.Drawing.Size(320, 17)
        Me.chkDefaultLocation.TabIndex = 34
        Me.chkDefaultLocation.Text = "Enable Default &Report Location"
        Me.chkDefaultLocation.UseVisualStyleBackColor = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBrowse.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowse.Location = New System.Drawing.Point(287, 32)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBrowse.Size = New System.Drawing.Size(80, 25)
        Me.cmdBrowse.TabIndex = 33
        Me.cmdBrowse.Text = "Browse"
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'grpFileManagement
        '
        Me.grpFileManagement.BackColor = System.Drawing.SystemColors.Control
        Me.grpFileManagement.Controls.Add(Me.txtLocation)
        Me.grpFileManagement.Controls.Add(Me.chkMoveFile)
        Me.grpFileManagement.Controls.Add(Me.cmdSearch)
        Me.grpFileManagement.Controls.Add(Me.lblFileSettings)
        Me.grpFileManagement.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFileManagement.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpFileManagement.Location = New System.Drawing.Point(9, 8)
        Me.grpFileManagement.Name = "grpFileManagement"
        Me.grpFileManagement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grpFileManagement.Size = New System.Drawing.Size(373, 120)
        Me.grpFileManagement.TabIndex = 23
        Me.grpFileManagement.TabStop = False
        '
        'txtLocation
        '
        Me.txtLocation.AcceptsReturn = True
        Me.txtLocation.Location = New System.Drawing.Point(16, 88)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.Size = New System.Drawing.Size(259, 20)
        Me.txtLocation.TabIndex = 44
        '
        'chkMoveFile
        '
        Me.chkMoveFile.BackColor = System.Drawing.SystemColors.Control
        Me.chkMoveFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMoveFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMoveFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMoveFile.Location = New System.Drawing.Point(16, 64)
        Me.chkMoveFile.Name = "chkMoveFile"
        Me.chkMoveFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMoveFile.Size = New System.Drawing.Size(320, 17)
        Me.chkMoveFile.TabIndex = 28
        Me.chkMoveFile.Text = "Enable &File Management after Upload"
        Me.chkMoveFile.UseVisualStyleBackColor = False
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearch.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearch.Location = New System.Drawing.Point(287, 88)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearch.Size = New System.Drawing.Size(80, 24)
        Me.cmdSearch.TabIndex = 30
        Me.cmdSearch.Text = "Browse"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'lblFileSettings
        '
        Me.lblFileSettings.BackColor = System.Drawing.SystemColors.Control
        Me.lblFileSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFileSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFileSettings.Location = New System.Drawing.Point(12, 16)
        Me.lblFileSettings.Name = "lblFileSettings"
        Me.lblFileSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFileSettings.Size = New System.Drawing.Size(351, 40)
        Me.lblFileSettings.TabIndex = 27
        Me.lblFileSettings.Text = "Specify where to move the service reports after a successful upload. If a service" & _
            " report is not uploaded, it will not be moved."
        '
        'SSTab1
        '
        Me.SSTab1.Controls.Add(Me.tabDBS)
        Me.SSTab1.Controls.Add(Me.tabFileManagement)
        Me.SSTab1.Controls.Add(Me.tabDisplaySettings)
        Me.SSTab1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.ItemSize = New System.Drawing.Size(42, 18)
        Me.SSTab1.Location = New System.Drawing.Point(8, 8)
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.SelectedIndex = 1
        Me.SSTab1.Size = New System.Drawing.Size(403, 455)
        Me.SSTab1.TabIndex = 0
        '
        'tabDisplaySettings
        '
        Me.tabDisplaySettings.Controls.Add(Me.cmdMoveRight)
        Me.tabDisplaySettings.Controls.Add(Me.lstDisplay)
        Me.tabDisplaySettings.Controls.Add(Me.lblDisplayDescription)
        Me.tabDisplaySettings.Controls.Add(Me.lstColumn)
        Me.tabDisplaySettings.Controls.Add(Me.cmdMoveLeft)
        Me.tabDisplaySettings.Controls.Add(Me.lblDisplayNote)
        Me.tabDisplaySettings.Location = New System.Drawing.Point(4, 22)
        Me.tabDisplaySettings.Name = "tabDisplaySettings"
        Me.tabDisplaySettings.Size = New System.Drawing.Size(395, 429)
        Me.tabDisplaySettings.TabIndex = 3
        Me.tabDisplaySettings.Text = "Display Settings"
        Me.tabDisplaySettings.UseVisualStyleBackColor = True
        '
        'cmdMoveRight
        '
        Me.cmdMoveRight.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveRight.Location = New System.Drawing.Point(182, 160)
        Me.cmdMoveRight.Name = "cmdMoveRight"
        Me.cmdMoveRight.Size = New System.Drawing.Size(32, 23)
        Me.cmdMoveRight.TabIndex = 42
        Me.cmdMoveRight.Text = ">"
        '
        'lstDisplay
        '
        Me.lstDisplay.HorizontalScrollbar = True
        Me.lstDisplay.ItemHeight = 14
        Me.lstDisplay.Location = New System.Drawing.Point(220, 72)
        Me.lstDisplay.Name = "lstDisplay"
        Me.lstDisplay.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstDisplay.Size = New System.Drawing.Size(162, 242)
        Me.lstDisplay.TabIndex = 44
        '
        'lblDisplayDescription
        '
        Me.lblDisplayDescription.Location = New System.Drawing.Point(16, 16)
        Me.lblDisplayDescription.Name = "lblDisplayDescription"
        Me.lblDisplayDescription.Size = New System.Drawing.Size(369, 48)
        Me.lblDisplayDescription.TabIndex = 40
        Me.lblDisplayDescription.Text = "Move fields left and right using the arrow buttons below. Any fields on the right" & _
            " will be displayed on the list of service reports."
        '
        'lstColumn
        '
        Me.lstColumn.HorizontalScrollbar = True
        Me.lstColumn.ItemHeight = 14
        Me.lstColumn.Location = New System.Drawing.Point(16, 72)
        Me.lstColumn.Name = "lstColumn"
        Me.lstColumn.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstColumn.Size = New System.Drawing.Size(158, 242)
        Me.lstColumn.TabIndex = 41
        '
        'cmdMoveLeft
        '
        Me.cmdMoveLeft.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveLeft.Location = New System.Drawing.Point(182, 208)
        Me.cmdMoveLeft.Name = "cmdMoveLeft"
        Me.cmdMoveLeft.Size = New System.Drawing.Size(32, 23)
        Me.cmdMoveLeft.TabIndex = 43
        Me.cmdMoveLeft.Text = "<"
        '
        'lblDisplayNote
        '
        Me.lblDisplayNote.Location = New System.Drawing.Point(16, 328)
        Me.lblDisplayNote.Name = "lblDisplayNote"
        Me.lblDisplayNote.Size = New System.Drawing.Size(366, 64)
        Me.lblDisplayNote.TabIndex = 45
        Me.lblDisplayNote.Text = "For best performance select only Name, Size and Modified. Other choices may resul" & _
            "t in slow performance when viewing folders."
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(315, 469)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(96, 30)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'frmODBCLogon
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(423, 506)
        Me.ControlBox = False
        Me.Controls.Add(Me.SSTab1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(304, 225)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmODBCLogon"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Upload Settings"
        Me.tabDBS.ResumeLayout(False)
        Me.grpDBS2.ResumeLayout(False)
        Me.grpDBS1.ResumeLayout(False)
        Me.grpDBS1.PerformLayout()
        Me.tabFileManagement.ResumeLayout(False)
        Me.grpUploadStat.ResumeLayout(False)
        Me.grpReportLocation.ResumeLayout(False)
        Me.grpReportLocation.PerformLayout()
        Me.grpFileManagement.ResumeLayout(False)
        Me.grpFileManagement.PerformLayout()
        Me.SSTab1.ResumeLayout(False)
        Me.tabDisplaySettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
