<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OverwriteBox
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
        Me.btnOverwrite = New EnhancedGlassButton.GlassButton
        Me.btnAppend = New EnhancedGlassButton.GlassButton
        Me.btnCancel = New EnhancedGlassButton.GlassButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(411, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnOverwrite
        '
        Me.btnOverwrite.Location = New System.Drawing.Point(15, 48)
        Me.btnOverwrite.Name = "btnOverwrite"
        Me.btnOverwrite.Size = New System.Drawing.Size(86, 23)
        Me.btnOverwrite.TabIndex = 3
        Me.btnOverwrite.Text = "Overwrite"
        '
        'btnAppend
        '
        Me.btnAppend.Location = New System.Drawing.Point(173, 48)
        Me.btnAppend.Name = "btnAppend"
        Me.btnAppend.Size = New System.Drawing.Size(86, 23)
        Me.btnAppend.TabIndex = 4
        Me.btnAppend.Text = "Append"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(337, 48)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'OverwriteBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 90)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAppend)
        Me.Controls.Add(Me.btnOverwrite)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OverwriteBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Already Exists!"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOverwrite As EnhancedGlassButton.GlassButton
    Friend WithEvents btnAppend As EnhancedGlassButton.GlassButton
    Friend WithEvents btnCancel As EnhancedGlassButton.GlassButton
End Class
