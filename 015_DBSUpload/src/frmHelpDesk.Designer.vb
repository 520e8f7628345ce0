<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHelpDesk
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lblTimeZone As System.Windows.Forms.Label
    Public WithEvents lblTime As System.Windows.Forms.Label
    Public WithEvents lblExternalMailId As System.Windows.Forms.Label
    Public WithEvents lblFaxNo As System.Windows.Forms.Label
    Public WithEvents lblVoiceNo As System.Windows.Forms.Label
    Public WithEvents lblHours As System.Windows.Forms.Label
    Public WithEvents lblEmail As System.Windows.Forms.Label
    Public WithEvents lblFax As System.Windows.Forms.Label
    Public WithEvents lblVoice As System.Windows.Forms.Label
    Public WithEvents lblSupportCenter As System.Windows.Forms.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHelpDesk))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.lblTimeZone = New System.Windows.Forms.Label()
		Me.lblTime = New System.Windows.Forms.Label()
		Me.lblExternalMailId = New System.Windows.Forms.Label()
		Me.lblFaxNo = New System.Windows.Forms.Label()
		Me.lblVoiceNo = New System.Windows.Forms.Label()
		Me.lblHours = New System.Windows.Forms.Label()
		Me.lblEmail = New System.Windows.Forms.Label()
		Me.lblFax = New System.Windows.Forms.Label()
		Me.lblVoice = New System.Windows.Forms.Label()
		Me.lblSupportCenter = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(131, 218)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.TabIndex = 11
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		Me.lblTimeZone.AutoSize = True
		Me.lblTimeZone.BackColor = System.Drawing.SystemColors.Control
		Me.lblTimeZone.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTimeZone.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTimeZone.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTimeZone.Location = New System.Drawing.Point(88, 167)
		Me.lblTimeZone.Name = "lblTimeZone"
		Me.lblTimeZone.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTimeZone.Size = New System.Drawing.Size(152, 14)
		Me.lblTimeZone.TabIndex = 10
		Me.lblTimeZone.Text = "(North American Central Time)"
		Me.lblTime.AutoSize = True
		Me.lblTime.BackColor = System.Drawing.SystemColors.Control
		Me.lblTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTime.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTime.Location = New System.Drawing.Point(88, 153)
		Me.lblTime.Name = "lblTime"
		Me.lblTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTime.Size = New System.Drawing.Size(203, 14)
		Me.lblTime.TabIndex = 9
		Me.lblTime.Text = "6:00am-6:00pm (Monday through Friday)"
		Me.lblExternalMailId.AutoSize = True
		Me.lblExternalMailId.BackColor = System.Drawing.SystemColors.Control
		Me.lblExternalMailId.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblExternalMailId.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblExternalMailId.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblExternalMailId.Location = New System.Drawing.Point(88, 120)
		Me.lblExternalMailId.Name = "lblExternalMailId"
		Me.lblExternalMailId.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblExternalMailId.Size = New System.Drawing.Size(163, 14)
		Me.lblExternalMailId.TabIndex = 7
		Me.lblExternalMailId.Text = "support@helpdesk.example"
		Me.lblFaxNo.AutoSize = True
		Me.lblFaxNo.BackColor = System.Drawing.SystemColors.Control
		Me.lblFaxNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFaxNo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFaxNo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFaxNo.Location = New System.Drawing.Point(88, 86)
		Me.lblFaxNo.Name = "lblFaxNo"
		Me.lblFaxNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFaxNo.Size = New System.Drawing.Size(82, 14)
		Me.lblFaxNo.TabIndex = 6
		Me.lblFaxNo.Text = "(555) 010-0199"
		Me.lblVoiceNo.AutoSize = True
		Me.lblVoiceNo.BackColor = System.Drawing.SystemColors.Control
		Me.lblVoiceNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblVoiceNo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblVoiceNo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblVoiceNo.Location = New System.Drawing.Point(88, 52)
		Me.lblVoiceNo.Name = "lblVoiceNo"
		Me.lblVoiceNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblVoiceNo.Size = New System.Drawing.Size(173, 14)
		Me.lblVoiceNo.TabIndex = 5
		Me.lblVoiceNo.Text = "(800) 555-0100 or (555) 010-0100"
		Me.lblHours.AutoSize = True
		Me.lblHours.BackColor = System.Drawing.SystemColors.Control
		Me.lblHours.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHours.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblHours.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHours.Location = New System.Drawing.Point(31, 153)
		Me.lblHours.Name = "lblHours"
		Me.lblHours.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHours.Size = New System.Drawing.Size(39, 14)
		Me.lblHours.TabIndex = 4
		Me.lblHours.Text = "Hours:"
		Me.lblEmail.AutoSize = True
		Me.lblEmail.BackColor = System.Drawing.SystemColors.Control
		Me.lblEmail.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEmail.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblEmail.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEmail.Location = New System.Drawing.Point(32, 120)
		Me.lblEmail.Name = "lblEmail"
		Me.lblEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblEmail.Size = New System.Drawing.Size(38, 14)
		Me.lblEmail.TabIndex = 3
		Me.lblEmail.Text = "E-mail:"
		Me.lblFax.AutoSize = True
		Me.lblFax.BackColor = System.Drawing.SystemColors.Control
		Me.lblFax.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFax.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFax.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFax.Location = New System.Drawing.Point(42, 86)
		Me.lblFax.Name = "lblFax"
		Me.lblFax.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFax.Size = New System.Drawing.Size(28, 14)
		Me.lblFax.TabIndex = 2
		Me.lblFax.Text = "Fax:"
		Me.lblVoice.AutoSize = True
		Me.lblVoice.BackColor = System.Drawing.SystemColors.Control
		Me.lblVoice.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblVoice.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblVoice.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblVoice.Location = New System.Drawing.Point(32, 52)
		Me.lblVoice.Name = "lblVoice"
		Me.lblVoice.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblVoice.Size = New System.Drawing.Size(38, 14)
		Me.lblVoice.TabIndex = 1
		Me.lblVoice.Text = "Voice:"
		Me.lblSupportCenter.AutoSize = True
		Me.lblSupportCenter.BackColor = System.Drawing.SystemColors.Control
		Me.lblSupportCenter.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSupportCenter.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSupportCenter.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSupportCenter.Location = New System.Drawing.Point(14, 16)
		Me.lblSupportCenter.Name = "lblSupportCenter"
		Me.lblSupportCenter.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSupportCenter.Size = New System.Drawing.Size(284, 14)
		Me.lblSupportCenter.TabIndex = 0
		Me.lblSupportCenter.Text = "Dealer Services Support Center"
		Me.AcceptButton = CType(Me.cmdOK, System.Windows.Forms.IButtonControl)
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = CType(Me.cmdOK, System.Windows.Forms.IButtonControl)
		Me.ClientSize = New System.Drawing.Size(330, 255)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblTimeZone)
		Me.Controls.Add(Me.lblTime)
		Me.Controls.Add(Me.lblExternalMailId)
		Me.Controls.Add(Me.lblFaxNo)
		Me.Controls.Add(Me.lblVoiceNo)
		Me.Controls.Add(Me.lblHours)
		Me.Controls.Add(Me.lblEmail)
		Me.Controls.Add(Me.lblFax)
		Me.Controls.Add(Me.lblVoice)
		Me.Controls.Add(Me.lblSupportCenter)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(264, 304)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmHelpDesk"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Help Desk"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region 
End Class
