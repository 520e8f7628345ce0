Partial Class frmErrors
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmErrors))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdMoreInfo = New System.Windows.Forms.Button
        Me.lblMoreInfo = New System.Windows.Forms.Label
        Me.cmdSubmit = New System.Windows.Forms.Button
        Me.cmdIgnore = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.lblCancel = New System.Windows.Forms.Label
        Me.lblIgnore = New System.Windows.Forms.Label
        Me.lblResubmit = New System.Windows.Forms.Label
        Me.lblEdit = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtReportName = New System.Windows.Forms.TextBox
        Me.lblReportFileName = New System.Windows.Forms.Label
        Me.lblFormDescription = New System.Windows.Forms.Label
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdMoreInfo)
        Me.GroupBox1.Controls.Add(Me.lblMoreInfo)
        Me.GroupBox1.Controls.Add(Me.cmdSubmit)
        Me.GroupBox1.Controls.Add(Me.cmdIgnore)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdEdit)
        Me.GroupBox1.Controls.Add(Me.lblCancel)
        Me.GroupBox1.Controls.Add(Me.lblIgnore)
        Me.GroupBox1.Controls.Add(Me.lblResubmit)
        Me.GroupBox1.Controls.Add(Me.lblEdit)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox1.Location = New System.Drawing.Point(0, 292)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(552, 199)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        '
        'cmdMoreInfo
        '
        Me.cmdMoreInfo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdMoreInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoreInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdMoreInfo.Location = New System.Drawing.Point(12, 87)
        Me.cmdMoreInfo.Name = "cmdMoreInfo"
        Me.cmdMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdMoreInfo.Size = New System.Drawing.Size(156, 25)
        Me.cmdMoreInfo.TabIndex = 21
        Me.cmdMoreInfo.Text = "&More Information"
        Me.cmdMoreInfo.UseVisualStyleBackColor = False
        '
        'lblMoreInfo
        '
        Me.lblMoreInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblMoreInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMoreInfo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMoreInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMoreInfo.Location = New System.Drawing.Point(184, 87)
        Me.lblMoreInfo.Name = "lblMoreInfo"
        Me.lblMoreInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMoreInfo.Size = New System.Drawing.Size(352, 32)
        Me.lblMoreInfo.TabIndex = 22
        Me.lblMoreInfo.Text = "Shows more information from error log."
        '
        'cmdSubmit
        '
        Me.cmdSubmit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSubmit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSubmit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSubmit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSubmit.Location = New System.Drawing.Point(12, 53)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSubmit.Size = New System.Drawing.Size(156, 25)
        Me.cmdSubmit.TabIndex = 14
        Me.cmdSubmit.Text = "&Resubmit"
        Me.cmdSubmit.UseVisualStyleBackColor = False
        '
        'cmdIgnore
        '
        Me.cmdIgnore.BackColor = System.Drawing.SystemColors.Control
        Me.cmdIgnore.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdIgnore.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdIgnore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdIgnore.Location = New System.Drawing.Point(12, 121)
        Me.cmdIgnore.Name = "cmdIgnore"
        Me.cmdIgnore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdIgnore.Size = New System.Drawing.Size(156, 25)
        Me.cmdIgnore.TabIndex = 15
        Me.cmdIgnore.Text = "&Ignore Report"
        Me.cmdIgnore.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(12, 155)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(156, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "&Cancel Update"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdEdit
        '
        Me.cmdEdit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEdit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEdit.Location = New System.Drawing.Point(12, 19)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEdit.Size = New System.Drawing.Size(156, 25)
        Me.cmdEdit.TabIndex = 13
        Me.cmdEdit.Text = "&Edit Report"
        Me.cmdEdit.UseVisualStyleBackColor = False
        '
        'lblCancel
        '
        Me.lblCancel.BackColor = System.Drawing.SystemColors.Control
        Me.lblCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCancel.Location = New System.Drawing.Point(184, 155)
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCancel.Size = New System.Drawing.Size(352, 33)
        Me.lblCancel.TabIndex = 20
        Me.lblCancel.Text = "Cancel all updating beyond this point."
        '
        'lblIgnore
        '
        Me.lblIgnore.BackColor = System.Drawing.SystemColors.Control
        Me.lblIgnore.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIgnore.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIgnore.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIgnore.Location = New System.Drawing.Point(184, 121)
        Me.lblIgnore.Name = "lblIgnore"
        Me.lblIgnore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblIgnore.Size = New System.Drawing.Size(352, 33)
        Me.lblIgnore.TabIndex = 19
        Me.lblIgnore.Text = "Ignore this report and continue on to next report."
        '
        'lblResubmit
        '
        Me.lblResubmit.BackColor = System.Drawing.SystemColors.Control
        Me.lblResubmit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblResubmit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResubmit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblResubmit.Location = New System.Drawing.Point(184, 53)
        Me.lblResubmit.Name = "lblResubmit"
        Me.lblResubmit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblResubmit.Size = New System.Drawing.Size(352, 33)
        Me.lblResubmit.TabIndex = 18
        Me.lblResubmit.Text = "Resubmit the report to DBS.  Please Edit Report prior to resubmitting."
        '
        'lblEdit
        '
        Me.lblEdit.BackColor = System.Drawing.SystemColors.Control
        Me.lblEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEdit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEdit.Location = New System.Drawing.Point(184, 19)
        Me.lblEdit.Name = "lblEdit"
        Me.lblEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEdit.Size = New System.Drawing.Size(352, 32)
        Me.lblEdit.TabIndex = 17
        Me.lblEdit.Text = "Edit Service Report with the Service Report Utiltiy."
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtReportName)
        Me.GroupBox2.Controls.Add(Me.lblReportFileName)
        Me.GroupBox2.Controls.Add(Me.lblFormDescription)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(552, 88)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        '
        'txtReportName
        '
        Me.txtReportName.AcceptsReturn = True
        Me.txtReportName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReportName.BackColor = System.Drawing.SystemColors.Window
        Me.txtReportName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReportName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReportName.Location = New System.Drawing.Point(136, 56)
        Me.txtReportName.MaxLength = 0
        Me.txtReportName.Name = "txtReportName"
        Me.txtReportName.ReadOnly = True
        Me.txtReportName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReportName.Size = New System.Drawing.Size(392, 20)
        Me.txtReportName.TabIndex = 18
        Me.txtReportName.TabStop = False
        Me.txtReportName.Text = "c:\temp\5EK_12-5-01"
        '
        'lblReportFileName
        '
        Me.lblReportFileName.BackColor = System.Drawing.SystemColors.Control
        Me.lblReportFileName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportFileName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportFileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportFileName.Location = New System.Drawing.Point(16, 56)
        Me.lblReportFileName.Name = "lblReportFileName"
        Me.lblReportFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReportFileName.Size = New System.Drawing.Size(120, 28)
        Me.lblReportFileName.TabIndex = 20
        Me.lblReportFileName.Text = "Report File Name:"
        '
        'lblFormDescription
        '
        Me.lblFormDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblFormDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFormDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFormDescription.Location = New System.Drawing.Point(16, 16)
        Me.lblFormDescription.Name = "lblFormDescription"
        Me.lblFormDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFormDescription.Size = New System.Drawing.Size(512, 33)
        Me.lblFormDescription.TabIndex = 19
        Me.lblFormDescription.Text = "The following errors were reported during data validation.  This data will need t" & _
            "o be corrected prior to being uploaded to the Dealer Business System."
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 88)
        Me.WebBrowser1.Margin = New System.Windows.Forms.Padding(5)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(552, 204)
        Me.WebBrowser1.TabIndex = 20
        '
        'frmErrors
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(552, 491)
        Me.ControlBox = False
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(231, 182)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrors"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Error in Processing"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdSubmit As System.Windows.Forms.Button
    Public WithEvents cmdIgnore As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdEdit As System.Windows.Forms.Button
    Public WithEvents lblCancel As System.Windows.Forms.Label
    Public WithEvents lblIgnore As System.Windows.Forms.Label
    Public WithEvents lblResubmit As System.Windows.Forms.Label
    Public WithEvents lblEdit As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents txtReportName As System.Windows.Forms.TextBox
    Public WithEvents lblReportFileName As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Public WithEvents cmdMoreInfo As System.Windows.Forms.Button
    Public WithEvents lblMoreInfo As System.Windows.Forms.Label
    Public WithEvents lblFormDescription As System.Windows.Forms.Label
#End Region
End Class
