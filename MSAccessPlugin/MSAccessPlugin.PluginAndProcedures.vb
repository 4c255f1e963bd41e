' Implements the Access database plugin. The host sets OptionsControl, and then LGInitialize or
' PluginSelected puts a file-name box and a Browse button on it; PluginSelected also refills the
' box from the current user's registry. CreateLayersButtonPressed reads that box into
' m_DatabaseFileName and opens m_Connection through the Jet OLE DB provider. GetTables,
' IsAccessView and GetForeignKeys all query m_Connection, so they need that step to run first.
' CreateStoredProcedures then runs six builders per table; each writes a readable copy to the
' output stream and passes the same query text to CreateProcedure, while LGDestroy saves the file
' name and closes the connection.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System
Imports System.Windows.Forms
Imports LGInterfaces
Imports Microsoft.Win32

Partial Public Class MSAccessPlugin
    Implements ILGSQLPlugin
    Implements ILGCSPlugin
    Implements ILGVBPlugin

    Protected Function GetVBType(ByVal SQLType As String) As String
        ' The string overload first turns the SQL type name into an OleDbType with GetOLEType,
        ' then lets the enum overload choose the name, so both entry points map types in the same
        ' way.
        Return GetVBType(GetOLEType(SQLType))
    End Function

    ''' <summary>
    ''' Maps a provider type to a VB type name by testing groups of OleDbType values in order; any
    ''' value not listed, such as Variant or IDispatch, falls through to "Object".
    ''' </summary>
    Protected Function GetVBType(ByVal TypeName As OleDbType) As String

        If TypeName = OleDbType.BigInt Then
            Return "Int64"
        ElseIf TypeName = OleDbType.VarBinary Or TypeName = OleDbType.Binary Or TypeName = OleDbType.LongVarBinary Then
            Return "Byte()"
        ElseIf TypeName = OleDbType.Boolean Then
            Return "Boolean"
        ElseIf TypeName = OleDbType.BSTR Or TypeName = OleDbType.WChar Or TypeName = OleDbType.VarWChar Or _
               TypeName = OleDbType.Char Or TypeName = OleDbType.VarChar Or TypeName = OleDbType.LongVarChar Or TypeName = OleDbType.LongVarWChar Then
            Return "String"
        ElseIf TypeName = OleDbType.VarNumeric Or TypeName = OleDbType.Currency Or TypeName = OleDbType.Decimal Or TypeName = OleDbType.Numeric Then
            Return "Decimal"
        ElseIf TypeName = OleDbType.Filetime Or TypeName = OleDbType.Date Or TypeName = OleDbType.DBDate Or TypeName = OleDbType.DBTimeStamp Then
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
            Return "Integer"
        ElseIf TypeName = OleDbType.Single Then
            Return "Single"
        ElseIf TypeName = OleDbType.SmallInt Then
            Return "Int16"
        ElseIf TypeName = OleDbType.TinyInt Then
            ' TinyInt is the signed one-byte type, so it maps to SByte, while UnsignedTinyInt
            ' further down maps to Byte.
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

    Protected Function GetCSType(ByVal SQLType As String) As String
        Return GetCSType(GetOLEType(SQLType))
    End Function

    ''' <summary>
    ''' Mirrors GetVBType group for group. Only the names that differ between the languages change:
    ''' byte[], bool, string, int and byte, while the rest use the same .NET type names, e.g. Int64
    ''' or DateTime.
    ''' </summary>
    Protected Function GetCSType(ByVal TypeName As OleDbType) As String

        If TypeName = OleDbType.BigInt Then
            Return "Int64"
        ElseIf TypeName = OleDbType.VarBinary Or TypeName = OleDbType.Binary Or TypeName = OleDbType.LongVarBinary Then
            Return "byte[]"
        ElseIf TypeName = OleDbType.Boolean Then
            Return "bool"
        ElseIf TypeName = OleDbType.BSTR Or TypeName = OleDbType.WChar Or TypeName = OleDbType.VarWChar Or _
               TypeName = OleDbType.Char Or TypeName = OleDbType.VarChar Or TypeName = OleDbType.LongVarChar Or TypeName = OleDbType.LongVarWChar Then
            Return "string"
        ElseIf TypeName = OleDbType.VarNumeric Or TypeName = OleDbType.Currency Or TypeName = OleDbType.Decimal Or TypeName = OleDbType.Numeric Then
            Return "Decimal"
        ElseIf TypeName = OleDbType.Filetime Or TypeName = OleDbType.Date Or TypeName = OleDbType.DBDate Or TypeName = OleDbType.DBTimeStamp Then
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

    Private Function FixVBQuotes(ByVal oldStr As String) As String
        ' Doubles every double quote so the text can go inside a VB string literal, e.g. say "hi"
        ' becomes say ""hi"".
        Return oldStr.Replace(Chr(34), Chr(34) & Chr(34))
    End Function

    Private Function FixCSQuotes(ByVal oldStr As String) As String
        ' Backslashes are doubled before quotes are escaped; in the other order the backslash
        ' added in front of each quote would itself be doubled. Example: a\"b becomes a\\\"b.
        Return oldStr.Replace(Chr(92), Chr(92) & Chr(92)).Replace(Chr(34), Chr(92) & Chr(34))
    End Function

#Region " Layer Options "

#End Region

#Region " Implement ILGPlugin "

    Public ReadOnly Property LGTargetVersion() As String Implements ILGSQLPlugin.LGTargetVersion
        Get
            ' Assigning to the property name sets the value the Get returns.
            LGTargetVersion = "1.00"
        End Get
    End Property

    Public Property DotNetTargetVersion() As LGInterfaces.DotNetVersions Implements LGInterfaces.ILGSQLPlugin.DotNetTargetVersion
        Get
            ' Holds whatever the host last assigned; nothing in this class checks the value.
            Return m_dotNetVersion
        End Get
        Set(ByVal Value As LGInterfaces.DotNetVersions)
            m_dotNetVersion = Value
        End Set
    End Property

    Public ReadOnly Property PluginName() As String Implements ILGSQLPlugin.PluginName
        Get
            PluginName = "Microsoft Access Plugin"
        End Get
    End Property


    Public ReadOnly Property PluginVersion() As String Implements ILGSQLPlugin.PluginVersion
        Get
            PluginVersion = "1.00"
        End Get
    End Property

    Public ReadOnly Property FriendlyName() As String Implements ILGSQLPlugin.FriendlyName
        Get
            Return "Microsoft Access Plugin"
        End Get
    End Property

#End Region

#Region " SQL Implement ILGSQLPlugin "
    Public ReadOnly Property DatabaseName() As String Implements ILGSQLPlugin.DatabaseName
        Get
            ' Only CreateLayersButtonPressed and GetConnectionString update m_DatabaseFileName, so
            ' before either runs this returns the field's starting value.
            DatabaseName = m_DatabaseFileName
        End Get

    End Property

    Public ReadOnly Property IsPrimaryKeyIdentity(ByVal TableName As String) As Boolean Implements ILGSQLPlugin.IsPrimaryKeyIdentity
        Get
            ' Asks whether the column GetPrimaryKey names for the table is an identity field; the
            ' table's key must be known for the answer to mean anything.
            Return IsIdentityField(TableName, GetPrimaryKey(TableName))
        End Get
    End Property

    Public ReadOnly Property IsThereAPrimaryKey(ByVal TableName As String) As Boolean Implements ILGSQLPlugin.IsThereAPrimaryKey
        Get
            ' Returns False only when the table has no primary key and is not a view, so every
            ' view counts as having a key even without one.
            If (HasPrimaryKey(TableName) = False) AndAlso IsView(TableName) = False Then
                Return False
            End If
            Return True
        End Get
    End Property


#End Region

#Region " GUI Implement ILGPlugin "


    Public Property OptionsControl() As Control Implements ILGSQLPlugin.OptionsControl
        Get
            ' The host supplies this panel; AddGUIElements, FetchControl and GetConnectionString
            ' all read it, so it must be set before any of them runs.
            Return m_OptionsControl
        End Get
        Set(ByVal value As Control)
            m_OptionsControl = value
        End Set
    End Property

    ''' <summary>
    ''' Puts the database file box and its Browse button on the host's panel, under the names the
    ''' other members look them up by.
    ''' </summary>
    Private Sub AddGUIElements()
        Dim lbl As New Label
        lbl.Text = "Database File:"
        lbl.Location = New System.Drawing.Point(4, 7)
        lbl.Size = New System.Drawing.Size(80, 16)
        lbl.BackColor = System.Drawing.Color.Transparent
        Dim txt As New TextBox
        ' FetchControl, CreateLayersButtonPressed and GetConnectionString all find the box by this
        ' exact name, so renaming it here breaks all three.
        txt.Name = "MSAccessPluginTextBox1"
        txt.Location = New System.Drawing.Point(84, 4)
        txt.Size = New System.Drawing.Size(168, 20)
        ' BrowseButton is a single instance whose Click is wired through Handles, so each call
        ' only renames, moves and re-adds it instead of creating a new one.
        BrowseButton.Name = "BrowseButton"
        BrowseButton.Text = "..."
        BrowseButton.ToolTipText = "Browse"
        BrowseButton.Location = New System.Drawing.Point(256, 3)
        BrowseButton.Size = New System.Drawing.Size(24, 23)
        m_OptionsControl.Controls.Add(lbl)
        m_OptionsControl.Controls.Add(txt)
        m_OptionsControl.Controls.Add(BrowseButton)
    End Sub

    ''' <summary>
    ''' The control on the options panel with the given name, or Nothing.
    ''' </summary>
    Private Function FetchControl(ByVal name As String) As Control
        ' The ControlCollection string indexer returns the first child whose Name matches, or
        ' Nothing. Callers cast the result straight to TextBox, so AddGUIElements must have added
        ' the box first.
        Return m_OptionsControl.Controls(name)
    End Function

    Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim ofd As New OpenFileDialog
        ' The filter lists description and pattern in pairs, so the dialog offers *.mdb first and
        ' All Files second.
        ofd.Filter = "Access Databases (*.mdb)|*.mdb|All Files (*.*)|*.*"
        ' The box changes only when the user confirms; Cancel leaves the earlier path untouched.
        If ofd.ShowDialog() = DialogResult.OK Then CType(FetchControl("MSAccessPluginTextBox1"), TextBox).Text = ofd.FileName
    End Sub

    Public Sub LGInitialize() Implements ILGSQLPlugin.LGInitialize
        AddGUIElements()
    End Sub

    Public Sub LGDestroy() Implements ILGSQLPlugin.LGDestroy
        ' The path is saved before the connection check, so it is stored even when layers were
        ' never created.
        WriteToRegistry(RegistryHive.CurrentUser, "Software\Sample Vendor\LayerGen MMX\MSAccess Plugin\", "FileName", CType(FetchControl("MSAccessPluginTextBox1"), TextBox).Text)

        ' m_Connection is only set once Create Layers has been pressed.
        If m_Connection Is Nothing Then Exit Sub
        m_Connection.Close()
    End Sub

    Public Sub PluginSelected() Implements ILGSQLPlugin.PluginSelected
        ' Builds the panel first, because FetchControl below needs the text box to exist.
        AddGUIElements()

        Dim ret As String = ""
        ' Reads the path saved by LGDestroy under the same key and value name, so the last
        ' database used comes back when the plugin is chosen again.
        Dim FileName As String = RegValue(RegistryHive.CurrentUser, "Software\Sample Vendor\LayerGen MMX\MSAccess Plugin\", "FileName", ret)
        CType(FetchControl("MSAccessPluginTextBox1"), TextBox).Text = FileName

    End Sub


#End Region

#Region " SQL Implement ILGSQLPlugin "

    Private Function IsView(ByVal TableName As String) As Boolean
        ' Delegates to IsAccessView, which reloads the table schema on every call.
        Return IsAccessView(TableName)
    End Function

    Public Function GetTables() As LGInterfaces.LGTableCollection Implements LGInterfaces.ILGSQLPlugin.GetTables
        Dim t As New LGTableCollection
        Dim schemaTable As New DataTable
        Dim Done As Boolean = False

        ' The four restriction values are catalog, schema, table name and table type; only the
        ' type is fixed, so this call returns every base table.
        schemaTable = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
               New Object() {Nothing, Nothing, Nothing, "Table"})

        ' With no primary key set on schemaTable, Merge appends the view rows after the table
        ' rows.
        schemaTable.Merge(m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
               New Object() {Nothing, Nothing, Nothing, "View"}))

        ' Each pass scans from the start and removes only the first row whose name starts with
        ' sp_, ignoring case, then starts over. Removal shifts the later rows and shrinks the
        ' count the loop used. Example: rows A, sp_x, sp_y, B take three passes; the third removes
        ' nothing and ends the loop.
        While Done = False
            Dim count As Integer = schemaTable.Rows.Count

            Dim Removed As Boolean = False

            For i As Integer = 0 To count - 1 Step 1
                If CStr(schemaTable.Rows(i).Item("TABLE_NAME")).StartsWith("sp_", StringComparison.CurrentCultureIgnoreCase) = True Then
                    schemaTable.Rows.RemoveAt(i)
                    Removed = True
                    Exit For
                End If
            Next

            If Removed Then
                Removed = False
            Else
                Removed = False
                Done = True
            End If
        End While


        For Each row As DataRow In schemaTable.Rows
            Dim newTable As New LGTable

            ' IsAccessView queries the schema again for each row, so this costs two schema calls
            ' per table on top of the two above.
            newTable.IsView = IsAccessView(row.Item("TABLE_NAME"))

            ' Option Strict Off lets the Object from Item be assigned to the string property
            ' without a cast.
            newTable.TableName = row.Item("TABLE_NAME")
            t.Add(newTable)
        Next
        Return t

    End Function

    Public Sub AutoInsertProcedures(ByVal Procedures As String) Implements ILGSQLPlugin.AutoInsertProcedures

    End Sub

