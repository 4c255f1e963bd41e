<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.fbdOutputSelect = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlLayergenOptions = New Owf.Controls.A1Panel()
        Me.gbExistingFiles = New System.Windows.Forms.GroupBox()
        Me.rbAskMe = New System.Windows.Forms.RadioButton()
        Me.rbAppend = New System.Windows.Forms.RadioButton()
        Me.rbOverwrite = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnBrowse = New EnhancedGlassButton.GlassButton()
        Me.txtOutputDirectory = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnQuit = New EnhancedGlassButton.GlassButton()
        Me.btnCreateLayers = New EnhancedGlassButton.GlassButton()
        Me.pnlDatabaseOptions = New Owf.Controls.A1Panel()
        Me.chkAutoInsert = New System.Windows.Forms.CheckBox()
        Me.pnlPluginControls = New System.Windows.Forms.Panel()
        Me.lblDatabaseTypeLabel = New System.Windows.Forms.Label()
        Me.cmbDatabaseType = New System.Windows.Forms.ComboBox()
        Me.lblDatabaseOptionsLabel = New System.Windows.Forms.Label()
        Me.lblSeperatorLabel2 = New System.Windows.Forms.Label()
        Me.pnlLanguageOptions = New Owf.Controls.A1Panel()
        Me.txtEraseField = New System.Windows.Forms.TextBox()
        Me.lblEraseFieldLabel = New System.Windows.Forms.Label()
        Me.chkFalseErase = New System.Windows.Forms.CheckBox()
        Me.chkEncryptTextFields = New System.Windows.Forms.CheckBox()
        Me.chkSupressComments = New System.Windows.Forms.CheckBox()
        Me.cmbDotNetVersion = New System.Windows.Forms.ComboBox()
        Me.lblVSVersionLabel = New System.Windows.Forms.Label()
        Me.lblLanguageLabel = New System.Windows.Forms.Label()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.lblLanguageOptionsLabel = New System.Windows.Forms.Label()
        Me.lblSeperatorLabel = New System.Windows.Forms.Label()
        Me.chkEncryptConnString = New System.Windows.Forms.CheckBox()
        Me.pnlLayergenOptions.SuspendLayout()
        Me.gbExistingFiles.SuspendLayout()
        Me.pnlDatabaseOptions.SuspendLayout()
        Me.pnlLanguageOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlLayergenOptions
        '
        Me.pnlLayergenOptions.BackColor = System.Drawing.Color.Transparent
        Me.pnlLayergenOptions.BorderColor = System.Drawing.Color.Gray
        Me.pnlLayergenOptions.Controls.Add(Me.chkEncryptConnString)
        Me.pnlLayergenOptions.Controls.Add(Me.gbExistingFiles)
        Me.pnlLayergenOptions.Controls.Add(Me.btnBrowse)
        Me.pnlLayergenOptions.Controls.Add(Me.txtOutputDirectory)
        Me.pnlLayergenOptions.Controls.Add(Me.Label1)
        Me.pnlLayergenOptions.Controls.Add(Me.Label3)
        Me.pnlLayergenOptions.Controls.Add(Me.Label4)
        Me.pnlLayergenOptions.GradientEndColor = System.Drawing.Color.DodgerBlue
        Me.pnlLayergenOptions.GradientStartColor = System.Drawing.Color.PowderBlue
        Me.pnlLayergenOptions.Image = Nothing
        Me.pnlLayergenOptions.ImageLocation = New System.Drawing.Point(4, 4)
        Me.pnlLayergenOptions.Location = New System.Drawing.Point(342, 142)
        Me.pnlLayergenOptions.Name = "pnlLayergenOptions"
        Me.pnlLayergenOptions.RoundCornerRadius = 40
        Me.pnlLayergenOptions.ShadowOffSet = 10
        Me.pnlLayergenOptions.Size = New System.Drawing.Size(312, 203)
        Me.pnlLayergenOptions.TabIndex = 8
        '
        'gbExistingFiles
        '
        Me.gbExistingFiles.Controls.Add(Me.rbAskMe)
        Me.gbExistingFiles.Controls.Add(Me.rbAppend)
        Me.gbExistingFiles.Controls.Add(Me.rbOverwrite)
        Me.gbExistingFiles.Controls.Add(Me.Label2)
        Me.gbExistingFiles.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbExistingFiles.ForeColor = System.Drawing.Color.White
        Me.gbExistingFiles.Location = New System.Drawing.Point(7, 81)
        Me.gbExistingFiles.Name = "gbExistingFiles"
        Me.gbExistingFiles.Size = New System.Drawing.Size(276, 67)
        Me.gbExistingFiles.TabIndex = 7
        Me.gbExistingFiles.TabStop = False
        Me.gbExistingFiles.Text = "Existing Files"
        '
        'rbAskMe
        '
        Me.rbAskMe.AutoSize = True
        Me.rbAskMe.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAskMe.ForeColor = System.Drawing.Color.White
        Me.rbAskMe.Location = New System.Drawing.Point(162, 43)
        Me.rbAskMe.Name = "rbAskMe"
        Me.rbAskMe.Size = New System.Drawing.Size(66, 17)
        Me.rbAskMe.TabIndex = 8
        Me.rbAskMe.Text = "Ask Me"
        Me.rbAskMe.UseVisualStyleBackColor = True
        '
        'rbAppend
        '
        Me.rbAppend.AutoSize = True
        Me.rbAppend.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAppend.ForeColor = System.Drawing.Color.White
        Me.rbAppend.Location = New System.Drawing.Point(88, 42)
        Me.rbAppend.Name = "rbAppend"
        Me.rbAppend.Size = New System.Drawing.Size(68, 17)
        Me.rbAppend.TabIndex = 7
        Me.rbAppend.Text = "Append"
        Me.rbAppend.UseVisualStyleBackColor = True
        '
        'rbOverwrite
        '
        Me.rbOverwrite.AutoSize = True
        Me.rbOverwrite.Checked = True
        Me.rbOverwrite.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbOverwrite.ForeColor = System.Drawing.Color.White
        Me.rbOverwrite.Location = New System.Drawing.Point(5, 42)
        Me.rbOverwrite.Name = "rbOverwrite"
        Me.rbOverwrite.Size = New System.Drawing.Size(81, 17)
        Me.rbOverwrite.TabIndex = 6
        Me.rbOverwrite.TabStop = True
        Me.rbOverwrite.Text = "Overwrite"
        Me.rbOverwrite.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(6, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(252, 26)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "How do you want Layergen to handle existing files?"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(269, 54)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(24, 23)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.ToolTipText = "Browse"
        '
        'txtOutputDirectory
        '
        Me.txtOutputDirectory.Location = New System.Drawing.Point(118, 55)
        Me.txtOutputDirectory.Name = "txtOutputDirectory"
        Me.txtOutputDirectory.Size = New System.Drawing.Size(147, 20)
        Me.txtOutputDirectory.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(4, 57)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 14)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Output Directory:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Comic Sans MS", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 38)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "LayerGen Options"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Location = New System.Drawing.Point(5, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(293, 2)
        Me.Label4.TabIndex = 1
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(332, 500)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(86, 23)
        Me.btnQuit.TabIndex = 3
        Me.btnQuit.Text = "Quit"
        '
        'btnCreateLayers
        '
        Me.btnCreateLayers.Location = New System.Drawing.Point(236, 500)
        Me.btnCreateLayers.Name = "btnCreateLayers"
        Me.btnCreateLayers.Size = New System.Drawing.Size(86, 23)
        Me.btnCreateLayers.TabIndex = 2
        Me.btnCreateLayers.Text = "Create Layers!"
        '
        'pnlDatabaseOptions
        '
        Me.pnlDatabaseOptions.BackColor = System.Drawing.Color.Transparent
        Me.pnlDatabaseOptions.BorderColor = System.Drawing.Color.Gray
        Me.pnlDatabaseOptions.Controls.Add(Me.chkAutoInsert)
        Me.pnlDatabaseOptions.Controls.Add(Me.pnlPluginControls)
        Me.pnlDatabaseOptions.Controls.Add(Me.lblDatabaseTypeLabel)
        Me.pnlDatabaseOptions.Controls.Add(Me.cmbDatabaseType)
        Me.pnlDatabaseOptions.Controls.Add(Me.lblDatabaseOptionsLabel)
        Me.pnlDatabaseOptions.Controls.Add(Me.lblSeperatorLabel2)
        Me.pnlDatabaseOptions.GradientEndColor = System.Drawing.Color.DodgerBlue
        Me.pnlDatabaseOptions.GradientStartColor = System.Drawing.Color.PowderBlue
        Me.pnlDatabaseOptions.Image = Nothing
        Me.pnlDatabaseOptions.ImageLocation = New System.Drawing.Point(4, 4)
        Me.pnlDatabaseOptions.Location = New System.Drawing.Point(6, 213)
        Me.pnlDatabaseOptions.Name = "pnlDatabaseOptions"
        Me.pnlDatabaseOptions.RoundCornerRadius = 40
        Me.pnlDatabaseOptions.ShadowOffSet = 10
        Me.pnlDatabaseOptions.Size = New System.Drawing.Size(324, 270)
        Me.pnlDatabaseOptions.TabIndex = 1
        '
        'chkAutoInsert
        '
        Me.chkAutoInsert.AutoSize = True
        Me.chkAutoInsert.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoInsert.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.chkAutoInsert.FlatAppearance.CheckedBackColor = System.Drawing.Color.Green
        Me.chkAutoInsert.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.chkAutoInsert.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.chkAutoInsert.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoInsert.ForeColor = System.Drawing.Color.White
        Me.chkAutoInsert.Location = New System.Drawing.Point(15, 85)
        Me.chkAutoInsert.Name = "chkAutoInsert"
        Me.chkAutoInsert.Size = New System.Drawing.Size(200, 17)
        Me.chkAutoInsert.TabIndex = 9
        Me.chkAutoInsert.Text = "Auto Insert Stored Procedures"
        Me.chkAutoInsert.UseVisualStyleBackColor = False
        '
        'pnlPluginControls
        '
        Me.pnlPluginControls.Location = New System.Drawing.Point(12, 111)
        Me.pnlPluginControls.Name = "pnlPluginControls"
        Me.pnlPluginControls.Size = New System.Drawing.Size(287, 132)
        Me.pnlPluginControls.TabIndex = 8
        '
        'lblDatabaseTypeLabel
        '
        Me.lblDatabaseTypeLabel.AutoSize = True
        Me.lblDatabaseTypeLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseTypeLabel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseTypeLabel.ForeColor = System.Drawing.Color.White
        Me.lblDatabaseTypeLabel.Location = New System.Drawing.Point(12, 60)
        Me.lblDatabaseTypeLabel.Name = "lblDatabaseTypeLabel"
        Me.lblDatabaseTypeLabel.Size = New System.Drawing.Size(107, 14)
        Me.lblDatabaseTypeLabel.TabIndex = 3
        Me.lblDatabaseTypeLabel.Text = "Database Type:"
        '
        'cmbDatabaseType
        '
        Me.cmbDatabaseType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDatabaseType.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbDatabaseType.FormattingEnabled = True
        Me.cmbDatabaseType.Location = New System.Drawing.Point(125, 58)
        Me.cmbDatabaseType.Name = "cmbDatabaseType"
        Me.cmbDatabaseType.Size = New System.Drawing.Size(121, 21)
        Me.cmbDatabaseType.TabIndex = 2
        '
        'lblDatabaseOptionsLabel
        '
        Me.lblDatabaseOptionsLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabaseOptionsLabel.Font = New System.Drawing.Font("Comic Sans MS", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseOptionsLabel.Location = New System.Drawing.Point(0, 0)
        Me.lblDatabaseOptionsLabel.Name = "lblDatabaseOptionsLabel"
        Me.lblDatabaseOptionsLabel.Size = New System.Drawing.Size(318, 38)
        Me.lblDatabaseOptionsLabel.TabIndex = 0
        Me.lblDatabaseOptionsLabel.Text = "Database Options"
        Me.lblDatabaseOptionsLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblSeperatorLabel2
        '
        Me.lblSeperatorLabel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeperatorLabel2.Location = New System.Drawing.Point(5, 42)
        Me.lblSeperatorLabel2.Name = "lblSeperatorLabel2"
        Me.lblSeperatorLabel2.Size = New System.Drawing.Size(305, 2)
        Me.lblSeperatorLabel2.TabIndex = 1
        '
        'pnlLanguageOptions
        '
        Me.pnlLanguageOptions.BackColor = System.Drawing.Color.Transparent
        Me.pnlLanguageOptions.BorderColor = System.Drawing.Color.Gray
        Me.pnlLanguageOptions.Controls.Add(Me.txtEraseField)
        Me.pnlLanguageOptions.Controls.Add(Me.lblEraseFieldLabel)
        Me.pnlLanguageOptions.Controls.Add(Me.chkFalseErase)
        Me.pnlLanguageOptions.Controls.Add(Me.chkEncryptTextFields)
        Me.pnlLanguageOptions.Controls.Add(Me.chkSupressComments)
        Me.pnlLanguageOptions.Controls.Add(Me.cmbDotNetVersion)
        Me.pnlLanguageOptions.Controls.Add(Me.lblVSVersionLabel)
        Me.pnlLanguageOptions.Controls.Add(Me.lblLanguageLabel)
        Me.pnlLanguageOptions.Controls.Add(Me.cmbLanguage)
        Me.pnlLanguageOptions.Controls.Add(Me.lblLanguageOptionsLabel)
        Me.pnlLanguageOptions.Controls.Add(Me.lblSeperatorLabel)
        Me.pnlLanguageOptions.GradientEndColor = System.Drawing.Color.DodgerBlue
        Me.pnlLanguageOptions.GradientStartColor = System.Drawing.Color.PowderBlue
        Me.pnlLanguageOptions.Image = Nothing
        Me.pnlLanguageOptions.ImageLocation = New System.Drawing.Point(4, 4)
        Me.pnlLanguageOptions.Location = New System.Drawing.Point(12, 12)
        Me.pnlLanguageOptions.Name = "pnlLanguageOptions"
        Me.pnlLanguageOptions.RoundCornerRadius = 40
        Me.pnlLanguageOptions.ShadowOffSet = 10
        Me.pnlLanguageOptions.Size = New System.Drawing.Size(324, 195)
        Me.pnlLanguageOptions.TabIndex = 0
        '
        'txtEraseField
        '
        Me.txtEraseField.Location = New System.Drawing.Point(195, 148)
        Me.txtEraseField.Name = "txtEraseField"
        Me.txtEraseField.Size = New System.Drawing.Size(100, 20)
        Me.txtEraseField.TabIndex = 10
        '
        'lblEraseFieldLabel
        '
        Me.lblEraseFieldLabel.AutoSize = True
        Me.lblEraseFieldLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblEraseFieldLabel.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.lblEraseFieldLabel.ForeColor = System.Drawing.Color.White
        Me.lblEraseFieldLabel.Location = New System.Drawing.Point(125, 152)
        Me.lblEraseFieldLabel.Name = "lblEraseFieldLabel"
        Me.lblEraseFieldLabel.Size = New System.Drawing.Size(74, 13)
        Me.lblEraseFieldLabel.TabIndex = 9
        Me.lblEraseFieldLabel.Text = "Erase Field:"
        '
        'chkFalseErase
        '
        Me.chkFalseErase.AutoSize = True
        Me.chkFalseErase.BackColor = System.Drawing.Color.Transparent
        Me.chkFalseErase.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.chkFalseErase.FlatAppearance.CheckedBackColor = System.Drawing.Color.Green
        Me.chkFalseErase.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.chkFalseErase.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.chkFalseErase.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFalseErase.ForeColor = System.Drawing.Color.White
        Me.chkFalseErase.Location = New System.Drawing.Point(13, 149)
        Me.chkFalseErase.Name = "chkFalseErase"
        Me.chkFalseErase.Size = New System.Drawing.Size(91, 17)
        Me.chkFalseErase.TabIndex = 8
        Me.chkFalseErase.Text = "False Erase"
        Me.chkFalseErase.UseVisualStyleBackColor = False
        '
        'chkEncryptTextFields
        '
        Me.chkEncryptTextFields.AutoSize = True
        Me.chkEncryptTextFields.BackColor = System.Drawing.Color.Transparent
        Me.chkEncryptTextFields.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.chkEncryptTextFields.FlatAppearance.CheckedBackColor = System.Drawing.Color.Green
        Me.chkEncryptTextFields.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.chkEncryptTextFields.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.chkEncryptTextFields.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEncryptTextFields.ForeColor = System.Drawing.Color.White
        Me.chkEncryptTextFields.Location = New System.Drawing.Point(13, 130)
        Me.chkEncryptTextFields.Name = "chkEncryptTextFields"
        Me.chkEncryptTextFields.Size = New System.Drawing.Size(134, 17)
        Me.chkEncryptTextFields.TabIndex = 7
        Me.chkEncryptTextFields.Text = "Encrypt Text Fields"
        Me.chkEncryptTextFields.UseVisualStyleBackColor = False
        '
        'chkSupressComments
        '
        Me.chkSupressComments.AutoSize = True
        Me.chkSupressComments.BackColor = System.Drawing.Color.Transparent
        Me.chkSupressComments.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.chkSupressComments.FlatAppearance.CheckedBackColor = System.Drawing.Color.Green
        Me.chkSupressComments.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.chkSupressComments.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.chkSupressComments.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSupressComments.ForeColor = System.Drawing.Color.White
        Me.chkSupressComments.Location = New System.Drawing.Point(13, 111)
        Me.chkSupressComments.Name = "chkSupressComments"
        Me.chkSupressComments.Size = New System.Drawing.Size(156, 17)
        Me.chkSupressComments.TabIndex = 6
        Me.chkSupressComments.Text = "Supress All Comments"
        Me.chkSupressComments.UseVisualStyleBackColor = False
        '
        'cmbDotNetVersion
        '
        Me.cmbDotNetVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDotNetVersion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbDotNetVersion.FormattingEnabled = True
        Me.cmbDotNetVersion.Items.AddRange(New Object() {".NET 1.1", ".NET 2.0", ".NET 3.0", ".NET 3.5", ".NET 3.5 SP1", ".NET 4.0"})
        Me.cmbDotNetVersion.Location = New System.Drawing.Point(107, 84)
        Me.cmbDotNetVersion.Name = "cmbDotNetVersion"
        Me.cmbDotNetVersion.Size = New System.Drawing.Size(121, 21)
        Me.cmbDotNetVersion.TabIndex = 5
        '
        'lblVSVersionLabel
        '
        Me.lblVSVersionLabel.AutoSize = True
        Me.lblVSVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblVSVersionLabel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVSVersionLabel.ForeColor = System.Drawing.Color.White
        Me.lblVSVersionLabel.Location = New System.Drawing.Point(10, 84)
        Me.lblVSVersionLabel.Name = "lblVSVersionLabel"
        Me.lblVSVersionLabel.Size = New System.Drawing.Size(91, 14)
        Me.lblVSVersionLabel.TabIndex = 4
        Me.lblVSVersionLabel.Text = ".NET Version:"
        '
        'lblLanguageLabel
        '
        Me.lblLanguageLabel.AutoSize = True
        Me.lblLanguageLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblLanguageLabel.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLanguageLabel.ForeColor = System.Drawing.Color.White
        Me.lblLanguageLabel.Location = New System.Drawing.Point(34, 62)
        Me.lblLanguageLabel.Name = "lblLanguageLabel"
        Me.lblLanguageLabel.Size = New System.Drawing.Size(67, 14)
        Me.lblLanguageLabel.TabIndex = 3
        Me.lblLanguageLabel.Text = "Lanauge:"
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.Items.AddRange(New Object() {"VB.NET", "C#"})
        Me.cmbLanguage.Location = New System.Drawing.Point(107, 60)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(121, 21)
        Me.cmbLanguage.TabIndex = 2
        '
        'lblLanguageOptionsLabel
        '
        Me.lblLanguageOptionsLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblLanguageOptionsLabel.Font = New System.Drawing.Font("Comic Sans MS", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLanguageOptionsLabel.Location = New System.Drawing.Point(0, 0)
        Me.lblLanguageOptionsLabel.Name = "lblLanguageOptionsLabel"
        Me.lblLanguageOptionsLabel.Size = New System.Drawing.Size(318, 38)
        Me.lblLanguageOptionsLabel.TabIndex = 0
        Me.lblLanguageOptionsLabel.Text = "Language Options"
        Me.lblLanguageOptionsLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblSeperatorLabel
        '
        Me.lblSeperatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeperatorLabel.Location = New System.Drawing.Point(5, 42)
        Me.lblSeperatorLabel.Name = "lblSeperatorLabel"
        Me.lblSeperatorLabel.Size = New System.Drawing.Size(305, 2)
        Me.lblSeperatorLabel.TabIndex = 1
        '
        'chkEncryptConnString
        '
        Me.chkEncryptConnString.AutoSize = True
        Me.chkEncryptConnString.BackColor = System.Drawing.Color.Transparent
        Me.chkEncryptConnString.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.chkEncryptConnString.FlatAppearance.CheckedBackColor = System.Drawing.Color.Green
        Me.chkEncryptConnString.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.chkEncryptConnString.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.chkEncryptConnString.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEncryptConnString.ForeColor = System.Drawing.Color.White
        Me.chkEncryptConnString.Location = New System.Drawing.Point(67, 157)
        Me.chkEncryptConnString.Name = "chkEncryptConnString"
        Me.chkEncryptConnString.Size = New System.Drawing.Size(175, 17)
        Me.chkEncryptConnString.TabIndex = 8
        Me.chkEncryptConnString.Text = "Encrypt Connection String"
        Me.chkEncryptConnString.UseVisualStyleBackColor = False
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(663, 529)
        Me.Controls.Add(Me.pnlLayergenOptions)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.btnCreateLayers)
        Me.Controls.Add(Me.pnlDatabaseOptions)
        Me.Controls.Add(Me.pnlLanguageOptions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.Text = "LayerGen MMX"
        Me.pnlLayergenOptions.ResumeLayout(False)
        Me.pnlLayergenOptions.PerformLayout()
        Me.gbExistingFiles.ResumeLayout(False)
        Me.gbExistingFiles.PerformLayout()
        Me.pnlDatabaseOptions.ResumeLayout(False)
        Me.pnlDatabaseOptions.PerformLayout()
        Me.pnlLanguageOptions.ResumeLayout(False)
        Me.pnlLanguageOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlLanguageOptions As Owf.Controls.A1Panel
    Friend WithEvents lblLanguageOptionsLabel As System.Windows.Forms.Label
    Friend WithEvents lblSeperatorLabel As System.Windows.Forms.Label
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguageLabel As System.Windows.Forms.Label
    Friend WithEvents cmbDotNetVersion As System.Windows.Forms.ComboBox
    Friend WithEvents lblVSVersionLabel As System.Windows.Forms.Label
    Friend WithEvents chkSupressComments As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDatabaseOptions As Owf.Controls.A1Panel
    Friend WithEvents lblDatabaseTypeLabel As System.Windows.Forms.Label
    Friend WithEvents cmbDatabaseType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDatabaseOptionsLabel As System.Windows.Forms.Label
    Friend WithEvents lblSeperatorLabel2 As System.Windows.Forms.Label
    Friend WithEvents pnlPluginControls As System.Windows.Forms.Panel
    Friend WithEvents btnCreateLayers As EnhancedGlassButton.GlassButton
    Friend WithEvents btnQuit As EnhancedGlassButton.GlassButton
    Friend WithEvents pnlLayergenOptions As Owf.Controls.A1Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents fbdOutputSelect As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnBrowse As EnhancedGlassButton.GlassButton
    Friend WithEvents txtOutputDirectory As System.Windows.Forms.TextBox
    Friend WithEvents gbExistingFiles As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents rbAppend As System.Windows.Forms.RadioButton
    Friend WithEvents rbAskMe As System.Windows.Forms.RadioButton
    Friend WithEvents chkEncryptTextFields As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoInsert As System.Windows.Forms.CheckBox
    Friend WithEvents chkFalseErase As System.Windows.Forms.CheckBox
    Friend WithEvents txtEraseField As System.Windows.Forms.TextBox
    Friend WithEvents lblEraseFieldLabel As System.Windows.Forms.Label
    Friend WithEvents chkEncryptConnString As System.Windows.Forms.CheckBox

End Class
