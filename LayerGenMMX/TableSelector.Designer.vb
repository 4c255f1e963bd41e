<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableSelector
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.cblTables = New System.Windows.Forms.CheckedListBox
        Me.btnUnSelectAll = New EnhancedGlassButton.GlassButton
        Me.btnSelectAll = New EnhancedGlassButton.GlassButton
        Me.btnCancel = New EnhancedGlassButton.GlassButton
        Me.btnCreateLayers = New EnhancedGlassButton.GlassButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(173, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Select tables to generate layers for:"
        '
        'cblTables
        '
        Me.cblTables.CheckOnClick = True
        Me.cblTables.FormattingEnabled = True
        Me.cblTables.Location = New System.Drawing.Point(12, 25)
        Me.cblTables.Name = "cblTables"
        Me.cblTables.Size = New System.Drawing.Size(270, 319)
        Me.cblTables.Sorted = True
        Me.cblTables.TabIndex = 1
        '
        'btnUnSelectAll
        '
        Me.btnUnSelectAll.Location = New System.Drawing.Point(104, 362)
        Me.btnUnSelectAll.Name = "btnUnSelectAll"
        Me.btnUnSelectAll.Size = New System.Drawing.Size(86, 23)
        Me.btnUnSelectAll.TabIndex = 4
        Me.btnUnSelectAll.Text = "Unselect All"
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(12, 362)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(86, 23)
        Me.btnSelectAll.TabIndex = 3
        Me.btnSelectAll.Text = "Select All"
        '
        'btnCancel
        '
        Me.btnCancel.AnimateGlow = True
        Me.btnCancel.BackColor = System.Drawing.Color.DarkRed
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.Snow
        Me.btnCancel.Location = New System.Drawing.Point(196, 362)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnCreateLayers
        '
        Me.btnCreateLayers.Location = New System.Drawing.Point(12, 391)
        Me.btnCreateLayers.Name = "btnCreateLayers"
        Me.btnCreateLayers.Size = New System.Drawing.Size(270, 23)
        Me.btnCreateLayers.TabIndex = 6
        Me.btnCreateLayers.Text = "Create Layers For The Selected Tables!"
        '
        'TableSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(294, 424)
        Me.Controls.Add(Me.btnCreateLayers)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUnSelectAll)
        Me.Controls.Add(Me.btnSelectAll)
        Me.Controls.Add(Me.cblTables)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TableSelector"
        Me.ShowInTaskbar = False
        Me.Text = "Select Tables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cblTables As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSelectAll As EnhancedGlassButton.GlassButton
    Friend WithEvents btnUnSelectAll As EnhancedGlassButton.GlassButton
    Friend WithEvents btnCancel As EnhancedGlassButton.GlassButton
    Friend WithEvents btnCreateLayers As EnhancedGlassButton.GlassButton
End Class