#End Region

#Region " Get Fields "

    ''' <summary>
    ''' Repeats the fetch and sp_ filtering of GetTables but returns the raw rows, so IsAccessView
    ''' can read TABLE_TYPE.
    ''' </summary>
    Private Function GetTablesDataTable() As DataTable

        Dim schemaTable As New DataTable
        Dim Done As Boolean = False

        schemaTable = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
               New Object() {Nothing, Nothing, Nothing, "Table"})

        schemaTable.Merge(m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, _
               New Object() {Nothing, Nothing, Nothing, "View"}))

        While Done = False
            Dim count As Integer = schemaTable.Rows.Count

            Dim Removed As Boolean = False

            For i As Integer = 0 To count - 1 Step 1
                If CStr(schemaTable.Rows(i).Item("TABLE_NAME")).StartsWith("sp_", StringComparison.CurrentCultureIgnoreCase) = True Then
                    schemaTable.Rows.RemoveAt(i)
                    Removed = True
                    Exit For
                End If
            Next

            If Removed Then
                Removed = False
            Else
                Removed = False
                Done = True
            End If
        End While

        Return schemaTable
    End Function

#Region " Access "
    Private Function IsAccessView(ByVal TableName As String) As Boolean

        Dim t As DataTable = GetTablesDataTable()
        For Each row As DataRow In t.Rows
            ' Names are compared trimmed and in upper case on both sides, so " orders" matches
            ' "ORDERS".
            If CStr(row.Item("TABLE_NAME")).ToUpper.Trim = TableName.Trim.ToUpper Then
                ' The first row whose name matches decides the result; a name that matches no row
                ' gives False below.
                If CStr(row.Item("TABLE_TYPE")).ToUpper.Trim = "VIEW" Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return False

    End Function
