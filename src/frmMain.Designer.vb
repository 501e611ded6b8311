<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMACType = New System.Windows.Forms.TextBox
        Me.txtCurMAC = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNewMAC = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdSetMAC = New System.Windows.Forms.Button
        Me.treVMs = New System.Windows.Forms.TreeView
        Me.lblDescription = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmdDynamicMAC = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.cmdReload = New System.Windows.Forms.Button
        Me.cmdExpandAll = New System.Windows.Forms.Button
        Me.cmdCollapseAll = New System.Windows.Forms.Button
        Me.cmdReport = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(211, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "MAC Type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMACType
        '
        Me.txtMACType.Location = New System.Drawing.Point(274, 15)
        Me.txtMACType.Name = "txtMACType"
        Me.txtMACType.ReadOnly = True
        Me.txtMACType.Size = New System.Drawing.Size(173, 20)
        Me.txtMACType.TabIndex = 2
        '
        'txtCurMAC
        '
        Me.txtCurMAC.Location = New System.Drawing.Point(274, 41)
        Me.txtCurMAC.Name = "txtCurMAC"
        Me.txtCurMAC.ReadOnly = True
        Me.txtCurMAC.Size = New System.Drawing.Size(173, 20)
        Me.txtCurMAC.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(201, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Current MAC"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtNewMAC
        '
        Me.txtNewMAC.Enabled = False
        Me.txtNewMAC.Location = New System.Drawing.Point(274, 94)
        Me.txtNewMAC.Name = "txtNewMAC"
        Me.txtNewMAC.Size = New System.Drawing.Size(173, 20)
        Me.txtNewMAC.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(213, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "New MAC"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdSetMAC
        '
        Me.cmdSetMAC.Enabled = False
        Me.cmdSetMAC.Location = New System.Drawing.Point(453, 92)
        Me.cmdSetMAC.Name = "cmdSetMAC"
        Me.cmdSetMAC.Size = New System.Drawing.Size(38, 23)
        Me.cmdSetMAC.TabIndex = 7
        Me.cmdSetMAC.Text = "Set"
        Me.cmdSetMAC.UseVisualStyleBackColor = True
        '
        'treVMs
        '
        Me.treVMs.Location = New System.Drawing.Point(12, 12)
        Me.treVMs.Name = "treVMs"
        Me.treVMs.Size = New System.Drawing.Size(184, 337)
        Me.treVMs.TabIndex = 8
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(214, 147)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(277, 202)
        Me.lblDescription.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(286, 126)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(161, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Use VirtualCenter Assigned MAC"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdDynamicMAC
        '
        Me.cmdDynamicMAC.Enabled = False
        Me.cmdDynamicMAC.Location = New System.Drawing.Point(453, 121)
        Me.cmdDynamicMAC.Name = "cmdDynamicMAC"
        Me.cmdDynamicMAC.Size = New System.Drawing.Size(38, 23)
        Me.cmdDynamicMAC.TabIndex = 11
        Me.cmdDynamicMAC.Text = "Set"
        Me.cmdDynamicMAC.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(214, 349)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(276, 23)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cmdReload
        '
        Me.cmdReload.Location = New System.Drawing.Point(12, 355)
        Me.cmdReload.Name = "cmdReload"
        Me.cmdReload.Size = New System.Drawing.Size(61, 23)
        Me.cmdReload.TabIndex = 13
        Me.cmdReload.Text = "Reload"
        Me.cmdReload.UseVisualStyleBackColor = True
        '
        'cmdExpandAll
        '
        Me.cmdExpandAll.Location = New System.Drawing.Point(79, 355)
        Me.cmdExpandAll.Name = "cmdExpandAll"
        Me.cmdExpandAll.Size = New System.Drawing.Size(23, 23)
        Me.cmdExpandAll.TabIndex = 14
        Me.cmdExpandAll.Text = "+"
        Me.cmdExpandAll.UseVisualStyleBackColor = True
        '
        'cmdCollapseAll
        '
        Me.cmdCollapseAll.Location = New System.Drawing.Point(108, 355)
        Me.cmdCollapseAll.Name = "cmdCollapseAll"
        Me.cmdCollapseAll.Size = New System.Drawing.Size(23, 23)
        Me.cmdCollapseAll.TabIndex = 15
        Me.cmdCollapseAll.Text = "-"
        Me.cmdCollapseAll.UseVisualStyleBackColor = True
        '
        'cmdReport
        '
        Me.cmdReport.Location = New System.Drawing.Point(137, 355)
        Me.cmdReport.Name = "cmdReport"
        Me.cmdReport.Size = New System.Drawing.Size(59, 23)
        Me.cmdReport.TabIndex = 16
        Me.cmdReport.Text = "Report"
        Me.cmdReport.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 385)
        Me.Controls.Add(Me.cmdReport)
        Me.Controls.Add(Me.cmdCollapseAll)
        Me.Controls.Add(Me.cmdExpandAll)
        Me.Controls.Add(Me.cmdReload)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdDynamicMAC)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.treVMs)
        Me.Controls.Add(Me.cmdSetMAC)
        Me.Controls.Add(Me.txtNewMAC)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtCurMAC)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMACType)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "frmMain"
        Me.Text = "Virtual MAC Tool"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMACType As System.Windows.Forms.TextBox
    Friend WithEvents txtCurMAC As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNewMAC As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdSetMAC As System.Windows.Forms.Button
    Friend WithEvents treVMs As System.Windows.Forms.TreeView
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdDynamicMAC As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdReload As System.Windows.Forms.Button
    Friend WithEvents cmdExpandAll As System.Windows.Forms.Button
    Friend WithEvents cmdCollapseAll As System.Windows.Forms.Button
    Friend WithEvents cmdReport As System.Windows.Forms.Button

End Class
