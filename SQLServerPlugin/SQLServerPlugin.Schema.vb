' Reads SQL Server schema metadata for the plugin and writes one piece of generated Visual Basic
' data-access code. Every database call builds a fresh SqlConnection from GetConnectionString.
' That method pulls the server, credentials, database and authentication mode out of named
' controls in m_OptionsControl, so those controls must hold current values before any schema
' method runs. Column lists come from the system procedure sp_columns and become LGField objects
' whose OleDbType comes from GetOLEType. The primary-key helpers combine sp_pkeys with GetFields,
' and each LGTable overload passes the table's TableName to the matching String version.
Imports System.Collections.Generic
Imports LGInterfaces
Imports LGInterfaces.LGUtilities
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class SQLServerPlugin
    Implements ILGCSPlugin, ILGVBPlugin, ILGSQLPlugin

    'Protected Methods
    Protected Function GetForeignKeys(ByVal TableName As String) As DataTable
        ' Runs sp_fkeys with only the foreign-key table name set. The result therefore lists the
        ' key columns of foreign keys declared on TableName, whatever table they reference.
        ' Tables(0) is returned as filled, with no filtering.
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        ' The connection is left closed on purpose. SqlDataAdapter.Fill opens a closed connection
        ' itself and closes it again afterwards, which is why none of the query methods here call
        ' Open.
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_fkeys"
        cmd.Parameters.Add("@fktable_name", SqlDbType.NVarChar)
        cmd.Parameters("@fktable_name").Value = TableName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)
        Return ds.Tables(0)

    End Function

    ''' <summary>
    ''' Refreshes m_ServerName, m_UserName, m_Password, m_DatabaseName and m_SQLAuthChecked from
    ''' controls matched by Name, then builds the string from those fields. If a control with one of
    ''' these names is not in m_OptionsControl, its field keeps whatever value it held before.
    ''' </summary>
    Private Function GetConnectionString() As String
        Dim connstr As String = ""
        For Each ctl As Control In m_OptionsControl.Controls
            If ctl.Name = "SQLServerPluginTextBox1" Then
                m_ServerName = CType(ctl, TextBox).Text
            End If
            If ctl.Name = "SQLServerPluginTextBox2" Then
                m_UserName = CType(ctl, TextBox).Text
            End If
            If ctl.Name = "SQLServerPluginTextBox3" Then
                m_Password = CType(ctl, TextBox).Text
            End If
            If ctl.Name = "SQLServerPluginTextBox4" Then
                m_DatabaseName = CType(ctl, TextBox).Text
            End If
            If ctl.Name = "SQLServerPluginRadioButton1" Then
                m_SQLAuthChecked = CType(ctl, RadioButton).Checked
            End If
        Next
        ' With SQL authentication each value is wrapped in double quotes. For example, server db1
        ' and database Sales give server="db1";database="Sales"; followed by the quoted UID and
        ' Password. Otherwise Trusted_Connection=Yes requests Windows authentication.
        If m_SQLAuthChecked = True Then
            connstr = "server=""" & m_ServerName & """;database=""" & m_DatabaseName & """;"
            connstr = connstr & "UID=""" & m_UserName & """;Password=""" & m_Password & """;"
        Else
            connstr = "server=""" & m_ServerName & """;database=""" & m_DatabaseName & """;"
            connstr = connstr & "Trusted_Connection=Yes;"
        End If
        Return connstr
    End Function

    ''' <summary>
    ''' Returns a new, unopened SqlConnection on each call; assigning to the function name sets the
    ''' return value. Callers therefore never share a connection.
    ''' </summary>
    Private Function GetConnection() As SqlConnection
        Dim connstr As String = GetConnectionString()
        GetConnection = New SqlConnection
        GetConnection.ConnectionString = connstr
    End Function

    ''' <summary>
    ''' Lists every column of tablename through sp_columns and compares each COLUMN_NAME with
    ''' fieldname. sp_columns reports identity columns with a TYPE_NAME such as "int identity", so a
    ''' lower-cased " identity" suffix marks the match. Returns False when the column is absent or
    ''' is not an identity.
    ''' </summary>
    Public Function IsIdentityField(ByVal tablename As String, ByVal fieldname As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_columns"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = tablename

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)
        For Each dbr As DataRow In ds.Tables(0).Rows
            If CType(dbr.Item("COLUMN_NAME"), String) = fieldname Then
                If CType(dbr.Item("TYPE_NAME"), String).ToLower.EndsWith(" identity") Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Asks sp_columns for the single named column and reads TYPE_NAME from Rows(0), then
    ''' normalises its casing through SQLCaseFix. Rows(0) is read without a check, so the column
    ''' must exist.
    ''' </summary>
    Protected Function GetSQLType(ByVal TableName As String, ByVal FieldName As String) As String
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter
        Dim sqltype As String

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_columns"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName
        cmd.Parameters.Add("@column_name", SqlDbType.NVarChar)
        cmd.Parameters("@column_name").Value = FieldName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)
        sqltype = CType(ds.Tables(0).Rows(0).Item("TYPE_NAME"), String)
        ' Removing nine characters from the first space drops the " identity" suffix. For example,
        ' "bigint identity" has its space at index 6, so Remove(6, 9) leaves "bigint". ProperCase
        ' turns that into "Bigint", and SQLCaseFix returns "BigInt".
        If sqltype.EndsWith("identity", StringComparison.CurrentCultureIgnoreCase) Then
            Return SQLCaseFix(StrConv(sqltype.Remove(sqltype.IndexOf(" "), 9), VbStrConv.ProperCase))
        Else
            Return SQLCaseFix(StrConv(sqltype, VbStrConv.ProperCase))
        End If
    End Function

    ''' <summary>
    ''' Lower-cases and trims the input first, so the ProperCase step done by GetSQLType has no
    ''' effect on the result. Both numeric and decimal yield "Decimal". Any unlisted name comes back
    ''' lower-cased and trimmed, for example "XML " becomes "xml".
    ''' </summary>
    Private Function SQLCaseFix(ByVal SQLObject As String) As String
        SQLObject = SQLObject.ToLower.Trim
        If SQLObject = "bigint" Then
            Return "BigInt"
        ElseIf SQLObject = "binary" Then
            Return "Binary"
        ElseIf SQLObject = "bit" Then
            Return "Bit"
        ElseIf SQLObject = "char" Then
            Return "Char"
        ElseIf SQLObject = "date" Then
            Return "Date"
        ElseIf SQLObject = "datetime" Then
            Return "DateTime"
        ElseIf SQLObject = "datetime2" Then
            Return "DateTime2"
        ElseIf SQLObject = "decimal" Or SQLObject = "numeric" Then
            Return "Decimal"
        ElseIf SQLObject = "float" Then
            Return "Float"
        ElseIf SQLObject = "image" Then
            Return "Image"
        ElseIf SQLObject = "int" Then
            Return "Int"
        ElseIf SQLObject = "money" Then
            Return "Money"
        ElseIf SQLObject = "nchar" Then
            Return "NChar"
        ElseIf SQLObject = "ntext" Then
            Return "NText"
        ElseIf SQLObject = "nvarchar" Then
            Return "NVarChar"
        ElseIf SQLObject = "real" Then
            Return "Real"
        ElseIf SQLObject = "smalldatetime" Then
            Return "SmallDateTime"
        ElseIf SQLObject = "smallint" Then
            Return "SmallInt"
        ElseIf SQLObject = "smallmoney" Then
            Return "SmallMoney"
        ElseIf SQLObject = "text" Then
            Return "Text"
        ElseIf SQLObject = "time" Then
            Return "Time"
        ElseIf SQLObject = "timestamp" Then
            Return "TimeStamp"
        ElseIf SQLObject = "tinyint" Then
            Return "TinyInt"
        ElseIf SQLObject = "uniqueidentifier" Then
            Return "UniqueIdentifier"
        ElseIf SQLObject = "varbinary" Then
            Return "VarBinary"
        ElseIf SQLObject = "varchar" Then
            Return "VarChar"
        ElseIf SQLObject = "variant" Then
            Return "Variant"
        Else
            Return SQLObject
        End If
    End Function

    ''' <summary>
    ''' Uses only the table's name; the rest of the LGTable is not consulted.
    ''' </summary>
    Public Function GetFields(ByVal Table As LGTable) As LGFieldCollection
        Return GetFields(Table.TableName)
    End Function

    ''' <summary>
    ''' Executes Procedure as plain SQL text on its own connection. Unlike the adapter-based
    ''' queries, ExecuteNonQuery needs an open connection, so Open is called here and Close
    ''' afterwards.
    ''' </summary>
    Private Sub AutoInsertWrite(ByVal Procedure As String)
        Dim connstr As String
        Dim cmd As New SqlCommand
        Dim conn As SqlConnection
        connstr = GetConnectionString()
        conn = New SqlConnection
        conn.ConnectionString = connstr
        cmd.CommandType = CommandType.Text
        cmd.Connection = conn
        cmd.CommandText = Procedure
        conn.Open()
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub

    Public Sub AutoInsertProcedures(ByVal Procedures As String) Implements LGInterfaces.ILGSQLPlugin.AutoInsertProcedures

    End Sub

    ''' <summary>
    ''' Reads the MS_Description extended property of one column of a dbo table through
    ''' fn_listextendedproperty, passing the table and column as parameters.
    ''' </summary>
    Public Function GetFieldDescription(ByVal TableName As String, ByVal FieldName As String) As String
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.Text
        cmd.Connection = GetConnection()
        cmd.CommandText = "SELECT * FROM ::fn_listextendedproperty ('MS_Description','user','dbo','table',@table_name,'column',@column_name)"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName
        cmd.Parameters.Add("@column_name", SqlDbType.NVarChar)
        cmd.Parameters("@column_name").Value = FieldName
        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)

        ' No result set or no row means the column has no description, and both cases return ""
        ' rather than Nothing. Otherwise the sql_variant value column is converted to String.
        If ds.Tables.Count = 0 Then
            Return ""
        End If

        If ds.Tables(0).Rows.Count = 0 Then
            Return ""
        End If

        Return CType(ds.Tables(0).Rows(0).Item("value"), String)
    End Function

    ''' <summary>
    ''' Uses sp_columns_rowset, whose rows carry an IS_COMPUTED flag. A missing result set or an
    ''' unknown column returns False instead of failing.
    ''' </summary>
    Public Function IsComputedField(ByVal TableName As String, ByVal FieldName As String) As Boolean
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_columns_rowset"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName
        cmd.Parameters.Add("@column_name", SqlDbType.NVarChar)
        cmd.Parameters("@column_name").Value = FieldName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)

        If ds.Tables.Count = 0 Then
            Return False
        End If

        If ds.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Return CType(ds.Tables(0).Rows(0).Item("IS_COMPUTED"), Boolean)

    End Function

    ''' <summary>
    ''' Builds one LGField per row that sp_columns returns for TableName, in the order the procedure
    ''' returns them. An unknown table yields an empty collection, because sp_columns then returns
    ''' no rows.
    ''' </summary>
    Public Function GetFields(ByVal TableName As String) As LGFieldCollection
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_columns"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)


        Dim fields As New LGFieldCollection

        For Each dbr As DataRow In ds.Tables(0).Rows
            Dim field As New LGField
            field.FieldName = CType(dbr.Item("COLUMN_NAME"), String)
            field.FieldLength = CType(dbr.Item("LENGTH"), UInteger)
            ' TYPE_NAME is passed unchanged, including any " identity" suffix, because GetOLEType
            ' strips that suffix itself.
            field.FieldType = GetOLEType(CType(dbr.Item("TYPE_NAME"), String))
            ' Converting a value such as DBNull to UInteger throws. The empty Catch then leaves
            ' the field's default precision or scale, so one column cannot abort the whole list.
            Try
                field.FieldPrecision = CType(dbr.Item("PRECISION"), UInteger)
            Catch ex As Exception

            End Try
            Try
                field.FieldScale = CType(dbr.Item("SCALE"), UInteger)
            Catch ex As Exception

            End Try
            fields.Add(field)
        Next
        Return fields
    End Function

    ''' <summary>
    ''' Lower-cases TypeName and, when it ends in " identity", keeps only the text before the first
    ''' space, so "bigint identity" maps like "bigint" to OleDbType.BigInt. All date and datetime
    ''' variants map to DBTimeStamp, timestamp maps to Binary, and any unlisted name such as "xml"
    ''' returns OleDbType.IUnknown.
    ''' </summary>
    Private Function GetOLEType(ByVal TypeName As String) As System.Data.OleDb.OleDbType
        TypeName = TypeName.ToLower
        If TypeName.Trim.EndsWith(" identity") Then
            TypeName = TypeName.Substring(0, TypeName.IndexOf(" "))
        End If

        If TypeName = "int" Or TypeName = "int identity" Then
            Return OleDbType.Integer
        ElseIf TypeName = "char" Then
            Return OleDbType.Char
        ElseIf TypeName = "nchar" Then
            Return OleDbType.WChar
        ElseIf TypeName = "nvarchar" Then
            Return OleDbType.VarWChar
        ElseIf TypeName = "varchar" Then
            Return OleDbType.VarChar
        ElseIf TypeName = "smalldatetime" Or TypeName = "datetime" Or TypeName = "date" Or TypeName = "datetime2" Then
            Return OleDbType.DBTimeStamp
        ElseIf TypeName = "bit" Then
            Return OleDbType.Boolean
        ElseIf TypeName = "real" Then
            Return OleDbType.Single
        ElseIf TypeName = "money" Or TypeName = "smallmoney" Then
            Return OleDbType.Currency
        ElseIf TypeName = "numeric" Or TypeName = "decimal" Then
            Return OleDbType.Decimal
        ElseIf TypeName = "float" Then
            Return OleDbType.Double
        ElseIf TypeName = "bigint" Then
            Return OleDbType.BigInt
        ElseIf TypeName = "binary" Or TypeName = "timestamp" Then
            Return OleDbType.Binary
        ElseIf TypeName = "varbinary" Then
            Return OleDbType.VarBinary
        ElseIf TypeName = "sql_variant" Then
            Return OleDbType.Variant
        ElseIf TypeName = "time" Then
            Return OleDbType.DBTime
        ElseIf TypeName = "tinyint" Then
            Return OleDbType.TinyInt
        ElseIf TypeName = "uniqueidentifier" Then
            Return OleDbType.Guid
        ElseIf TypeName = "image" Then
            Return OleDbType.LongVarBinary
        ElseIf TypeName = "text" Then
            Return OleDbType.LongVarChar
        ElseIf TypeName = "ntext" Then
            Return OleDbType.LongVarWChar
        ElseIf TypeName = "smallint" Then
            Return OleDbType.SmallInt
        ElseIf TypeName = "sql_variant" Then
            Return OleDbType.Variant
        Else
            Return OleDbType.IUnknown
        End If
    End Function

    'checks for key
    Protected Function HasPrimaryKey(ByVal TableName As String) As Boolean
        ' Returns True when sp_pkeys returns at least one key column for TableName. A table
        ' without a primary key gives an empty result and False.
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_pkeys"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)

        If ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            End If
        End If

        Return False
    End Function

    Protected Function GetPrimaryKey(ByVal TableName As String) As String
        ' Returns COLUMN_NAME from the first sp_pkeys row only, so a composite key yields just one
        ' of its column names. When there is no key, Rows(0) throws and the Catch turns that into
        ' Nothing.
        Dim cmd As New SqlCommand
        Dim Table As DataTable = Nothing
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = GetConnection()
        cmd.CommandText = "sp_pkeys"
        cmd.Parameters.Add("@table_name", SqlDbType.NVarChar)
        cmd.Parameters("@table_name").Value = TableName

        da = New SqlDataAdapter
        da.SelectCommand = cmd
        da.Fill(ds)
        Try
            Return CType(ds.Tables(0).Rows(0).Item("COLUMN_NAME"), String)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Protected Function GetPrimaryKeyType(ByVal TableName As String) As OleDbType
        ' Looks up the key name and then scans GetFields for a field with that name, which takes
        ' two database round trips. With no key the name is Nothing, which compares equal only to
        ' an empty field name, so OleDbType.Empty is normally returned.
        Dim PrimaryKey As String
        Dim fields As LGFieldCollection

        PrimaryKey = GetPrimaryKey(TableName)

        fields = GetFields(TableName)
        For Each fld As LGField In fields
            If fld.FieldName = PrimaryKey Then
                Return fld.FieldType
            End If
        Next
        Return OleDbType.Empty
    End Function

    Protected Function GetPrimaryKeyLength(ByVal TableName As String) As UInteger
        ' Follows the same lookup as GetPrimaryKeyType but returns the field's length. The result
        ' is 0 when the table has no key or the key name matches no field.
        Dim PrimaryKey As String
        Dim fields As LGFieldCollection

        PrimaryKey = GetPrimaryKey(TableName)

        fields = GetFields(TableName)
        For Each fld As LGField In fields
            If fld.FieldName = PrimaryKey Then
                Return fld.FieldLength
            End If
        Next
        Return 0
    End Function

    Protected Function GetPrimaryKeyLength(ByVal Table As LGTable) As UInteger
        Return GetPrimaryKeyLength(Table.TableName)
    End Function

    Protected Function GetPrimaryKey(ByVal Table As LGTable) As String
        Return GetPrimaryKey(Table.TableName)
    End Function

    Protected Function GetPrimaryKeyType(ByVal Table As LGTable) As OleDbType
        Return GetPrimaryKeyType(Table.TableName)
    End Function

    Protected Function HasPrimaryKey(ByVal Table As LGTable) As Boolean
        Return HasPrimaryKey(Table.TableName)
    End Function


    ''' <summary>
    ''' Kinds of generated stored procedure; each one maps to a name suffix in
    ''' GetStoredProcedureName.
    ''' </summary>
    Private Enum ProcedureTypes
        Insert = 1
        Delete = 2
        Update = 3
        [Select] = 4
        GetAll = 5
    End Enum

    ''' <summary>
    ''' Builds "sp", then the ProperCased table name, then a suffix. ProperCase also lower-cases
    ''' every letter after the first, so "CustomerOrders" with Select gives
    ''' "spCustomerordersSelect". Update, and any value not tested explicitly, falls to the last
    ''' branch and gets "Update".
    ''' </summary>
    Private Function GetStoredProcedureName(ByVal TableName As String, ByVal ProcedureType As ProcedureTypes) As String
        If ProcedureType = ProcedureTypes.Delete Then
            Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Delete"
        ElseIf ProcedureType = ProcedureTypes.Insert Then
            Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Insert"
        ElseIf ProcedureType = ProcedureTypes.Select Then
            Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Select"
        ElseIf ProcedureType = ProcedureTypes.GetAll Then
            Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "GetAll"
        Else
            Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Update"
        End If
    End Function

    Public ReadOnly Property ILGVBPlugin_NewFileOnPartial() As Boolean Implements LGInterfaces.ILGVBPlugin.NewFileOnPartial
        Get
            ' The value is constant, independent of any option set on the plugin.
            Return True
        End Get
    End Property

    'The same options, set through ILGVBPlugin
    Private WriteOnly Property ILGVBPlugin_SuppressComments() As Boolean Implements LGInterfaces.ILGVBPlugin.SuppressComments
        Set(ByVal Value As Boolean)
            ' Each of these write-only setters only copies the host's value into its backing
            ' field, with no validation or side effect.
            m_SuppressComments = Value
        End Set
    End Property
    Private WriteOnly Property ILGVBPlugin_Encryption() As Boolean Implements LGInterfaces.ILGVBPlugin.Encryption
        Set(ByVal Value As Boolean)
            m_Encryption = Value
        End Set
    End Property
    Private WriteOnly Property ILGVBPlugin_FalseErase() As Boolean Implements LGInterfaces.ILGVBPlugin.FalseErase
        Set(ByVal Value As Boolean)
            m_FalseErase = Value
        End Set
    End Property
    Private WriteOnly Property ILGVBPlugin_FalseEraseField() As String Implements LGInterfaces.ILGVBPlugin.FalseEraseField
        Set(ByVal Value As String)
            m_FalseEraseField = Value
        End Set
    End Property
    Private WriteOnly Property ILGVBPlugin_EncryptedConnectionString() As Boolean Implements LGInterfaces.ILGVBPlugin.EncryptedConnectionString
        Set(ByVal Value As Boolean)
            m_EncryptedConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes to OutFile the source of a shared GetBySQLStatement function inside a #Region. The
    ''' emitted function runs the caller's SQL text through a SqlDataAdapter and returns the first
    ''' result table. Its body calls a GetConnectionString function, which the generated class has
    ''' to provide.
    ''' </summary>
    Public Sub DataWriteGetBySQLStatementVB(ByVal OutFile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteGetBySQLStatement
        OutFile.WriteLine("#Region ""GetBySQLStatement SubRoutine""")
        OutFile.WriteLine(vbTab & "Public Shared Function GetBySQLStatement(ByVal SQLText As String) As DataTable")
        OutFile.WriteLine(vbTab & vbTab & "Dim cmd As New SqlClient.SqlCommand")
        OutFile.WriteLine(vbTab & vbTab & "Dim ConnectionString As String = GetConnectionString()")
        OutFile.WriteLine(vbTab & vbTab & "Dim Conn As New SqlClient.SqlConnection")
        OutFile.WriteLine("")
        ' The emitted text uses both conn and Conn; Visual Basic identifiers ignore case, so both
        ' refer to the same variable.
        OutFile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString")
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.Text")
        OutFile.WriteLine(vbTab & vbTab & "cmd.Connection = Conn")
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandText = SQLText")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & "Try")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim ds As DataSet")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim da As SqlClient.SqlDataAdapter")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim Table As DataTable = Nothing")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Open()")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da = New SqlClient.SqlDataAdapter")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "ds = New DataSet()")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds)")
        OutFile.WriteLine("")
        ' The nested checks leave Table as Nothing when there is no result set or it has no rows.
        ' Code calling the generated function must therefore handle Nothing as well as a filled
        ' table.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "If ds.Tables.Count > 0 Then")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "If ds.Tables(0).Rows.Count > 0 Then")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Table = ds.Tables(0)")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "End If")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "conn.Close()")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Return Table")
        OutFile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
        ' On failure, the emitted code closes the connection before the exception is passed back
        ' to the caller.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close()")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
        OutFile.WriteLine(vbTab & vbTab & "End Try")
        OutFile.WriteLine(vbTab & vbTab & "Conn.Close()")
        OutFile.WriteLine(vbTab & "End Function")
        OutFile.WriteLine("#End Region")
        OutFile.WriteLine("")
    End Sub
End Class
