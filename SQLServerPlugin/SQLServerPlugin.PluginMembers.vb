' Supplies the SQL Server side of a code-generating plugin: it builds the connection options
' panel, keeps the panel's values between sessions, lists the database's tables and views, and
' maps column types to Visual Basic or C# type names. The host calls LGInitialize first, which
' adds the panel's controls. PluginSelected adds them again and fills them from the current user's
' registry key, and LGDestroy writes them back there. CreateLayersButtonPressed copies the panel
' into the fields m_ServerName, m_UserName, m_Password, m_DatabaseName and m_SQLAuthChecked, and
' m_DatabaseName then feeds the sp_tables queries. Controls are found by name, so the names set in
' AddGUIElements tie these members together.
Imports LGInterfaces
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class SQLServerPlugin
    Implements ILGSQLPlugin, ILGCSPlugin, ILGVBPlugin

#Region "Common Functions"

    ''' <summary>
    ''' Turns a SQL type name into an OleDbType with GetOLEType, then returns the Visual Basic name
    ''' from the overload below.
    ''' </summary>
    Protected Function GetVBType(ByVal SQLType As String) As String
        Return GetVBType(GetOLEType(SQLType))
    End Function
    ''' <summary>
    ''' Maps an OleDbType to the Visual Basic type name written into generated code. Several OleDb
    ''' types share one result; for example, all the character types give String. Any type not
    ''' listed gives Object, and OleDbType.Integer gives Integer while UnsignedTinyInt gives Byte.
    ''' </summary>
    Protected Function GetVBType(ByVal TypeName As OleDb.OleDbType) As String
        If TypeName = OleDbType.BigInt Then
            Return "Int64"
        ElseIf TypeName = OleDbType.VarBinary Or TypeName = OleDbType.Binary Or _
            TypeName = OleDbType.LongVarBinary Then
            Return "Byte()"
        ElseIf TypeName = OleDbType.Boolean Then
            Return "Boolean"
        ElseIf TypeName = OleDbType.BSTR Or TypeName = OleDbType.WChar Or _
            TypeName = OleDbType.VarWChar Or TypeName = OleDbType.Char Or _
            TypeName = OleDbType.VarChar Or TypeName = OleDbType.LongVarChar Or _
            TypeName = OleDbType.LongVarWChar Then
            Return "String"
        ElseIf TypeName = OleDbType.VarNumeric Or TypeName = OleDbType.Currency Or _
            TypeName = OleDbType.Decimal Or TypeName = OleDbType.Numeric Then
            Return "Decimal"
        ElseIf TypeName = OleDbType.Filetime Or TypeName = OleDbType.Date Or _
            TypeName = OleDbType.DBDate Or TypeName = OleDbType.DBTimeStamp Then
            Return "DateTime"
        ElseIf TypeName = OleDbType.DBTime Then
            Return "TimeSpan"
        ElseIf TypeName = OleDbType.Double Then
            Return "Double"
        ElseIf TypeName = OleDbType.Error Then
            ' Error maps to Exception rather than to a value type.
            Return "Exception"
        ElseIf TypeName = OleDbType.Guid Then
            Return "Guid"
        ElseIf TypeName = OleDbType.Integer Then
            Return "Integer"
        ElseIf TypeName = OleDbType.Single Then
            Return "Single"
        ElseIf TypeName = OleDbType.SmallInt Then
            Return "Int16"
        ElseIf TypeName = OleDbType.TinyInt Then
            Return "SByte"
        ElseIf TypeName = OleDbType.UnsignedBigInt Then
            Return "UInt64"
        ElseIf TypeName = OleDbType.UnsignedInt Then
            Return "UInt32"
        ElseIf TypeName = OleDbType.UnsignedSmallInt Then
            Return "UInt16"
        ElseIf TypeName = OleDbType.UnsignedTinyInt Then
            Return "Byte"
        Else
            Return "Object"
        End If
    End Function
    ''' <summary>
    ''' The C# counterpart of the string overload above: GetOLEType first, then the OleDbType table
    ''' below.
    ''' </summary>
    Protected Function GetCSType(ByVal SQLType As String) As String
        Return GetCSType(GetOLEType(SQLType))
    End Function
    ''' <summary>
    ''' Same table as GetVBType, but with C# keywords where the name differs: byte[] for binary,
    ''' bool, string, int and byte. The rest stay .NET type names such as Int64 or Decimal.
    ''' </summary>
    Protected Function GetCSType(ByVal TypeName As OleDb.OleDbType) As String
        If TypeName = OleDbType.BigInt Then
            Return "Int64"
        ElseIf TypeName = OleDbType.VarBinary Or TypeName = OleDbType.Binary Or _
            TypeName = OleDbType.LongVarBinary Then
            Return "byte[]"
        ElseIf TypeName = OleDbType.Boolean Then
            Return "bool"
        ElseIf TypeName = OleDbType.BSTR Or TypeName = OleDbType.WChar Or _
            TypeName = OleDbType.VarWChar Or TypeName = OleDbType.Char Or _
            TypeName = OleDbType.VarChar Or TypeName = OleDbType.LongVarChar Or _
            TypeName = OleDbType.LongVarWChar Then
            Return "string"
        ElseIf TypeName = OleDbType.VarNumeric Or TypeName = OleDbType.Currency Or _
            TypeName = OleDbType.Decimal Or TypeName = OleDbType.Numeric Then
            Return "Decimal"
        ElseIf TypeName = OleDbType.Filetime Or TypeName = OleDbType.Date Or _
            TypeName = OleDbType.DBDate Or TypeName = OleDbType.DBTimeStamp Then
            Return "DateTime"
        ElseIf TypeName = OleDbType.DBTime Then
            Return "TimeSpan"
        ElseIf TypeName = OleDbType.Double Then
            Return "Double"
        ElseIf TypeName = OleDbType.Error Then
            Return "Exception"
        ElseIf TypeName = OleDbType.Guid Then
            Return "Guid"
        ElseIf TypeName = OleDbType.Integer Then
            Return "int"
        ElseIf TypeName = OleDbType.Single Then
            Return "Single"
        ElseIf TypeName = OleDbType.SmallInt Then
            Return "Int16"
        ElseIf TypeName = OleDbType.TinyInt Then
            Return "SByte"
        ElseIf TypeName = OleDbType.UnsignedBigInt Then
            Return "UInt64"
        ElseIf TypeName = OleDbType.UnsignedInt Then
            Return "UInt32"
        ElseIf TypeName = OleDbType.UnsignedSmallInt Then
            Return "UInt16"
        ElseIf TypeName = OleDbType.UnsignedTinyInt Then
            Return "byte"
        Else
            Return "Object"
        End If
    End Function
    'Fix quotes in a string so that code will be generated correctly.
    Private Function FixVBQuotes(ByVal oldStr As String) As String
        ' Doubles each quote so the text fits a Visual Basic string literal: a"b becomes a""b.
        Return oldStr.Replace("""", """""")
    End Function
    Private Function FixCSQuotes(ByVal oldStr As String) As String
        ' Escapes each quote with a backslash for a C# string literal: a"b becomes a\"b.
        Return oldStr.Replace("""", "\""")
    End Function

#End Region

#Region "ILGPlugins"

    Public ReadOnly Property LGTargetVersion() As String Implements ILGSQLPlugin.LGTargetVersion
        Get
            Return "1.00"
        End Get
    End Property

    Public Property DotNetTargetVersion() As DotNetVersions Implements ILGSQLPlugin.DotNetTargetVersion
        Get
            Return m_dotNetVersion
        End Get
        Set(ByVal value As DotNetVersions)
            m_dotNetVersion = value
        End Set
    End Property
    Public ReadOnly Property PluginName() As String Implements ILGSQLPlugin.PluginName
        Get
            Return "SQL Server 2000/2005/2008 Plugin"
        End Get
    End Property

    Public ReadOnly Property PluginVersion() As String Implements ILGSQLPlugin.PluginVersion
        Get
            Return "1.00"
        End Get
    End Property

    Public ReadOnly Property FriendlyName() As String Implements ILGSQLPlugin.FriendlyName
        Get
            Return "SQL Server Plugin"
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements ILGSQLPlugin.DatabaseName
        Get
            Return m_DatabaseName
        End Get
    End Property
    ''' <summary>
    ''' Combines two lookups: the table's primary key column from GetPrimaryKey, then whether that
    ''' column is an identity column according to IsIdentityField.
    ''' </summary>
    Public ReadOnly Property IsPrimaryKeyIdentity(ByVal TableName As String) As Boolean Implements ILGSQLPlugin.IsPrimaryKeyIdentity
        Get
            Return IsIdentityField(TableName, GetPrimaryKey(TableName))
        End Get
    End Property
    Public ReadOnly Property IsThereAPrimaryKey(ByVal TableName As String) As Boolean Implements ILGSQLPlugin.IsThereAPrimaryKey
        Get
            ' A view counts as having a primary key even when HasPrimaryKey finds none, so views
            ' are treated like keyed tables.
            If HasPrimaryKey(TableName) OrElse IsView(TableName) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Sub LGInitialize() Implements ILGSQLPlugin.LGInitialize
        ' SQL auth is assumed until PluginSelected restores the saved choice or
        ' CreateLayersButtonPressed reads the radio button.
        m_SQLAuthChecked = True

        ' Adds the panel's controls so that later FetchControl calls and CreateLayersButtonPressed
        ' can find them by name.
        AddGUIElements()
    End Sub
    Public Sub LGDestroy() Implements ILGSQLPlugin.LGDestroy
        ' Each panel value goes under one key in the current user's hive, by the value names
        ' PluginSelected reads back: Server, UserName, Password, Database and SqlAuth.
        RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Server", _
                         CType(FetchControl("SQLServerPluginTextBox1"), TextBox).Text)
        RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "UserName", _
                         CType(FetchControl("SQLServerPluginTextBox2"), TextBox).Text)
        ' The password is encrypted with ProtectedData for the current Windows user and stored as
        ' Base64, so Unprotect in PluginSelected succeeds only under the same user account.
        RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Password", _
                         Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(CType(FetchControl("SQLServerPluginTextBox3"), TextBox).Text), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Database", _
                         CType(FetchControl("SQLServerPluginTextBox4"), TextBox).Text)
        ' The value is stored as the text "True" or "False", which PluginSelected reads back. It
        ' reflects the last CreateLayersButtonPressed call, or else the choice PluginSelected
        ' restored, or True if there was neither since LGInitialize.
        If m_SQLAuthChecked Then
            RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "SqlAuth", "True")
        Else
            RegistryFunctions.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "SqlAuth", "False")
        End If
    End Sub
    Public Sub PluginSelected() Implements ILGSQLPlugin.PluginSelected
        ' The controls must exist before their text is set, because FetchControl looks them up by
        ' name and the casts below would be used on Nothing otherwise.
        AddGUIElements()

        Dim val As String = ""
        Dim tmp As String = RegistryFunctions.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Server", val)
        CType(FetchControl("SQLServerPluginTextBox1"), TextBox).Text = tmp
        tmp = RegistryFunctions.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "UserName", val)
        CType(FetchControl("SQLServerPluginTextBox2"), TextBox).Text = tmp
        tmp = RegistryFunctions.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Password", val)
        Try
            ' The assignment is made only if both the Base64 decode and Unprotect succeed; if
            ' either throws, tmp keeps the text read from the registry.
            tmp = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(tmp), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            ' A password saved before it was protected is read back as it stands.
        End Try
        CType(FetchControl("SQLServerPluginTextBox3"), TextBox).Text = tmp
        tmp = RegistryFunctions.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "Database", val)
        CType(FetchControl("SQLServerPluginTextBox4"), TextBox).Text = tmp
        tmp = RegistryFunctions.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\", "SqlAuth", val)
        ' Any stored text other than empty or False, such as True, selects SQL authentication.
        If tmp = "" Or tmp = "False" Then
            'Record missing or set to false, default to windows auth.
            WindowsAuthRB.Checked = True
        Else
            SQLAuthRB.Checked = True
        End If
        ' Keeps the field in step with the restored choice, so LGDestroy saves it again even if
        ' CreateLayersButtonPressed is never called.
        m_SQLAuthChecked = SQLAuthRB.Checked

    End Sub

    ''' <summary>
    ''' Puts the server, user, password and database boxes and the two authentication choices on
    ''' the host's panel, under the names the other members look them up by.
    ''' </summary>
    Private Sub AddGUIElements()
        Dim captions() As String = {"Server:", "User Name:", "Password:", "Database:"}
        ' Each pass adds a caption and its text box on a 24-pixel row. For i = 2 the label sits at
        ' y 55 and the box at (84, 52), named SQLServerPluginTextBox3, and only that box masks its
        ' characters.
        For i As Integer = 0 To 3
            Dim lbl As New Label
            lbl.Text = captions(i)
            lbl.Location = New System.Drawing.Point(4, 7 + i * 24)
            lbl.Size = New System.Drawing.Size(76, 16)
            lbl.BackColor = System.Drawing.Color.Transparent
            m_OptionsControl.Controls.Add(lbl)
            Dim txt As New TextBox
            txt.Name = "SQLServerPluginTextBox" & (i + 1)
            txt.Location = New System.Drawing.Point(84, 4 + i * 24)
            txt.Size = New System.Drawing.Size(196, 20)
            txt.UseSystemPasswordChar = (i = 2)
            m_OptionsControl.Controls.Add(txt)
        Next
        ' These names let CreateLayersButtonPressed find the radio buttons. Both share one
        ' container, so checking one clears the other.
        SQLAuthRB.Name = "SQLServerPluginRadioButton1"
        SQLAuthRB.Text = "SQL Authentication"
        SQLAuthRB.Location = New System.Drawing.Point(4, 100)
        SQLAuthRB.AutoSize = True
        WindowsAuthRB.Name = "SQLServerPluginRadioButton2"
        WindowsAuthRB.Text = "Windows Authentication"
        WindowsAuthRB.Location = New System.Drawing.Point(136, 100)
        WindowsAuthRB.AutoSize = True
        m_OptionsControl.Controls.Add(SQLAuthRB)
        m_OptionsControl.Controls.Add(WindowsAuthRB)
    End Sub

    ''' <summary>
    ''' The control on the options panel with the given name, or Nothing.
    ''' </summary>
    Private Function FetchControl(ByVal name As String) As Control
        ' Looks the control up by key in the panel's collection; the keys are the names given in
        ' AddGUIElements.
        Return m_OptionsControl.Controls(name)
    End Function

