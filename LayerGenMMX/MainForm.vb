' Provides a Windows Forms front end that finds database plugins in a Plugins folder, lets the
' user pick one, and has it write data-layer, business-layer and stored-procedure source files for
' the tables the user selects. On load, the form creates every qualifying plugin and gives each
' one the shared options panel to initialize. It also fills the database list from the plugins'
' friendly names and restores saved options from the current user's registry hive. The create
' button finds the chosen plugin by friendly name, passes it the form's options and target .NET
' version, shows a table selector, and then calls the plugin's writer methods in a fixed order for
' each table, opening and closing one StreamWriter per output file. Files shared by all tables are
' written once per pass, while Procedures.SQL collects every table's procedures. Options are
' written back to the registry on close or quit.
Imports Owf.Controls
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports EnhancedGlassButton
Imports Microsoft.Win32

Public Class MainForm

#Region "  Private Classes  "

    ''' <summary>
    ''' Bundles one plugin object as seen through its three interfaces. LoadPlugins stores the same
    ''' instance in SQLPlugin and in whichever of VBPlugin and CSPlugin it implements, so values set
    ''' through one interface reach the object the others call. The Supports flags record which
    ''' language interfaces were found, and btnCreateLayers_Click checks them before it uses
    ''' VBPlugin or CSPlugin.
    ''' </summary>
    Private Class SQLPluginObject 
        ''' <summary>
        ''' Database side of the plugin: the friendly name, table list, options panel, target
        ''' version and stored-procedure output all go through this reference.
        ''' </summary>
        Private m_SQLPlugin As LGInterfaces.ILGSQLPlugin
        Private m_VBPlugin As LGInterfaces.ILGVBPlugin
        Private m_CSPlugin As LGInterfaces.ILGCSPlugin
        ''' <summary>
        ''' True only when VBPlugin was assigned; the language check before generation relies on
        ''' this flag rather than testing VBPlugin for Nothing.
        ''' </summary>
        Private m_SupportsVB As Boolean
        Private m_SupportsCS As Boolean

        Public Property SQLPlugin As LGInterfaces.ILGSQLPlugin
            Get
                Return Me.m_SQLPlugin
            End Get

            Set(value As LGInterfaces.ILGSQLPlugin)
                Me.m_SQLPlugin = value
            End Set
        End Property

        Public Property VBPlugin As LGInterfaces.ILGVBPlugin
            Get
                Return Me.m_VBPlugin
            End Get

            Set(value As LGInterfaces.ILGVBPlugin)
                Me.m_VBPlugin = value
            End Set
        End Property

        Public Property CSPlugin As LGInterfaces.ILGCSPlugin
            Get
                Return Me.m_CSPlugin
            End Get

            Set(value As LGInterfaces.ILGCSPlugin)
                Me.m_CSPlugin = value
            End Set
        End Property

        Public Property SupportsVB As Boolean
            Get
                Return Me.m_SupportsVB
            End Get

            Set(value As Boolean)
                Me.m_SupportsVB = value
            End Set
        End Property

        Public Property SupportsCS As Boolean
            Get
                Return Me.m_SupportsCS
            End Get

            Set(value As Boolean)
                Me.m_SupportsCS = value
            End Set
        End Property

        ''' <summary>
        ''' Starts with no plugin and no language support; LoadPlugins fills in every member before
        ''' the object is added to the collection.
        ''' </summary>
        Public Sub New()
            Me.m_SQLPlugin = Nothing
            Me.m_VBPlugin = Nothing
            Me.m_CSPlugin = Nothing
            Me.m_SupportsCS = False
            Me.m_SupportsVB = False
        End Sub
    
    End Class

#End Region

#Region "  Private Members   "

    ''' <summary>
    ''' Every loaded plugin wrapper, in the order LoadPlugins found them. It is created in
    ''' MainForm_Load before LoadPlugins runs, because LoadPlugins only adds to it. Lookups by
    ''' friendly name walk it front to back and take the first match, so two plugins with the same
    ''' FriendlyName resolve to the earlier one.
    ''' </summary>
    Private m_SQLPluginObjects As Collection
    ''' <summary>
    ''' Created anew in btnCreateLayers_Click for each pass; in the VB.NET path it shows a caption
    ''' per writer step and a bar whose maximum is 17 steps per selected table.
    ''' </summary>
    Private ProgressWindow As PleaseWait

#End Region

#Region " Main Form Events "
    
    'Close event for saving registry options
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Saving on FormClosing covers every way the window closes, including the title bar
        ' button, not only the Quit button.
        Me.SaveRegistryData()
    End Sub

    'Load event for loading from registry
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s As String

        'Initialization code and load of registry settings
        Me.m_SQLPluginObjects = New Collection()

        ' These styles make the form repaint completely on every resize and paint through an
        ' off-screen buffer, so the full-width gradient drawn in MainForm_Paint is redrawn to the
        ' new width without flicker; without ResizeRedraw only the newly exposed strip would
        ' repaint and the gradient would show seams.
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)

        'Call the plugin loading code here
        Me.LoadPlugins()

        'Call any initialize plugin code
        For Each psp As SQLPluginObject In Me.m_SQLPluginObjects
            ' Each plugin receives the shared options panel before LGInitialize so it can build
            ' its controls there.
            psp.SQLPlugin.OptionsControl = Me.pnlPluginControls
            psp.SQLPlugin.LGInitialize()
            ' The panel is cleared after each plugin initializes, so it starts empty for the next
            ' one and is empty again once loading ends.
            pnlPluginControls.Controls.Clear()
        Next

        'Add to database plugin collection as well
        For Each psp As SQLPluginObject In Me.m_SQLPluginObjects
            ' The list holds friendly names only; later code maps a selection back to a plugin by
            ' comparing these strings, so the names act as the keys.
            cmbDatabaseType.Items.Add(psp.SQLPlugin.FriendlyName)
        Next

        'Write current info to registry
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "Language", CStr(cmbLanguage.SelectedItem))

        'Get our language choice
        s = ""
        ' Each option is read in its own Try, so a missing or unconvertible value falls back to
        ' the default shown in its Catch without stopping the remaining reads.
        Try
            cmbLanguage.SelectedItem = RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "Language", s)
        Catch ex As Exception
            cmbLanguage.SelectedItem = "C#"
        End Try

        'Get our .NET choice
        Try
            cmbDotNetVersion.SelectedItem = RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "dotNetVersion", s)
        Catch ex As Exception
            cmbDotNetVersion.SelectedItem = ".NET 2.0"
        End Try

        'Get our output path
        Try
            Me.txtOutputDirectory.Text = RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "OutputDirectory", s)
        Catch ex As Exception
            Me.txtOutputDirectory.Text = ""
        End Try

        'Get our supress comments option
        Try
            ' Boolean options are stored as the text CStr produces for a Boolean, for example
            ' True, and CBool turns that text back; a value CBool cannot convert throws, and the
            ' Catch leaves the box unchecked.
            Me.chkSupressComments.Checked = CBool(RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "SupressComments", s))
        Catch ex As Exception
            Me.chkSupressComments.Checked = False
        End Try

        'Get our encrypt text fields option
        Try
            Me.chkEncryptTextFields.Checked = CBool(RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EncryptTextFields", s))
        Catch ex As Exception
            Me.chkEncryptTextFields.Checked = False
        End Try

        'Get our Auto.Insert option
        Try
            Me.chkAutoInsert.Checked = CBool(RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "AutoInsertProcedures", s))
        Catch ex As Exception
            chkAutoInsert.Checked = False
        End Try

        'Get our False Erase option
        Try
            Me.chkFalseErase.Checked = CBool(RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "FalseErase", s))
        Catch ex As Exception
            Me.chkFalseErase.Checked = False
        End Try

        'Get our EraseField option
        Try
            Me.txtEraseField.Text = RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EraseField", s)
        Catch ex As Exception
            Me.txtEraseField.Text = ""
        End Try

        'Get our Encrypted Connection String option
        Try
            Me.chkEncryptConnString.Checked = CBool(RegValue(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EncryptConnString", s))
        Catch ex As Exception
            Me.chkEncryptConnString.Checked = False
        End Try

        ' Visibility is set here directly because CheckedChanged fires only when Checked actually
        ' changes; a stored False on a box that was already unchecked would never reach
        ' chkFalseErase_CheckedChanged.
        If Me.chkFalseErase.Checked = False Then
            Me.lblEraseFieldLabel.Visible = False
            Me.txtEraseField.Visible = False
        Else
            Me.lblEraseFieldLabel.Visible = True
            Me.txtEraseField.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Fills the client area with a horizontal gradient from white at the left edge to wheat at the
    ''' right.
    ''' </summary>
    Private Sub MainForm_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As Graphics = e.Graphics
        Dim lgb As LinearGradientBrush

        ' The gradient runs from x 0 to the form's outer Width, which includes the borders and is
        ' wider than the client area, so the pure wheat end lands just past the right client edge.
        lgb = New LinearGradientBrush(New Point(0, 0), New Point(Me.Width, 0), Color.White, Color.Wheat)

        g.FillRectangle(lgb, Me.ClientRectangle)
        ' The brush wraps a GDI+ resource, so it is released on every paint instead of waiting for
        ' finalization.
        lgb.Dispose()
    End Sub

#End Region

#Region " Private Methods "

    'Load the SQL plugins
    Private Sub LoadPlugins()
        Dim di As DirectoryInfo
        Dim fi() As FileInfo
        Dim a As Assembly
        Dim t As Type
        Dim p As SQLPluginObject
        Dim o As Object

        'Get the plugins directory
        di = New DirectoryInfo(".\Plugins")
        ' The relative folder resolves against the process's current directory, not the
        ' executable's location. If the folder is missing, GetFiles throws, fi becomes Nothing and
        ' no plugins load, which leaves the database list empty.
        Try
            fi = di.GetFiles("*.dll")
        Catch ex As Exception
            fi = Nothing
        End Try

        'Check for null
        If fi Is Nothing = False Then
            'Enumerate and load
            If fi.Length > 0 Then
                ' For each DLL, the plugin class is looked up under three name patterns and tested
                ' against the three plugin interfaces. It is wrapped only if it supports SQL plus
                ' at least one output language.
                For Each f As FileInfo In fi
                    Dim bImplementsSQL, bImplementsVB, bImplementsCS As Boolean
                    'See if it implements ILGSQLPlugin 
                    ' A DLL that is not a .NET assembly, such as a native library, is skipped.
                    Try
                        a = Assembly.LoadFrom(f.FullName)
                    Catch ex As BadImageFormatException
                        Continue For
                    End Try
                    ' Worked example: for an assembly named MyPlugin, the lookups try
                    ' MyPlugin.MyPlugin, then MyPlugin, then MyPlugin.SQLServerPlugin, and stop at
                    ' the first that exists. Matching is by full type name, so a plugin class in
                    ' any other namespace is not found.
                    t = a.GetType(a.GetName.Name & "." & a.GetName.Name) 'Try Namespace.ClassName (in case the class is in its own namespace as recommended by MS)
                    If t Is Nothing Then
                        t = a.GetType(a.GetName.Name) 'Look for class with same name as assembly not being in namespace
                    End If
                    If t Is Nothing Then
                        t = a.GetType(a.GetName.Name & ".SQLServerPlugin")
                    End If
                    ' If no candidate type was found, t is Nothing and IsAssignableFrom returns
                    ' False for all three checks, so the assembly is passed over without an error.
                    bImplementsSQL = GetType(LGInterfaces.ILGSQLPlugin).IsAssignableFrom(t)
                    bImplementsCS = GetType(LGInterfaces.ILGCSPlugin).IsAssignableFrom(t)
                    bImplementsVB = GetType(LGInterfaces.ILGVBPlugin).IsAssignableFrom(t)
                    If bImplementsSQL = True Then
                        ' A plugin that can produce stored procedures but neither VB.NET nor C#
                        ' code cannot generate layers, so it is not added.
                        If bImplementsVB = False And bImplementsCS = False Then
                            Continue For
                        End If
                        p = New SQLPluginObject()
                        ' One instance is created through the type's public parameterless
                        ' constructor, and that same object is cast to each supported interface.
                        ' As a result, the target version set through SQLPlugin and the options
                        ' set through the language interface land on one object.
                        o = Activator.CreateInstance(t)
                        p.SQLPlugin = CType(o, LGInterfaces.ILGSQLPlugin)
                        If bImplementsVB = True Then
                            p.VBPlugin = CType(o, LGInterfaces.ILGVBPlugin)
                            p.SupportsVB = True
                        Else
                            p.SupportsVB = False
                        End If
                        If bImplementsCS = True Then
                            p.CSPlugin = CType(o, LGInterfaces.ILGCSPlugin)
                            p.SupportsCS = True
                        Else
                            p.SupportsCS = False
                        End If
                        ' Collection.Add appends, so plugins keep the order of the file listing.
                        Me.m_SQLPluginObjects.Add(p)
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub cmbDatabaseType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDatabaseType.SelectedIndexChanged
        ' The panel is emptied before the newly selected plugin's PluginSelected runs, so only
        ' controls that plugin adds remain. If no friendly name matches, the panel stays empty.
        Me.pnlPluginControls.Controls.Clear()

        For Each psp As SQLPluginObject In Me.m_SQLPluginObjects
            If psp.SQLPlugin.FriendlyName = CStr(Me.cmbDatabaseType.SelectedItem) Then
                psp.SQLPlugin.PluginSelected()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs one generation pass. It validates the selection, finds the plugin, prepares the output
    ''' folder and target version, and lets the user pick tables. It then writes files table by
    ''' table in the chosen language. A Cancel from any file prompt ends the pass at that point, and
    ''' files already written stay on disk.
    ''' </summary>
    Private Sub btnCreateLayers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateLayers.Click
        Dim objSQLPluginObject As SQLPluginObject = Nothing
        Dim strFilename As String
        Dim strExtension As String
       
        Dim diOutput As DirectoryInfo
        Dim sw As StreamWriter

        Dim strProceduresFile As String
        Dim bFirstTimeSQL As Boolean = True
        Dim bFirstTimeShared As Boolean = True

        ' Both checks come first because everything below needs a plugin name to look up and a
        ' folder to write into; a blank or whitespace-only entry counts as missing.
        If Me.cmbDatabaseType.SelectedItem Is Nothing OrElse CStr(Me.cmbDatabaseType.SelectedItem).Trim = "" Then
            MessageBox.Show("You must select a database plugin!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Me.txtOutputDirectory.Text.Trim = "" Then
            MessageBox.Show("You must select an output path", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Get our plugin
        For Each spo As SQLPluginObject In Me.m_SQLPluginObjects
            ' Maps the combo text back to a plugin by friendly name; the first plugin with that
            ' name wins.
            If spo.SQLPlugin.FriendlyName = CStr(Me.cmbDatabaseType.SelectedItem) Then
                objSQLPluginObject = spo
                Exit For
            End If
        Next

        'Check for VB.NET and does plugin not impl.
        If CStr(Me.cmbLanguage.SelectedItem) = "VB.NET" Then
            ' The support flags set in LoadPlugins are checked here so that VBPlugin or CSPlugin,
            ' which stay Nothing for an unsupported language, are not called later in the pass.
            If objSQLPluginObject.SupportsVB = False Then
                MessageBox.Show("The selected SQL Plugin does not support VB.NET code generation." & ControlChars.CrLf & "Either pick a different SQL plugin or else change the output language", "Language not supported", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        'Check for CS and does plugin not impl.
        If CStr(Me.cmbLanguage.SelectedItem) = "C#" Then
            If objSQLPluginObject.SupportsCS = False Then
                MessageBox.Show("The selected SQL Plugin does not support C# code generation." & ControlChars.CrLf & "Either pick a different SQL plugin or else change the output language", "Language not supported", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        'Finish setup of plugin
        objSQLPluginObject.SQLPlugin.OptionsControl = Me.pnlPluginControls

        'Validate our output directory
        diOutput = New DirectoryInfo(Me.txtOutputDirectory.Text)
        ' A missing folder gets a Yes, No, Cancel prompt. Only Yes creates it; No and Cancel both
        ' end the pass before any plugin work starts.
        If diOutput.Exists = False Then
            Dim dr As DialogResult = MessageBox.Show(Me.txtOutputDirectory.Text & " does not exist. Create?", "Directory does not exist", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If dr = Windows.Forms.DialogResult.No Or dr = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                Try
                    diOutput.Create()
                Catch ex As Exception
                    MessageBox.Show("Could not create the directory", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try
            End If
        End If

        'Let the plugin know what version of .NET to generate for
        objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet20

        ' The DotNet20 assigned just above is the default and stays if the combo holds none of the
        ' strings below. Each test is an exact string compare, so .NET 3.5 SP1 matches only its
        ' own line and not the .NET 3.5 test after it.
        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 1.1" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet11
        End If

        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 2.0" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet20
        End If

        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 3.0" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet30
        End If

        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 3.5 SP1" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet35SP1
        End If

        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 3.5" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet35
        End If
        If CStr(Me.cmbDotNetVersion.SelectedItem) = ".NET 4.0" Then
            objSQLPluginObject.SQLPlugin.DotNetTargetVersion = LGInterfaces.DotNetVersions.DotNet40
        End If

        'Call any "dialogs"
        objSQLPluginObject.SQLPlugin.CreateLayersButtonPressed()

        ' sw is reused for every file of the pass; each block below assigns a new writer and
        ' closes it before the next block opens one, so at most one output file is open at a time.
        sw = Nothing

        ' The plugin supplies the table list, which is shown modally. SelectedTables, read later,
        ' must expose rows with a TABLE_NAME column, and every generator call below receives that
        ' column as a string.
        Dim ts As New TableSelector
        ts.Tables = objSQLPluginObject.SQLPlugin.GetTables()
        ts.ShowDialog()

        ' Cancelling here ends the pass before any file is opened.
        If ts.ReturnCode = TableSelector.ReturnCodes.Cancel Then
            'Abort operation
            Exit Sub
        End If

        strExtension = ""
        Me.ProgressWindow = New PleaseWait()

        ' strProceduresFile stays empty unless at least one table reaches the stored-procedure
        ' step, and the auto-insert step tests for that.
        strProceduresFile = ""

        If CStr(Me.cmbLanguage.SelectedItem) = "VB.NET" Then
            ' These options are copied into the VB.NET generator before any table is written, so
            ' every file of the pass uses the same settings.
            objSQLPluginObject.VBPlugin.SuppressComments = Me.chkSupressComments.Checked
            objSQLPluginObject.VBPlugin.Encryption = Me.chkEncryptTextFields.Checked
            objSQLPluginObject.VBPlugin.FalseErase = Me.chkFalseErase.Checked
            objSQLPluginObject.VBPlugin.FalseEraseField = Me.txtEraseField.Text
            objSQLPluginObject.VBPlugin.EncryptedConnectionString = Me.chkEncryptConnString.Checked

            strExtension = "VB"

            Me.ProgressWindow.Show()
            Me.ProgressWindow.MinValue = 0
            ' Each generated table moves the bar 17 times: twelve data-layer steps and five
            ' business-layer steps. Worked example: with 3 selected tables the maximum is 51, and
            ' after the first table's business collection class the bar stands at 17.
            Me.ProgressWindow.MaxValue = ts.SelectedTables.Rows.Count * 17
            Me.ProgressWindow.CurrentValue = 0

            For Each dr As DataRow In ts.SelectedTables.Rows
                ' A table without a primary key is reported and skipped; nothing is written for
                ' it, including its share of the shared files.
                If objSQLPluginObject.SQLPlugin.IsThereAPrimaryKey(CStr(dr("TABLE_NAME"))) = False Then
                    MessageBox.Show("Table " & CStr(dr("TABLE_NAME")) & " has no primary key. Skipping", "No Primary Key", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Dim fqfn As String, strPath As String
                    strFilename = CStr(dr("TABLE_NAME")) & "Data." & strExtension
                    ' Puts exactly one backslash between the folder and the file name. For
                    ' example, Out becomes Out\ and Out\ is left unchanged, so a table named
                    ' Orders gives Out\OrdersData.VB.
                    If Me.txtOutputDirectory.Text.EndsWith("\") Then
                        strPath = Me.txtOutputDirectory.Text
                    Else
                        strPath = Me.txtOutputDirectory.Text & "\"
                    End If
                    fqfn = strPath & strFilename
                    ' An existing file follows the radio buttons. Overwrite maps to OK and
                    ' truncates the file, Append maps to Ignore and appends to it, and Ask Me
                    ' shows OverwriteBox and uses its result. Cancel from the box ends the whole
                    ' pass. The same pattern repeats for each file below.
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        ElseIf dr2 = Windows.Forms.DialogResult.Ignore Then
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Header for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    ' The data-layer writers are called in this fixed order because each appends
                    ' its section to the same open stream, so the generated text comes out in that
                    ' sequence.
                    objSQLPluginObject.VBPlugin.DataWriteHeader(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Instance Variables for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteInstanceVariables(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Constructors for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteConstructors(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Properties for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteProperties(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Connection Strings for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteConnectStringRoutines(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Copy SubRoutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteCopySub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Fill SubRoutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteFillSub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Get SubRoutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteGetSub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Delete SubRoutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    ' The Boolean returned by the delete writer is kept until
                    ' CreateStoredProcedures runs for the same table, so the data layer for a
                    ' table must be written before its procedures.
                    Dim bIsNotReferenced As Boolean = objSQLPluginObject.VBPlugin.DataWriteDeleteSub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data Save SubRoutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteSaveSub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data GetAll Subroutine for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteGetAllSub(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Data ""GetBy"" SubRoutines for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.DataWriteGetBySQLStatement(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.VBPlugin.DataWriteGetBySubs(sw, CStr(dr("TABLE_NAME")))

                    'Force screen updates
                    Me.ProgressWindow.Invalidate()

                    ' On split, the footer closes the main data file first, and the custom query
                    ' code then goes to a separate TableDataCustom file. The split needs both the
                    ' plugin flag and a DotNetTargetVersion of .NET 2.0 or later. Otherwise
                    ' everything stays in one file.
                    If objSQLPluginObject.VBPlugin.NewFileOnPartial = True And objSQLPluginObject.SQLPlugin.DotNetTargetVersion >= LGInterfaces.DotNetVersions.DotNet20 Then
                        'Close old file
                        objSQLPluginObject.VBPlugin.DataWriteFooter(sw, CStr(dr("TABLE_NAME")))
                        ' Closing here frees sw for the custom file; the footer above completes
                        ' the main data file, and a second footer ends the custom file below.
                        sw.Flush()
                        sw.Close()

                        'Get a custom partial custom query file
                        strFilename = CStr(dr("TABLE_NAME")) & "DataCustom." & strExtension
                        fqfn = strPath & strFilename
                        ' Unlike the first data file's prompt, here any result other than Cancel
                        ' or OK appends.
                        If File.Exists(fqfn) Then
                            Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                            Dim dr2 As System.Windows.Forms.DialogResult
                            frmOverwrite.FileName = strFilename
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            If dr2 = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                                sw = New StreamWriter(fqfn, False)
                            Else
                                sw = New StreamWriter(fqfn, True)
                            End If
                        Else
                            sw = New StreamWriter(fqfn, False)
                        End If

                        ' Both branches write the custom query code next; only the stream it goes
                        ' to differs.
                        objSQLPluginObject.VBPlugin.DataWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    Else
                        objSQLPluginObject.VBPlugin.DataWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    End If

                    ' This footer closes whichever file is open: the custom file after a split, or
                    ' the single data file otherwise.
                    objSQLPluginObject.VBPlugin.DataWriteFooter(sw, CStr(dr("TABLE_NAME")))
                        sw.Flush()
                        sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''BUSINESS LAYER''''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    strFilename = CStr(dr("TABLE_NAME")) & "Business." & strExtension
                    ' The business file is opened only after the data file is closed.
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Business Header for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.BusinessWriteHeader(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Business Constructors for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.BusinessWriteConstructors(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Implementation Functions for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.BusinessWriteImplementation(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Business Footer for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    objSQLPluginObject.VBPlugin.BusinessWriteFooter(sw, CStr(dr("TABLE_NAME")))

                    Me.ProgressWindow.CaptionLabel = "Currently Generating Business Collection Class for Table " & CStr(dr("TABLE_NAME"))
                    Me.ProgressWindow.CurrentValue += 1
                    ' BusinessWriteFooter above ends the business class, and the collection class
                    ' follows it in the same file.
                    objSQLPluginObject.VBPlugin.BusinessWriteCollectionClass(sw, CStr(dr("TABLE_NAME")))

                    ' The business split mirrors the data split. BusinessWriteCollectionFooter
                    ' closes the main file, and the custom file gets its own collection header,
                    ' passed False, before the custom query code.
                    If objSQLPluginObject.VBPlugin.NewFileOnPartial = True And objSQLPluginObject.SQLPlugin.DotNetTargetVersion >= LGInterfaces.DotNetVersions.DotNet20 Then
                        'Close old file
                        objSQLPluginObject.VBPlugin.BusinessWriteCollectionFooter(sw, CStr(dr("TABLE_NAME")))
                        sw.Flush()
                        sw.Close()

                        'Get a custom partial collection file
                        strFilename = CStr(dr("TABLE_NAME")) & "BusinessCustom." & strExtension
                        fqfn = strPath & strFilename
                        If File.Exists(fqfn) Then
                            Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                            Dim dr2 As System.Windows.Forms.DialogResult
                            frmOverwrite.FileName = strFilename
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            If dr2 = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                                sw = New StreamWriter(fqfn, False)
                            Else
                                sw = New StreamWriter(fqfn, True)
                            End If
                        Else
                            sw = New StreamWriter(fqfn, False)
                        End If

                        'Add custom collection header
                        objSQLPluginObject.VBPlugin.BusinessWriteCollectionHeader(sw, CStr(dr("TABLE_NAME")), False)

                        objSQLPluginObject.VBPlugin.BusinessWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    Else
                        'Write collection code in current file
                        objSQLPluginObject.VBPlugin.BusinessWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    End If

                    ' Closes the business output; after a split this ends the custom file that
                    ' began with its own collection header.
                    objSQLPluginObject.VBPlugin.BusinessWriteCollectionFooter(sw, CStr(dr("TABLE_NAME")))
                    sw.Flush()
                    sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''INTERFACES'''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Interfaces and Universal are the same for every table, so they are written for the
                    ' first table of the run only.
                    If bFirstTimeShared Then
                    ' Skipped for every table after the first generated one. bFirstTimeShared is
                    ' cleared only after Universal is written, so Interfaces and Universal both
                    ' come from the same first table.
                    strFilename = "Interfaces." & strExtension
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    objSQLPluginObject.VBPlugin.BusinessWriteInterfaceFile(sw)
                    sw.Flush()
                    sw.Close()
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''SQL PROCEDURES''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    strFilename = "Procedures.SQL"
                    fqfn = strPath & strFilename
                    ' The path is kept for the auto-insert step; it is the same for every table of
                    ' a pass.
                    strProceduresFile = fqfn

                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        ' Only the first table of the pass follows the overwrite choice, and later
                        ' tables always append, so the file collects every table's procedures.
                        ' Worked example: with tables A and B, an existing file and Overwrite
                        ' chosen, A truncates the file and B appends, leaving A's procedures
                        ' followed by B's.
                        If bFirstTimeSQL = True Then
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            bFirstTimeSQL = False
                        Else
                            dr2 = Windows.Forms.DialogResult.Ignore
                        End If
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        ' A missing file is opened in append mode, which creates it; this counts
                        ' as the first write, so later tables append to it.
                        sw = New StreamWriter(fqfn, True)
                        bFirstTimeSQL = False
                    End If

                    ' Receives the auto-insert and erase-field options straight from the form, and
                    ' bIsNotReferenced from this table's delete writer.
                    objSQLPluginObject.SQLPlugin.CreateStoredProcedures(sw, CStr(dr("TABLE_NAME")), Me.chkAutoInsert.Checked, bIsNotReferenced, Me.txtEraseField.Text)
                    sw.Flush()
                    sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''UNIVERSAL FILE''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If bFirstTimeShared Then
                    ' Universal is written with the first generated table's name.
                    strFilename = "Universal." & strExtension
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    objSQLPluginObject.VBPlugin.DataCreateUniversalFile(sw, CStr(dr("TABLE_NAME")))
                    sw.Flush()
                    sw.Close()
                    ' Cleared here, after both shared files, so every later table skips Interfaces
                    ' and Universal.
                    bFirstTimeShared = False
                    End If

                    'Add encryption code if necessary
                    If Me.chkEncryptTextFields.Checked = True Or Me.chkEncryptConnString.Checked = True Then
                        ' Written in overwrite mode with no prompt whenever either encryption
                        ' option is on, so with several tables it is rewritten once per generated
                        ' table.
                        sw = New StreamWriter(strPath & "Encrypt64." & strExtension, False)
                        objSQLPluginObject.VBPlugin.CreateEncryptFile(sw)
                        sw.Flush()
                        sw.Close()
                    End If
                End If
            Next
            ' The progress window closes and LGDestroy runs once, after the last table.
            Me.ProgressWindow.Close()
            objSQLPluginObject.SQLPlugin.LGDestroy()
        ElseIf CStr(Me.cmbLanguage.SelectedItem) = "C#" Then
            'Set suppress comments option
            objSQLPluginObject.CSPlugin.SuppressComments = Me.chkSupressComments.Checked
            objSQLPluginObject.CSPlugin.Encryption = Me.chkEncryptTextFields.Checked
            objSQLPluginObject.CSPlugin.FalseErase = Me.chkFalseErase.Checked
            objSQLPluginObject.CSPlugin.FalseEraseField = Me.txtEraseField.Text
            objSQLPluginObject.CSPlugin.EncryptedConnectionString = Me.chkEncryptConnString.Checked

            ' The C# path follows the VB.NET path step by step, with CS file extensions and the
            ' CSPlugin interface, but calls the writers without progress captions.
            strExtension = "CS"

            ' Each table again goes through the data file, the business file, the shared files on
            ' the first table only, Procedures.SQL and then the encryption file.
            For Each dr As DataRow In ts.SelectedTables.Rows
                If objSQLPluginObject.SQLPlugin.IsThereAPrimaryKey(CStr(dr("TABLE_NAME"))) = False Then
                    MessageBox.Show("Table " & CStr(dr("TABLE_NAME")) & " has no primary key. Skipping", "No Primary Key", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Dim fqfn As String, strPath As String
                    strFilename = CStr(dr("TABLE_NAME")) & "Data." & strExtension
                    If Me.txtOutputDirectory.Text.EndsWith("\") Then
                        strPath = Me.txtOutputDirectory.Text
                    Else
                        strPath = Me.txtOutputDirectory.Text & "\"
                    End If
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        ElseIf dr2 = Windows.Forms.DialogResult.Ignore Then
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    ' Same fixed writer order as the VB.NET path, all into one open stream.
                    objSQLPluginObject.CSPlugin.DataWriteHeader(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteInstanceVariables(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteConstructors(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteProperties(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteConnectStringRoutines(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteCopySub(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteFillSub(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteGetSub(sw, CStr(dr("TABLE_NAME")))
                    ' Kept for this table's CreateStoredProcedures call, as in the VB.NET path.
                    Dim bIsNotReferenced As Boolean = objSQLPluginObject.CSPlugin.DataWriteDeleteSub(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteSaveSub(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteGetAllSub(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteGetBySQLStatement(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.DataWriteGetBySubs(sw, CStr(dr("TABLE_NAME")))

                    ' This is the same data-layer split rule as for VB.NET.
                    If objSQLPluginObject.CSPlugin.NewFileOnPartial = True And objSQLPluginObject.SQLPlugin.DotNetTargetVersion >= LGInterfaces.DotNetVersions.DotNet20 Then
                        'Close old file
                        objSQLPluginObject.CSPlugin.DataWriteFooter(sw, CStr(dr("TABLE_NAME")))
                        sw.Flush()
                        sw.Close()

                        'Get a custom partial custom query file
                        strFilename = CStr(dr("TABLE_NAME")) & "DataCustom." & strExtension
                        fqfn = strPath & strFilename
                        If File.Exists(fqfn) Then
                            Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                            Dim dr2 As System.Windows.Forms.DialogResult
                            frmOverwrite.FileName = strFilename
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            If dr2 = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                                sw = New StreamWriter(fqfn, False)
                            Else
                                sw = New StreamWriter(fqfn, True)
                            End If
                        Else
                            sw = New StreamWriter(fqfn, False)
                        End If

                        objSQLPluginObject.CSPlugin.DataWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    Else
                        objSQLPluginObject.CSPlugin.DataWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    End If

                    objSQLPluginObject.CSPlugin.DataWriteFooter(sw, CStr(dr("TABLE_NAME")))
                    sw.Flush()
                    sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''BUSINESS LAYER''''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    strFilename = CStr(dr("TABLE_NAME")) & "Business." & strExtension
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    objSQLPluginObject.CSPlugin.BusinessWriteHeader(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.BusinessWriteConstructors(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.BusinessWriteImplementation(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.BusinessWriteFooter(sw, CStr(dr("TABLE_NAME")))
                    objSQLPluginObject.CSPlugin.BusinessWriteCollectionClass(sw, CStr(dr("TABLE_NAME")))

                    ' Same business split as the VB.NET path, with the main file closed by the
                    ' collection footer.
                    If objSQLPluginObject.CSPlugin.NewFileOnPartial = True And objSQLPluginObject.SQLPlugin.DotNetTargetVersion >= LGInterfaces.DotNetVersions.DotNet20 Then
                        'Close old file
                        objSQLPluginObject.CSPlugin.BusinessWriteCollectionFooter(sw, CStr(dr("TABLE_NAME")))
                        sw.Flush()
                        sw.Close()

                        'Get a custom partial collection file
                        strFilename = CStr(dr("TABLE_NAME")) & "BusinessCustom." & strExtension
                        fqfn = strPath & strFilename
                        If File.Exists(fqfn) Then
                            Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                            Dim dr2 As System.Windows.Forms.DialogResult
                            frmOverwrite.FileName = strFilename
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            If dr2 = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                                sw = New StreamWriter(fqfn, False)
                            Else
                                sw = New StreamWriter(fqfn, True)
                            End If
                        Else
                            sw = New StreamWriter(fqfn, False)
                        End If

                        ' The custom file's collection header gets the same False argument as in
                        ' the VB.NET path.
                        objSQLPluginObject.CSPlugin.BusinessWriteCollectionHeader(sw, CStr(dr("TABLE_NAME")), False)
                        objSQLPluginObject.CSPlugin.BusinessWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    Else
                        objSQLPluginObject.CSPlugin.BusinessWriteCustomQuerySub(sw, CStr(dr("TABLE_NAME")))
                    End If

                    objSQLPluginObject.CSPlugin.BusinessWriteCollectionFooter(sw, CStr(dr("TABLE_NAME")))
                    sw.Flush()
                    sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''INTERFACES'''''''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Interfaces and Universal are the same for every table, so they are written for the
                    ' first table of the run only.
                    If bFirstTimeShared Then
                    strFilename = "Interfaces." & strExtension
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    objSQLPluginObject.CSPlugin.BusinessWriteInterfaceFile(sw)
                    sw.Flush()
                    sw.Close()
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''SQL PROCEDURES''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    strFilename = "Procedures.SQL"
                    fqfn = strPath & strFilename
                    strProceduresFile = fqfn

                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If bFirstTimeSQL = True Then
                            If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                            If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                            If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                            bFirstTimeSQL = False
                        Else
                            dr2 = Windows.Forms.DialogResult.Ignore
                        End If
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, True)
                        bFirstTimeSQL = False
                    End If

                    ' Procedures for this table are appended to, or start, the shared
                    ' Procedures.SQL, according to bFirstTimeSQL above.
                    objSQLPluginObject.SQLPlugin.CreateStoredProcedures(sw, CStr(dr("TABLE_NAME")), Me.chkAutoInsert.Checked, bIsNotReferenced, Me.txtEraseField.Text)
                    sw.Flush()
                    sw.Close()

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '''''''''''''''''''''''''''''''''UNIVERSAL FILE''''''''''''''''''''''''''''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If bFirstTimeShared Then
                    strFilename = "Universal." & strExtension
                    fqfn = strPath & strFilename
                    If File.Exists(fqfn) Then
                        Dim frmOverwrite As OverwriteBox = New OverwriteBox()
                        Dim dr2 As System.Windows.Forms.DialogResult
                        frmOverwrite.FileName = strFilename
                        If Me.rbOverwrite.Checked = True Then dr2 = Windows.Forms.DialogResult.OK
                        If Me.rbAppend.Checked = True Then dr2 = Windows.Forms.DialogResult.Ignore
                        If Me.rbAskMe.Checked = True Then dr2 = frmOverwrite.ShowDialog()
                        If dr2 = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        ElseIf dr2 = Windows.Forms.DialogResult.OK Then
                            sw = New StreamWriter(fqfn, False)
                        Else
                            sw = New StreamWriter(fqfn, True)
                        End If
                    Else
                        sw = New StreamWriter(fqfn, False)
                    End If

                    objSQLPluginObject.CSPlugin.DataCreateUniversalFile(sw, CStr(dr("TABLE_NAME")))
                    sw.Flush()
                    sw.Close()
                    ' Cleared only after both shared C# files are written.
                    bFirstTimeShared = False
                    End If

                    'Add encryption code if necessary
                    If Me.chkEncryptTextFields.Checked = True Or Me.chkEncryptConnString.Checked = True Then
                        sw = New StreamWriter(strPath & "Encrypt64." & strExtension, False)
                        objSQLPluginObject.CSPlugin.CreateEncryptFile(sw)
                        sw.Flush()
                        sw.Close()
                    End If
                End If
            Next

            'Add auto insert
            ' Only a run that wrote Procedures.SQL has procedures to insert.
            If Me.chkAutoInsert.Checked = True And strProceduresFile <> "" Then
                ' Reads the whole Procedures.SQL, including any text kept from earlier passes when
                ' Append was chosen, and hands it to the plugin in one call.
                Dim sr As New StreamReader(strProceduresFile)
                Dim strProcedures As String = sr.ReadToEnd()
                sr.Close()
                objSQLPluginObject.SQLPlugin.AutoInsertProcedures(strProcedures)
            End If

            ' LGDestroy runs once, after generation and any auto-insert.
            objSQLPluginObject.SQLPlugin.LGDestroy()

        End If
        ' Shown whenever the language branch finishes, including when every selected table was
        ' skipped for lacking a primary key.
        MessageBox.Show("Layers created!", "Done", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

#Region "   Buttons and Boxes   "
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' Only an OK from the folder dialog replaces the path; cancelling keeps the current text.
        If Me.fbdOutputSelect.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtOutputDirectory.Text = Me.fbdOutputSelect.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Shows the erase-field label and box only while False Erase is checked. The text is kept
    ''' while hidden, and it is still saved and passed to CreateStoredProcedures.
    ''' </summary>
    Private Sub chkFalseErase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFalseErase.CheckedChanged
        If chkFalseErase.Checked = False Then
            Me.lblEraseFieldLabel.Visible = False
            Me.txtEraseField.Visible = False
        Else
            Me.lblEraseFieldLabel.Visible = True
            Me.txtEraseField.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Saves before Application.Exit, so options are stored when the Quit button is used.
    ''' </summary>
    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.SaveRegistryData()
        Application.Exit()
    End Sub
#End Region

#Region "   Config Save on Close "
    ''' <summary>
    ''' Writes each option as a string under the same key MainForm_Load reads: combo selections as
    ''' their text, and check boxes as CStr of a Boolean, which the load turns back with CBool.
    ''' Worked example: a checked Encrypt Text Fields box is written as True and comes back checked.
    ''' </summary>
    Private Sub SaveRegistryData()
        'Write language to registry
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "Language", CStr(Me.cmbLanguage.SelectedItem))
        'Write .net version to registry
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "dotNetVersion", CStr(Me.cmbDotNetVersion.SelectedItem))
        'Write suppress comments option to registry
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "SupressComments", CStr(Me.chkSupressComments.Checked))
        'Write our output directory
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "OutputDirectory", Me.txtOutputDirectory.Text)
        'Write our encrypted text fields option
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EncryptTextFields", CStr(Me.chkEncryptTextFields.Checked))
        'Write our Auto.Insert option
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "AutoInsertProcedures", CStr(Me.chkAutoInsert.Checked))
        'Write our False Erase option
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "FalseErase", CStr(Me.chkFalseErase.Checked))
        'Write our Erase Field option
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EraseField", Me.txtEraseField.Text)
        'Write our Encrypted Connection String
        WriteToRegistry(RegistryHive.CurrentUser, "Software\AlleBex\LayerGen MMX\", "EncryptConnString", CStr(Me.chkEncryptConnString.Checked))
    End Sub
#End Region

#End Region
 
End Class