#End Region


#End Region

#Region " Create Layers Form "

    Public Sub CreateLayersButtonPressed() Implements ILGSQLPlugin.CreateLayersButtonPressed

        ' Copies the path from the text box; if no control has that name, m_DatabaseFileName keeps
        ' its earlier value.
        For Each ctrl As Control In m_OptionsControl.Controls
            If ctrl.Name = "MSAccessPluginTextBox1" Then
                m_DatabaseFileName = CType(ctrl, TextBox).Text
            End If
        Next

        ' Every press closes the previous connection, then creates and opens a new one from the
        ' current file name.
        If Not m_Connection Is Nothing Then m_Connection.Close()
        ' m_Connection is replaced before Open, so if Open throws, the field holds the new,
        ' unopened connection rather than the closed one.
        m_Connection = New OleDbConnection(GetConnectionString)
        m_Connection.Open()
    End Sub

    ''' <summary>
    ''' Builds a query that selects every field of the table. Example: table T with fields ID and
    ''' Name gives SELECT T.ID, T.Name, a line break, then FROM T, saved as spTGetAll. The fc =
    ''' FieldCount test leaves the comma off the last field.
    ''' </summary>
    Protected Sub CreateStoredProcedureGetAll(ByVal outfile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        Dim FieldCount As Integer = Fields.Count
        Dim fc As Integer
        Dim QueryText As String = ""
        outfile.WriteLine("")
        ' The output file gets a readable copy, while QueryText holds the text passed to
        ' CreateProcedure. Both must be built in step.
        outfile.Write("SELECT ")
        QueryText = QueryText & "SELECT "
        Dim FieldName As String
        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName
            If fc = FieldCount Then
                outfile.Write(TableName & "." & FieldName)
                QueryText = QueryText & TableName & "." & FieldName
            Else
                outfile.Write(TableName & "." & FieldName & ", ")
                QueryText = QueryText & TableName & "." & FieldName & ", "
            End If
        Next
        ' QueryText uses vbCrLf while the file uses the writer's NewLine, so line breaks in the two
        ' copies can differ.
        QueryText = QueryText & vbCrLf & "FROM " & TableName
        outfile.Write(outfile.NewLine)
        outfile.WriteLine("FROM " & TableName)
        outfile.WriteLine("")

        ' The saved query name is sp, then the table name, then GetAll, so it does not start with
        ' sp_ unless the table name starts with an underscore.
        CreateProcedure("sp" & TableName & "GetAll", QueryText)
    End Sub

#Region " Insert "

    ''' <summary>
    ''' Names every field before FROM and limits the delete to one row by the primary key. Example:
    ''' T with ID and Name gives DELETE T.ID, T.Name FROM T WHERE (((T.ID)=['ID'])); saved as
    ''' spTDelete.
    ''' </summary>
    Protected Sub CreateStoredProcedureDelete(ByVal outfile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        Dim FieldCount As Integer = Fields.Count
        Dim fc As Integer

        Dim QueryText As String = ""
        QueryText = "DELETE "

        outfile.WriteLine("")
        outfile.Write("DELETE ")

        Dim FieldName As String
        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName
            If fc = FieldCount Then
                outfile.Write(TableName & "." & FieldName)
                QueryText = QueryText & TableName & "." & FieldName
            Else
                outfile.Write(TableName & "." & FieldName & ", ")
                QueryText = QueryText & TableName & "." & FieldName & ", "
            End If
        Next
        outfile.Write(outfile.NewLine)
        outfile.WriteLine("FROM " & TableName)
        ' Jet treats a bracketed name that is not a column, such as ['ID'], as a query parameter,
        ' so the key value is supplied when the saved query runs.
        QueryText = QueryText & vbCrLf & "FROM " & TableName & vbCrLf & "WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));"
        outfile.WriteLine("WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));")
        outfile.WriteLine("")
        CreateProcedure("sp" & TableName & "Delete", QueryText)


    End Sub

    Protected Sub CreateStoredProcedureInsert(ByVal Outputfile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        ' Identity fields get their values from the database, so they are left out of both lists.
        Dim FieldCount As Integer = Fields.Count
        ' The lists end at the last field that is not an identity field.
        Do While FieldCount > 1 AndAlso IsIdentityField(TableName, Fields.LGField(FieldCount - 1).FieldName)
            FieldCount -= 1
        Loop

        Dim fc As Integer
        Dim QueryText As String = "INSERT INTO " & TableName & " ("

        Outputfile.Write("INSERT INTO " & TableName & " (")
        Dim FieldName As String
        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName
            ' Identity fields earlier in the list are skipped here instead, because trimming only
            ' removes them from the end.
            If IsIdentityField(TableName, FieldName) Then Continue For
            If fc = FieldCount Then
                QueryText = QueryText & FieldName & " )" & vbCrLf
                Outputfile.WriteLine(FieldName & " )")
            Else
                Outputfile.Write(FieldName & ", ")
                QueryText = QueryText & FieldName & ", "
            End If
        Next

        Outputfile.Write("SELECT ")
        QueryText = QueryText & "SELECT "
        ' The second list pairs each parameter with its column, e.g. INSERT INTO T (Name, Age )
        ' SELECT ['Name'] AS Name, ['Age'] AS Age; saved as spTInsert.
        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName
            If IsIdentityField(TableName, FieldName) Then Continue For
            If fc = FieldCount Then
                QueryText = QueryText & "['" & FieldName & "'] AS " & FieldName & ";"
                Outputfile.WriteLine("['" & FieldName & "'] AS " & FieldName & ";")
            Else
                Outputfile.Write("['" & FieldName & "'] AS " & FieldName & ", ")
                QueryText = QueryText & "['" & FieldName & "'] AS " & FieldName & ", "
            End If
        Next

        Outputfile.WriteLine("")
        Outputfile.WriteLine("")
        Outputfile.WriteLine("")
        Outputfile.WriteLine("")

        CreateProcedure("sp" & TableName & "Insert", QueryText)


    End Sub

#End Region

#Region " Update "

    Protected Sub CreateStoredProcedureUpdate(ByVal OutputFile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        Dim FieldCount As Integer = Fields.Count
        ' The SET list ends at the last field that is not an identity field.
        Do While FieldCount > 1 AndAlso IsIdentityField(TableName, Fields.LGField(FieldCount - 1).FieldName)
            FieldCount -= 1
        Loop

        Dim fc As Integer
        Dim QueryText As String = "UPDATE " & TableName & " SET "
        OutputFile.Write("UPDATE " & TableName & " SET ")
        Dim FieldName As String
        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName

            ' An identity primary key stays out of the SET list but is still used in the WHERE
            ' clause below.
            If IsIdentityField(TableName, FieldName) Then Continue For

            If fc = FieldCount Then
                OutputFile.Write(TableName & "." & FieldName & " = ['" & FieldName & "']")
                OutputFile.Write(OutputFile.NewLine)
                ' Example: T with ID (identity), Name and Age gives UPDATE T SET T.Name =
                ' ['Name'], T.Age = ['Age'], then a line break, WHERE (((T.ID)=['ID'])); saved as
                ' spTUpdate.
                QueryText = QueryText & TableName & "." & FieldName & " = ['" & FieldName & "']" & vbCrLf
            Else
                OutputFile.Write(TableName & "." & FieldName & " = ['" & FieldName & "'], ")
                QueryText = QueryText & TableName & "." & FieldName & " = ['" & FieldName & "'], "
            End If
        Next
        OutputFile.WriteLine("WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));")
        QueryText = QueryText & "WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));"
        OutputFile.WriteLine("")
        OutputFile.WriteLine("")

        CreateProcedure("sp" & TableName & "Update", QueryText)


    End Sub

#End Region

#Region " Select "

    ''' <summary>
    ''' Same field list as GetAll, filtered by the primary key parameter and saved as sp, the table
    ''' name, then Select.
    ''' </summary>
    Protected Sub CreateStoredProcedureSelect(ByVal OutputFile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        Dim FieldCount As Integer = Fields.Count
        Dim fc As Integer
        Dim QueryText As String = ""
        QueryText = QueryText & "SELECT "
        OutputFile.WriteLine("")
        OutputFile.Write("SELECT ")

        Dim FieldName As String

        For fc = 1 To FieldCount Step 1
            FieldName = Fields.LGField(fc - 1).FieldName
            If fc = FieldCount Then
                OutputFile.Write(TableName & "." & FieldName)
                ' The + here joins two strings and binds tighter than &, so the result is the same
                ' as with & throughout.
                QueryText = QueryText + TableName & "." & FieldName
            Else
                OutputFile.Write(TableName & "." & FieldName & ", ")
                QueryText = QueryText + TableName & "." & FieldName & ", "
            End If
        Next
        OutputFile.Write(OutputFile.NewLine)
        ' The query text puts WHERE on the FROM line after a space, while the file copy writes
        ' FROM and WHERE on separate lines.
        QueryText = QueryText & vbCrLf & "FROM " & TableName & " "
        OutputFile.WriteLine("FROM " & TableName)
        OutputFile.WriteLine("WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));")
        QueryText = QueryText & "WHERE (((" & TableName & "." & PrimaryKey & ")=['" & PrimaryKey & "']));"
        OutputFile.WriteLine("")

        CreateProcedure("sp" & TableName & "Select", QueryText)

    End Sub

#End Region

#Region " Select By Foreign Key "

    Protected Sub CreateStoredProcedureFKs(ByVal Outputfile As System.IO.StreamWriter, ByVal Fields As LGFieldCollection, ByVal TableName As String, ByVal PrimaryKey As String)
        Dim fkeycount As Integer = 0
        Dim FieldCount As Integer = Fields.Count
        Dim Tables As New DataTable
        Dim fc As Integer
        Dim QueryText As String = ""
        ' Holds only the foreign key rows whose FK table is this table; with none, the builder
        ' writes nothing and saves no query.
        Tables = GetForeignKeys(TableName)

        If Tables.Rows.Count = 0 Then
            Exit Sub
        End If

        Outputfile.WriteLine("")

        ' Builds one saved query per foreign key row, named after the foreign key column,
        ' and writes a matching copy to the output file.
        While fkeycount < Tables.Rows.Count

            Outputfile.Write("SELECT ")
            QueryText = "SELECT "

            Dim FieldName As String

            ' Each foreign key row gets the full field list again, because QueryText is reset to
            ' SELECT at the top of every pass.
            For fc = 1 To FieldCount Step 1
                FieldName = Fields.LGField(fc - 1).FieldName
                If fc = FieldCount Then
                    Outputfile.Write(TableName & "." & FieldName)
                    QueryText = QueryText & TableName & "." & FieldName
                Else
                    Outputfile.Write(TableName & "." & FieldName & ", ")
                    QueryText = QueryText & TableName & "." & FieldName & ", "
                End If
            Next
            QueryText = QueryText & vbCrLf
            Outputfile.Write(Outputfile.NewLine)
            Outputfile.WriteLine("FROM " & TableName)
            ' The WHERE column is not prefixed with the table name. Example: Orders with foreign
            ' key column CustomerID filters on (((CustomerID)=['CustomerID'])) and is saved as
            ' spOrdersGetByCustomerID.
            QueryText = QueryText & "FROM " & TableName & " WHERE (((" & Tables.Rows(fkeycount).Item("FKCOLUMN_NAME") & ")=['" & Tables.Rows(fkeycount).Item("FKCOLUMN_NAME") & "']));"
            QueryText = QueryText & vbCrLf

            ' The query is saved before the file copy's WHERE line is written, so an exception
            ' from CreateProcedure leaves that copy without its WHERE.
            CreateProcedure("sp" & TableName & "GetBy" & Tables.Rows(fkeycount).Item("FKCOLUMN_NAME"), QueryText)

            Outputfile.WriteLine("WHERE (((" & Tables.Rows(fkeycount).Item("FKCOLUMN_NAME") & ")=['" & Tables.Rows(fkeycount).Item("FKCOLUMN_NAME") & "']));")
            Outputfile.WriteLine("")
            fkeycount = fkeycount + 1
        End While

    End Sub

#End Region

    ''' <summary>
    ''' Runs the six builders in a fixed order, which sets the order of the sections in outfile.
    ''' GetFields and GetPrimaryKey are called again for each builder rather than once per table.
    ''' </summary>
    Public Sub CreateStoredProcedures(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String, ByVal AutoInsert As Boolean, ByVal FalseErase As Boolean, ByVal FalseEraseField As String) Implements LGInterfaces.ILGSQLPlugin.CreateStoredProcedures


        CreateStoredProcedureGetAll(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))

        CreateStoredProcedureDelete(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))

        CreateStoredProcedureInsert(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))

        CreateStoredProcedureUpdate(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))

        CreateStoredProcedureSelect(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))

        CreateStoredProcedureFKs(outfile, GetFields(TableName), TableName, GetPrimaryKey(TableName))


    End Sub

    Protected Function GetForeignKeys(ByVal TableName As String) As DataTable
        Dim schemaTable As New DataTable
        Dim schemaTable2 As New DataTable
        ' All four restrictions are Nothing, so every foreign key in the database is returned and
        ' filtered in the loop below.
        schemaTable = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, _
               New Object() {Nothing, Nothing, Nothing, Nothing})

        ' Column names are copied without underscores; CreateStoredProcedureFKs reads
        ' FKCOLUMN_NAME from this table.
        schemaTable2.Columns.Add("PKTABLE_NAME")
        schemaTable2.Columns.Add("PKCOLUMN_NAME")
        schemaTable2.Columns.Add("FKTABLE_NAME")
        schemaTable2.Columns.Add("FKCOLUMN_NAME")
        For Each fkrow As DataRow In schemaTable.Rows
            ' The table name is trimmed but the schema value is not, and the = comparison is
            ' case-sensitive. A table stored as Orders is therefore not matched by orders.
            If CStr(fkrow.Item("FK_TABLE_NAME")).ToString = TableName.Trim Then
                Dim newFK As DataRow = schemaTable2.NewRow
                newFK.Item("PKTABLE_NAME") = fkrow.Item("PK_TABLE_NAME")
                newFK.Item("PKCOLUMN_NAME") = fkrow.Item("PK_COLUMN_NAME")
                newFK.Item("FKTABLE_NAME") = fkrow.Item("FK_TABLE_NAME")
                newFK.Item("FKCOLUMN_NAME") = fkrow.Item("FK_COLUMN_NAME")
                schemaTable2.Rows.Add(newFK)
            End If
        Next

        Return schemaTable2

    End Function

#Region " Connection string "

    Private Function GetConnectionString() As String
        ' Refreshes m_DatabaseFileName from the text box on every call, so the string always
        ' reflects what is typed now.
        For Each ctrl As Control In m_OptionsControl.Controls
            If ctrl.Name = "MSAccessPluginTextBox1" Then
                m_DatabaseFileName = CType(ctrl, TextBox).Text
            End If
        Next

        ' The path is wrapped in double quotes so spaces or semicolons in it do not split the
        ' connection string; e.g. My Db.mdb becomes Data Source="My Db.mdb".
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Chr(34) & m_DatabaseFileName & Chr(34)
    End Function

    Private Function GetConnection() As OleDbConnection

        ' Assigning to the function name sets the return value; the connection is created but not
        ' opened, so the caller must open it.
        GetConnection = New OleDbConnection
        GetConnection.ConnectionString = GetConnectionString()

    End Function

#End Region

#End Region

End Class
