<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLoadedVehicle
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.cmbModules = New System.Windows.Forms.ComboBox()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.rtbNodeData = New System.Windows.Forms.RichTextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblLoadedFile = New System.Windows.Forms.Label()
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'cmbModules
        '
        Me.cmbModules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbModules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModules.FormattingEnabled = True
        Me.cmbModules.Location = New System.Drawing.Point(84, 4)
        Me.cmbModules.Name = "cmbModules"
        Me.cmbModules.Size = New System.Drawing.Size(292, 21)
        Me.cmbModules.TabIndex = 21
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(3, 3)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(75, 23)
        Me.btnLoad.TabIndex = 20
        Me.btnLoad.Text = "Load"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'dlgOpenFile
        '
        Me.dlgOpenFile.Filter = "AB Factory Files|*.ab|ABT FORScan Files|*.abt"
        '
        'rtbNodeData
        '
        Me.rtbNodeData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbNodeData.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbNodeData.Location = New System.Drawing.Point(3, 59)
        Me.rtbNodeData.Name = "rtbNodeData"
        Me.rtbNodeData.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbNodeData.Size = New System.Drawing.Size(373, 337)
        Me.rtbNodeData.TabIndex = 22
        Me.rtbNodeData.Text = ""
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(3, 31)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 23
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lblLoadedFile
        '
        Me.lblLoadedFile.AutoSize = True
        Me.lblLoadedFile.Location = New System.Drawing.Point(84, 36)
        Me.lblLoadedFile.Name = "lblLoadedFile"
        Me.lblLoadedFile.Size = New System.Drawing.Size(81, 13)
        Me.lblLoadedFile.TabIndex = 24
        Me.lblLoadedFile.Text = "Last loaded file:"
        '
        'dlgSaveFile
        '
        Me.dlgSaveFile.Filter = "ABT FORScan File|*.abt"
        '
        'ucLoadedVehicle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblLoadedFile)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.rtbNodeData)
        Me.Controls.Add(Me.cmbModules)
        Me.Controls.Add(Me.btnLoad)
        Me.Name = "ucLoadedVehicle"
        Me.Size = New System.Drawing.Size(379, 399)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbModules As System.Windows.Forms.ComboBox
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents rtbNodeData As System.Windows.Forms.RichTextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lblLoadedFile As System.Windows.Forms.Label
    Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
End Class
