<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tlpLeftRight = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.chkBinary = New System.Windows.Forms.CheckBox()
        Me.ucLoadedVehicle1 = New FordAsBuiltTool.ucLoadedVehicle()
        Me.ucLoadedVehicle2 = New FordAsBuiltTool.ucLoadedVehicle()
        Me.tlpLeftRight.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtStatus
        '
        Me.txtStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatus.Location = New System.Drawing.Point(12, 418)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(760, 131)
        Me.txtStatus.TabIndex = 1
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 402)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(40, 13)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "Status:"
        '
        'tlpLeftRight
        '
        Me.tlpLeftRight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpLeftRight.ColumnCount = 2
        Me.tlpLeftRight.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpLeftRight.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpLeftRight.Controls.Add(Me.pnlLeft, 0, 0)
        Me.tlpLeftRight.Controls.Add(Me.pnlRight, 1, 0)
        Me.tlpLeftRight.Location = New System.Drawing.Point(0, 0)
        Me.tlpLeftRight.Name = "tlpLeftRight"
        Me.tlpLeftRight.RowCount = 1
        Me.tlpLeftRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeftRight.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 399.0!))
        Me.tlpLeftRight.Size = New System.Drawing.Size(784, 399)
        Me.tlpLeftRight.TabIndex = 17
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.ucLoadedVehicle1)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(3, 3)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(386, 393)
        Me.pnlLeft.TabIndex = 0
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.ucLoadedVehicle2)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(395, 3)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(386, 393)
        Me.pnlRight.TabIndex = 1
        '
        'chkBinary
        '
        Me.chkBinary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkBinary.AutoSize = True
        Me.chkBinary.Location = New System.Drawing.Point(91, 403)
        Me.chkBinary.Name = "chkBinary"
        Me.chkBinary.Size = New System.Drawing.Size(85, 17)
        Me.chkBinary.TabIndex = 18
        Me.chkBinary.Text = "Show Binary"
        Me.chkBinary.UseVisualStyleBackColor = True
        '
        'ucLoadedVehicle1
        '
        Me.ucLoadedVehicle1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucLoadedVehicle1.Location = New System.Drawing.Point(0, 0)
        Me.ucLoadedVehicle1.Name = "ucLoadedVehicle1"
        Me.ucLoadedVehicle1.Size = New System.Drawing.Size(386, 393)
        Me.ucLoadedVehicle1.TabIndex = 0
        Me.ucLoadedVehicle1.Tag = "1"
        '
        'ucLoadedVehicle2
        '
        Me.ucLoadedVehicle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucLoadedVehicle2.Location = New System.Drawing.Point(0, 0)
        Me.ucLoadedVehicle2.Name = "ucLoadedVehicle2"
        Me.ucLoadedVehicle2.Size = New System.Drawing.Size(386, 393)
        Me.ucLoadedVehicle2.TabIndex = 1
        Me.ucLoadedVehicle2.Tag = "2"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.chkBinary)
        Me.Controls.Add(Me.tlpLeftRight)
        Me.Controls.Add(Me.lblStatus)
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "frmMain"
        Me.Text = "Ford As-Built Tool"
        Me.tlpLeftRight.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tlpLeftRight As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents ucLoadedVehicle1 As ucLoadedVehicle
    Friend WithEvents ucLoadedVehicle2 As ucLoadedVehicle
    Friend WithEvents chkBinary As System.Windows.Forms.CheckBox

End Class
