<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatus))
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblWorkOrder = New System.Windows.Forms.Label
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.LabelRemaining = New System.Windows.Forms.Label
        Me.LabelSuccess = New System.Windows.Forms.Label
        Me.LabelFailed = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Location = New System.Drawing.Point(10, 28)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(277, 168)
        Me.TextBox1.TabIndex = 0
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(10, 202)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(275, 36)
        Me.ProgressBar1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Work Order:"
        '
        'lblWorkOrder
        '
        Me.lblWorkOrder.AutoSize = True
        Me.lblWorkOrder.Location = New System.Drawing.Point(81, 12)
        Me.lblWorkOrder.Name = "lblWorkOrder"
        Me.lblWorkOrder.Size = New System.Drawing.Size(0, 13)
        Me.lblWorkOrder.TabIndex = 3
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(84, 316)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(112, 31)
        Me.Cancel_Button.TabIndex = 0
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'LabelRemaining
        '
        Me.LabelRemaining.AutoSize = True
        Me.LabelRemaining.Location = New System.Drawing.Point(81, 245)
        Me.LabelRemaining.Name = "LabelRemaining"
        Me.LabelRemaining.Size = New System.Drawing.Size(99, 13)
        Me.LabelRemaining.TabIndex = 4
        Me.LabelRemaining.Text = "Remaining Uploads"
        '
        'LabelSuccess
        '
        Me.LabelSuccess.AutoSize = True
        Me.LabelSuccess.Location = New System.Drawing.Point(81, 267)
        Me.LabelSuccess.Name = "LabelSuccess"
        Me.LabelSuccess.Size = New System.Drawing.Size(101, 13)
        Me.LabelSuccess.TabIndex = 5
        Me.LabelSuccess.Text = "Successful Uploads"
        '
        'LabelFailed
        '
        Me.LabelFailed.AutoSize = True
        Me.LabelFailed.Location = New System.Drawing.Point(81, 291)
        Me.LabelFailed.Name = "LabelFailed"
        Me.LabelFailed.Size = New System.Drawing.Size(77, 13)
        Me.LabelFailed.TabIndex = 6
        Me.LabelFailed.Text = "Failed Uploads"
        '
        'frmStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 359)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelFailed)
        Me.Controls.Add(Me.LabelSuccess)
        Me.Controls.Add(Me.LabelRemaining)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.lblWorkOrder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStatus"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Status"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblWorkOrder As System.Windows.Forms.Label
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LabelRemaining As System.Windows.Forms.Label
    Friend WithEvents LabelSuccess As System.Windows.Forms.Label
    Friend WithEvents LabelFailed As System.Windows.Forms.Label
End Class