#End Region

    ''' <summary>
    ''' Asks sp_tables for the dbo object with this name in m_DatabaseName and reports whether its
    ''' TABLE_TYPE is VIEW, ignoring case and surrounding spaces. No row, as for a missing object or
    ''' one with another owner, gives False.
    ''' </summary>
    Private Function IsView(ByVal TableName As String) As Boolean
        Dim SQLCmd As New SqlCommand
        'Declarations
        Dim sq As SqlDataAdapter
        SQLCmd.CommandType = CommandType.StoredProcedure
        SQLCmd.Connection = GetConnection()
        SQLCmd.CommandText = "sp_tables"
        SQLCmd.Parameters.Add("@table_qualifier", SqlDbType.NVarChar)
        SQLCmd.Parameters.Add("@table_owner", SqlDbType.NVarChar)
        SQLCmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        Dim tmpTable As DataTable = Nothing
        Dim ds As New DataSet
        SQLCmd.Parameters("@table_qualifier").Value = m_DatabaseName
        SQLCmd.Parameters("@table_owner").Value = "dbo"
        SQLCmd.Parameters("@table_name").Value = TableName
        sq = New SqlDataAdapter
        sq.SelectCommand = SQLCmd
        ' Fill opens the command's connection if it is closed and closes it again afterwards.
        sq.Fill(ds)
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            If CType(ds.Tables(0).Rows(0)("TABLE_TYPE"), String).Trim.ToLower() = "view" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Runs sp_tables twice on one command, once for tables and once for views, both limited to dbo
    ''' in m_DatabaseName. It returns one LGTable per object, with IsView set from that object's
    ''' TABLE_TYPE.
    ''' </summary>
    Public Function GetTables() As LGTableCollection Implements ILGSQLPlugin.GetTables
        Dim SQLCmd As New SqlCommand
        'Declarations
        Dim sq As SqlDataAdapter
        SQLCmd.CommandType = CommandType.StoredProcedure
        SQLCmd.Connection = GetConnection()
        SQLCmd.CommandText = "sp_tables"
        SQLCmd.Parameters.Add("@table_qualifier", SqlDbType.NVarChar)
        SQLCmd.Parameters.Add("@table_owner", SqlDbType.NVarChar)
        SQLCmd.Parameters.Add("@table_type", SqlDbType.NVarChar)
        Dim tmpTable As DataTable = Nothing
        Dim ds As New DataSet
        Dim dsViews As New DataSet
        SQLCmd.Parameters("@table_qualifier").Value = m_DatabaseName
        SQLCmd.Parameters("@table_owner").Value = "dbo"
        ' sp_tables takes the type as a quoted list, hence the single quotes inside the string.
        SQLCmd.Parameters("@table_type").Value = "'table'"
        sq = New SqlDataAdapter
        sq.SelectCommand = SQLCmd
        sq.Fill(ds)

        ' Only the type changes for the second call; the same command and parameters are reused
        ' with a new adapter.
        SQLCmd.Parameters("@table_qualifier").Value = m_DatabaseName
        SQLCmd.Parameters("@table_owner").Value = "dbo"
        SQLCmd.Parameters("@table_type").Value = "'view'"
        sq = New SqlDataAdapter
        sq.SelectCommand = SQLCmd
        sq.Fill(dsViews)

        ' Views are appended to the table rows, so the result lists tables first, then views, each
        ' in the order sp_tables returned them. ImportRow fits because both results share one
        ' column layout.
        For Each drow As DataRow In dsViews.Tables(0).Rows
            ds.Tables(0).ImportRow(drow)
        Next

        Dim retVal As New LGTableCollection
        For Each drow As DataRow In ds.Tables(0).Rows
            Dim tmpTbl As New LGTable
            ' Rows named after one of these system tables are skipped, so they never reach the
            ' collection.
            If CType(drow("TABLE_NAME"), String) = "dtproperties" Or CType(drow("TABLE_NAME"), String) = "syscolumns" Or _
                CType(drow("TABLE_NAME"), String) = "sysdepends" Or CType(drow("TABLE_NAME"), String) = "syscomments" Or _
                CType(drow("TABLE_NAME"), String) = "sysfilegroups" Or CType(drow("TABLE_NAME"), String) = "sysfiles" Or _
                CType(drow("TABLE_NAME"), String) = "sysfiles1" Or CType(drow("TABLE_NAME"), String) = "sysforeignkeys" Or _
                CType(drow("TABLE_NAME"), String) = "sysproperties" Or CType(drow("TABLE_NAME"), String) = "sysusers" Or _
                CType(drow("TABLE_NAME"), String) = "sysconstraints" Or CType(drow("TABLE_NAME"), String) = "syssegments" Or _
                CType(drow("TABLE_NAME"), String) = "sysdiagrams" Then
                Continue For
            End If
            ' TABLE_TYPE comes back as, for example, VIEW; lowering and trimming it makes the test
            ' match.
            If CType(drow("TABLE_TYPE"), String).ToLower().Trim() = "view" Then
                tmpTbl.IsView = True
            Else
                tmpTbl.IsView = False
            End If
            tmpTbl.TableName = CType(drow("TABLE_NAME"), String)
            retVal.Add(tmpTbl)
        Next

        Return retVal
    End Function

    Public Sub CreateLayersButtonPressed() Implements ILGSQLPlugin.CreateLayersButtonPressed
        ' Walks every control on the panel and copies each named one into its field. This is where
        ' m_DatabaseName and the credentials are set for GetTables and IsView to use.
        For Each ctl As Control In m_OptionsControl.Controls
            If ctl.Name = "SQLServerPluginTextBox1" Then m_ServerName = CType(ctl, TextBox).Text
            If ctl.Name = "SQLServerPluginTextBox2" Then m_UserName = CType(ctl, TextBox).Text
            If ctl.Name = "SQLServerPluginTextBox3" Then m_Password = CType(ctl, TextBox).Text
            If ctl.Name = "SQLServerPluginTextBox4" Then m_DatabaseName = CType(ctl, TextBox).Text
            ' Only the SQL radio button is read; Windows authentication is the case where it is
            ' unchecked.
            If ctl.Name = "SQLServerPluginRadioButton1" Then m_SQLAuthChecked = CType(ctl, RadioButton).Checked
        Next
    End Sub
End Class
