' Generates parts of a VB data layer for Access databases and reads table metadata through the
' shared OleDb connection m_Connection, which must already be open before any schema call here.
' The option setters store flags in fields, and DataWriteHeaderVB reads m_SuppressComments from
' them, so options must be set before the writers run. Column data flows GetFields →
' GetMSAccessFields → GetAccessDataType, which turns numeric type codes into lowercase names, and
' GetOLEType later maps those names back to OleDbType values. The primary key helpers combine a
' key lookup with a fresh GetFields call, so each of them queries the schema again. Stored
' procedure helpers drop and recreate Access queries by name.
#Region "Import Namespaces"
Imports System.IO
Imports System.Data.OleDb
Imports LGInterfaces
#End Region

Partial Public Class MSAccessPlugin
	Implements LGInterfaces.ILGCSPlugin
	Implements LGInterfaces.ILGVBPlugin
	Implements LGInterfaces.ILGSQLPlugin

#Region "Private Variables"
#End Region

#Region "ILG Code SQL"
	' This plugin only works with a complete database and can not split the database
	Public ReadOnly Property ILGVBPlugin_NewFileOnPartial() As Boolean Implements LGInterfaces.ILGVBPlugin.NewFileOnPartial
		Get
			' Returns True unconditionally, whatever table or option is in effect.
			Return True
		End Get
	End Property

	'Set any plugin options, you should abserve all of the options below
	Private WriteOnly Property ILGVBPlugin_SuppressComments() As Boolean Implements LGInterfaces.ILGVBPlugin.SuppressComments
		Set(value As Boolean)
			' DataWriteHeaderVB reads this flag to leave out every explanatory comment line while
			' still writing all the code lines.
			m_SuppressComments = value
		End Set
	End Property

	''' <summary>
	''' This setter and the ones below only record the value in its field; nothing is checked or
	''' acted on at set time.
	''' </summary>
	Private WriteOnly Property ILGVBPlugin_Encryption() As Boolean Implements LGInterfaces.ILGVBPlugin.Encryption
		Set(value As Boolean)
			m_Encryption = value
		End Set
	End Property

	Private WriteOnly Property ILGVBPlugin_FalseErase() As Boolean Implements LGInterfaces.ILGVBPlugin.FalseErase
		Set(value As Boolean)
			m_FalseErase = value
		End Set
	End Property

	Private WriteOnly Property ILGVBPlugin_FalseEraseField() As String Implements LGInterfaces.ILGVBPlugin.FalseEraseField
		Set(value As String)
			m_FalseEraseField = value
		End Set
	End Property

	Private WriteOnly Property ILGVBPlugin_EncryptedConnectionString() As Boolean Implements LGInterfaces.ILGVBPlugin.EncryptedConnectionString
		Set(value As Boolean)
			m_EncryptedConnectionString = value
		End Set
	End Property

	' This will create the data class header in VB.net
	Public Sub DataWriteHeaderVB(ByVal OutFile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteHeader
		'check for the Suppress Comments
		If Not m_SuppressComments Then
			' Each commentary block is guarded separately, so with suppression on, only the
			' Option, Imports, Namespace and class lines remain.
			OutFile.WriteLine("' This file was automatically created by LayerGen MMX")
			OutFile.WriteLine("")
		End If

		If Not m_SuppressComments Then
			OutFile.WriteLine("' This option will restrict explicit data type conversions")
			OutFile.WriteLine("' Its always a good idea to have this in your code")
		End If
		' Option Strict and Option Explicit are written whether or not comments are suppressed.
		OutFile.WriteLine("Option Strict On")
		If Not m_SuppressComments Then
			OutFile.WriteLine("' This option forces you to declare all variables before you use them")
			OutFile.WriteLine("' Again, this is always a good idea")
		End If
		OutFile.WriteLine("Option Explicit On")
		OutFile.WriteLine("")

		'Test for Supress comments
		If Not m_SuppressComments Then
			OutFile.WriteLine("' These lines will import the needed namespaces")
		End If
		OutFile.WriteLine("Imports Microsoft.VisualBasic")
		OutFile.WriteLine("Imports System")
		OutFile.WriteLine("Imports System.Data")
		OutFile.WriteLine("")

		If Not m_SuppressComments Then
			OutFile.WriteLine("' Declare our datalayer namespace")
		End If
		OutFile.WriteLine("Namespace DataLayer")
		OutFile.WriteLine("")
		' The region label and the class name both go through SafeVBName, so the label always
		' names the same identifier as the generated class.
		OutFile.WriteLine("#Region """ & SafeVBName(TableName) & " Class""")
		If Not m_SuppressComments Then
			OutFile.WriteLine("' Create the class, based on our table and make it Serializable()")
			OutFile.WriteLine("' Making it Serializable means that we will be able to store an instance")
			OutFile.WriteLine("' of our class in a session variable or save and load it from disk")
		End If
		' Partial classes need .NET 2.0 or later, so older targets get a plain class. The
		' namespace and class are left open here, so later output must close them.
		If m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20 Then
			OutFile.WriteLine("<Serializable()> Partial Public Class " & SafeVBName(TableName))
		Else
			OutFile.WriteLine("<Serializable()> Public Class " & SafeVBName(TableName))
		End If
		OutFile.WriteLine("")
	End Sub

	''' <summary>
	''' Writes a shared function that runs any SQL text against the generated class's connection
	''' string and returns the first result table.
	''' </summary>
	Public Sub DataWriteGetBySQLStatementVB(ByVal OutFile As IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteGetBySQLStatement
		OutFile.WriteLine("#Region ""GetBySQLStatement SubRoutine""")
		OutFile.WriteLine(vbTab & "Public Shared Function GetBySQLStatement(SQLText As String) As DataTable")
		OutFile.WriteLine(vbTab & vbTab & "Dim cmd As New OleDb.OleDbCommand")
		OutFile.WriteLine(vbTab & vbTab & "Dim ConnectionString As String = GetConnectionString()")
		OutFile.WriteLine(vbTab & vbTab & "Dim Conn As New OleDb.OleDbConnection")
		OutFile.WriteLine("")
		' The lowercase conn names the same variable as Conn, because VB identifiers are
		' case-insensitive, so the generated code still compiles.
		OutFile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString")
		OutFile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.Text")
		OutFile.WriteLine(vbTab & vbTab & "cmd.Connection = Conn")
		OutFile.WriteLine(vbTab & vbTab & "cmd.CommandText = SQLText")
		OutFile.WriteLine("")
		OutFile.WriteLine(vbTab & vbTab & "Try")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim ds As DataSet")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim da As OleDb.OleDbDataAdapter")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Dim Table As DataTable = Nothing")
		OutFile.WriteLine("")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Open()")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "da = New OleDb.OleDbDataAdapter")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd")
		OutFile.WriteLine("")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "ds = New DataSet()")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds)")
		OutFile.WriteLine("")
		' Table stays Nothing when no result set comes back or the first set has zero rows, so
		' code calling the generated function must test for Nothing rather than for an empty
		' table.
		OutFile.WriteLine(vbTab & vbTab & vbTab & "If ds.Tables.Count > 0 Then")
		OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "If ds.Tables(0).Rows.Count > 0 Then")
		OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Table = ds.Tables(0)")
		OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "End If")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "conn.Close()")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Return Table")
		' On failure the generated code closes the connection before rethrowing, so a failed query
		' does not leave it open.
		OutFile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close()")
		OutFile.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
		OutFile.WriteLine(vbTab & vbTab & "End Try")
		OutFile.WriteLine(vbTab & vbTab & "Conn.Close()")
		OutFile.WriteLine(vbTab & "End Function")
		OutFile.WriteLine("#End Region")
		OutFile.WriteLine("")
	End Sub

#Region " GetFields & GetReader & Helper Methods "
	''' <summary>
	''' The KeyInfo and SchemaOnly flags make the reader return only column metadata, so no data
	''' rows are fetched. The reader is closed before the loop so that the shared connection is free
	''' for the next command.
	''' </summary>
	Public Function IsIdentityField(ByVal tablename As String, ByVal fieldname As String) As Boolean
		Dim dr As DataRow
		Dim dt As DataTable
		Dim cmd As New OleDbCommand
		Dim reader As OleDbDataReader

		cmd.CommandText = "SELECT TOP 1 * FROM " & tablename
		cmd.Connection = m_Connection
		reader = cmd.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
		dt = reader.GetSchemaTable()
		reader.Close()

		' Gather the info

		For Each dr In dt.Rows
			' Both names are lowercased, so "ID" matches "id". The result is False when no column
			' matches or when the matching column is not auto-increment.
			If CType(dr.Item("ColumnName"), String).ToLower = fieldname.ToLower Then
				If CType(dr.Item("IsAutoIncrement"), Boolean) = True Then
					Return True
				End If
			End If
		Next

		Return False
	End Function


	''' <summary>
	''' Casts the numeric DATA_TYPE code from the schema to the OleDbType enum and lowercases its
	''' name, e.g. 3 → Integer → "integer". A code with no enum member gives its digits as text,
	''' which GetOLEType later maps to IUnknown.
	''' </summary>
	Private Function GetAccessDataType(ByVal DataType As Integer) As String
		Dim OleType As System.Data.OleDb.OleDbType

		OleType = CType(DataType, System.Data.OleDb.OleDbType)
		Return OleType.ToString.ToLower()

	End Function

	''' <summary>
	''' Builds a table with one row per column of the named table, in ordinal order. All six columns
	''' are added without a type, so they hold strings.
	''' </summary>
	Public Function GetMSAccessFields(ByVal TableName As String) As DataTable
		Dim schemaColumns As New DataTable
		Dim fields As New DataTable
		Dim orderedFields As New DataTable
		Dim i As Integer
		Dim newRow As DataRow
		Dim schemaRow As DataRow
		Dim fieldRow As DataRow
		Dim orderedRow As DataRow


		fields.Columns.Add("TABLE_NAME")
		fields.Columns.Add("COLUMN_NAME")
		fields.Columns.Add("TYPE_NAME")
		fields.Columns.Add("PRECISION")
		fields.Columns.Add("LENGTH")
		fields.Columns.Add("LOCATION")

		orderedFields.Columns.Add("TABLE_NAME")
		orderedFields.Columns.Add("COLUMN_NAME")
		orderedFields.Columns.Add("TYPE_NAME")
		orderedFields.Columns.Add("PRECISION")
		orderedFields.Columns.Add("LENGTH")
		orderedFields.Columns.Add("LOCATION")


		' The restriction array is catalog, schema, table, column. Nothing leaves a slot
		' unfiltered, so every column of TableName is returned.
		schemaColumns = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, TableName, Nothing})


		For Each schemaRow In schemaColumns.Rows
			newRow = fields.NewRow
			newRow("TABLE_NAME") = TableName
			newRow("COLUMN_NAME") = schemaRow("COLUMN_NAME")
			newRow("TYPE_NAME") = GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer))
			' Precision and length are copied as reported and may be DBNull for types that lack
			' them. GetFields turns an unusable length into 0.
			newRow("PRECISION") = schemaRow("NUMERIC_PRECISION")
			newRow("LENGTH") = schemaRow("CHARACTER_MAXIMUM_LENGTH")
			newRow("LOCATION") = schemaRow("ORDINAL_POSITION")

			' Fixed-width types override the reported length with a byte size: integer 4, bigint
			' and double 8, date 16, boolean 1, smallint 2. All other types keep
			' CHARACTER_MAXIMUM_LENGTH.
			If GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "integer" Then
				newRow("LENGTH") = 4
			End If

			If GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "bigint" Or GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "double" Then
				newRow("LENGTH") = 8
			End If

			If GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "date" Then
				newRow("LENGTH") = 16
			End If

			If GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "boolean" Then
				newRow("LENGTH") = 1
			End If

			If GetAccessDataType(CType(schemaRow("DATA_TYPE"), Integer)) = "smallint" Then
				newRow("LENGTH") = 2
			End If

			fields.Rows.Add(newRow)
		Next

		' For each position 1..N, all rows are scanned and the match is copied. For example, rows
		' at positions 3,1,2 come out as 1,2,3. A row whose position falls outside 1..N is
		' dropped, and rows sharing a position are all copied.
		For i = 0 To fields.Rows.Count - 1
			For Each fieldRow In fields.Rows
				If CType(fieldRow("LOCATION"), Integer) = i + 1 Then
					orderedRow = orderedFields.NewRow
					orderedRow("LENGTH") = fieldRow("LENGTH")
					orderedRow("LOCATION") = fieldRow("LOCATION")
					orderedRow("TABLE_NAME") = fieldRow("TABLE_NAME")
					orderedRow("COLUMN_NAME") = fieldRow("COLUMN_NAME")
					orderedRow("TYPE_NAME") = fieldRow("TYPE_NAME")
					orderedRow("PRECISION") = fieldRow("PRECISION")
					orderedFields.Rows.Add(orderedRow)
				End If
			Next
		Next

		Return orderedFields
	End Function

	''' <summary>
	''' Despite its name, this returns the OleDbType enum name, such as "Integer", or
	''' "&lt;unknown&gt;", not an SQL Server type name.
	''' </summary>
	Protected Function GetSQLType(ByVal TableName As String, ByVal FieldName As String) As String
		Return GetOLEDBType(TableName, FieldName)
	End Function

	''' <summary>
	''' Input is trimmed and lowercased and then mapped to its mixed-case spelling, e.g. " NVARCHAR
	''' " → "NVarChar". Both decimal and numeric give "Decimal". An unlisted name comes back trimmed
	''' and lowercased, e.g. "Foo" → "foo".
	''' </summary>
	Private Function SQLCaseFix(ByVal SQLObject As String) As String
		SQLObject = SQLObject.ToLower.Trim()
		If SQLObject = "bigint" Then Return "BigInt"
		If SQLObject = "binary" Then Return "Binary"
		If SQLObject = "bit" Then Return "Bit"
		If SQLObject = "char" Then Return "Char"
		If SQLObject = "date" Then Return "Date"
		If SQLObject = "datetime" Then Return "DateTime"
		If SQLObject = "datetime2" Then Return "DateTime2"
		If SQLObject = "decimal" Or SQLObject = "numeric" Then Return "Decimal"
		If SQLObject = "float" Then Return "Float"
		If SQLObject = "image" Then Return "Image"
		If SQLObject = "int" Then Return "Int"
		If SQLObject = "money" Then Return "Money"
		If SQLObject = "nchar" Then Return "NChar"
		If SQLObject = "ntext" Then Return "NText"
		If SQLObject = "nvarchar" Then Return "NVarChar"
		If SQLObject = "real" Then Return "Real"
		If SQLObject = "smalldatetime" Then Return "SmallDateTime"
		If SQLObject = "smallint" Then Return "SmallInt"
		If SQLObject = "smallmoney" Then Return "SmallMoney"
		If SQLObject = "text" Then Return "Text"
		If SQLObject = "time" Then Return "Time"
		If SQLObject = "timestamp" Then Return "TimeStamp"
		If SQLObject = "tinyint" Then Return "TinyInt"
		If SQLObject = "uniqueidentifier" Then Return "UniqueIdentifier"
		If SQLObject = "varbinary" Then Return "VarBinary"
		If SQLObject = "varchar" Then Return "VarChar"
		If SQLObject = "variant" Then Return "Variant"
		Return SQLObject

	End Function

	''' <summary>
	''' Delegates to the name-based overload, so both overloads return the same result.
	''' </summary>
	Public Function GetFields(ByVal Table As LGInterfaces.LGTable) As LGInterfaces.LGFieldCollection
		Return GetFields(Table.TableName)
	End Function

	''' <summary>
	''' Turns the ordered schema rows into LGField objects, keeping the ordinal order set by
	''' GetMSAccessFields.
	''' </summary>
	Public Function GetFields(ByVal TableName As String) As LGInterfaces.LGFieldCollection
		Dim dt As DataTable
		Dim lgf As LGField
		Dim lgfc As New LGFieldCollection
		Dim dr As DataRow

		dt = GetMSAccessFields(TableName)

		For Each dr In dt.Rows
			lgf = New LGField
			Try
				' A DBNull, non-numeric or negative length cannot convert to UInteger and throws,
				' so such fields get length 0 instead of stopping the whole read.
				lgf.FieldLength = CType(dr("LENGTH"), UInteger)
			Catch ex As Exception
				lgf.FieldLength = 0
			End Try
			lgf.FieldName = CType(dr("COLUMN_NAME"), String)
			' Maps the lowercase name from GetAccessDataType back to an enum value. A name not
			' listed in GetOLEType becomes IUnknown.
			lgf.FieldType = GetOLEType(CType(dr("TYPE_NAME"), String))
			lgfc.Add(lgf)
		Next

		Return lgfc
	End Function

	''' <summary>
	''' Reads the whole table schema again on every call and matches the field name
	''' case-insensitively. It returns "&lt;unknown&gt;" when no field matches.
	''' </summary>
	Private Function GetOLEDBType(ByVal TableName As String, ByVal FieldName As String) As String
		Dim lgfc As LGInterfaces.LGFieldCollection
		lgfc = GetFields(TableName)

		For Each lgf As LGField In lgfc
			If lgf.FieldName.ToLower = FieldName.ToLower Then
				Return lgf.FieldType.ToString
			End If
		Next

		Return "<unknown>"
	End Function
#End Region

#Region "State Stored Procs"

	''' <summary>
	''' No return type is declared, so the Boolean comes back as Object. Any failure, such as the
	''' procedure not existing, is swallowed and reported as False.
	''' </summary>
	Private Function DeleteProcedure(ByVal ProcName As String)
		Dim cmd As New OleDbCommand

		cmd.CommandText = "DROP PROCEDURE " & ProcName
		cmd.Connection = m_Connection

		Try
			cmd.ExecuteNonQuery()
		Catch ex As Exception
			Return False
		End Try
		Return True

	End Function

	Private Function CreateProcedure(ByVal ProcName As String, ByVal SQLText As String) As Boolean
		' Dropping first lets the CREATE succeed when the name already exists. The drop result is
		' ignored, so a missing procedure does no harm.
		DeleteProcedure(ProcName)

		Dim cmd As New OleDbCommand

		' The SQL text is appended after AS unchanged. A failure gives False, and the exception
		' details are discarded.
		cmd.CommandText = "CREATE PROC " & ProcName & " AS " & SQLText
		cmd.Connection = m_Connection

		Try
			cmd.ExecuteNonQuery()
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Reverses GetAccessDataType for the names listed here. Anything else, such as a bare number
	''' like "999", falls through to IUnknown.
	''' </summary>
	Private Function GetOLEType(ByVal TypeName As String) As OleDbType
		'we might as well fix the case first
		TypeName = TypeName.ToLower

		If TypeName = "integer" Then Return OleDbType.Integer
		If TypeName = "wchar" Then Return OleDbType.WChar
		If TypeName = "filetime" Then Return OleDbType.Filetime
		If TypeName = "single" Then Return OleDbType.Single
		If TypeName = "double" Then Return OleDbType.Double
		If TypeName = "date" Then Return OleDbType.Date
		If TypeName = "dbdate" Then Return OleDbType.DBDate
		If TypeName = "dbtime" Then Return OleDbType.DBTime
		If TypeName = "dbtimestamp" Then Return OleDbType.DBTimeStamp
		If TypeName = "binary" Then Return OleDbType.Binary
		If TypeName = "bigint" Then Return OleDbType.BigInt
		If TypeName = "bstr" Then Return OleDbType.BSTR
		If TypeName = "boolean" Then Return OleDbType.Boolean
		If TypeName = "currency" Then Return OleDbType.Currency
		If TypeName = "char" Then Return OleDbType.Char
		If TypeName = "decimal" Then Return OleDbType.Decimal
		If TypeName = "guid" Then Return OleDbType.Guid
		If TypeName = "longvarbinary" Then Return OleDbType.LongVarBinary
		If TypeName = "longvarchar" Then Return OleDbType.LongVarChar
		If TypeName = "longvarwchar" Then Return OleDbType.LongVarWChar
		If TypeName = "numeric" Then Return OleDbType.Numeric
		If TypeName = "smallint" Then Return OleDbType.SmallInt
		If TypeName = "tinyint" Then Return OleDbType.TinyInt
		If TypeName = "unsignedbigint" Then Return OleDbType.UnsignedBigInt
		If TypeName = "unsignedint" Then Return OleDbType.UnsignedInt
		If TypeName = "unsignedtinyint" Then Return OleDbType.UnsignedTinyInt
		If TypeName = "unsignedsmallint" Then Return OleDbType.UnsignedSmallInt
		If TypeName = "varbinary" Then Return OleDbType.VarBinary
		If TypeName = "varchar" Then Return OleDbType.VarChar
		If TypeName = "varnumeric" Then Return OleDbType.VarNumeric
		If TypeName = "varwchar" Then Return OleDbType.VarWChar

		'if we get here, then it must be a variant
		Return OleDbType.IUnknown
	End Function

	''' <summary>
	''' Restricts the Primary_Keys schema to catalog, schema and table. Any key row at all,
	''' including a column of a composite key, makes the result True.
	''' </summary>
	Protected Function HasPrimaryKey(ByVal TableName As String) As Boolean
		Dim dt As New DataTable
		dt = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, TableName})

		If dt.Rows.Count = 0 Then
			Return False
		Else
			Return True
		End If

	End Function

	Protected Function GetPrimaryKey(ByVal TableName As String) As String
		Dim dt As New DataTable
		dt = m_Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, TableName})

		If dt.Rows.Count > 0 Then
			' For a composite key, only the first row's column is returned. A table without a key
			' gives an empty string.
			Return CStr(dt.Rows(0).Item("COLUMN_NAME"))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Unlike GetOLEDBType, this comparison is case-sensitive. When no field name equals the key
	''' name, as for a keyless table, the result is OleDbType.Empty.
	''' </summary>
	Protected Function GetPrimaryKeyType(ByVal TableName As String) As OleDbType
		Dim PrimaryKeyName As String

		PrimaryKeyName = GetPrimaryKey(TableName)

		Dim lgfc As LGInterfaces.LGFieldCollection = GetFields(TableName)

		For Each lgf As LGField In lgfc
			If lgf.FieldName = PrimaryKeyName Then
				Return lgf.FieldType
			End If
		Next

		Return OleDbType.Empty

	End Function

	''' <summary>
	''' Returns the length GetFields assigned, which is the fixed byte size for numeric, date and
	''' boolean keys. It returns 0 when no field name equals the key name.
	''' </summary>
	Protected Function GetPrimaryKeyLength(ByVal TableName As String) As UInt32
		Dim PrimaryKeyName As String

		PrimaryKeyName = GetPrimaryKey(TableName)

		Dim lgfc As LGInterfaces.LGFieldCollection = GetFields(TableName)

		For Each lgf As LGField In lgfc
			If lgf.FieldName = PrimaryKeyName Then
				Return lgf.FieldLength
			End If
		Next

		Return 0 ' shouldnt get here

	End Function
	''' <summary>
	''' These LGTable overloads pass only TableName on, so they behave exactly like the string
	''' versions.
	''' </summary>
	Protected Function GetPrimaryKeyLength(ByVal Table As LGInterfaces.LGTable) As UInt32
		Return GetPrimaryKeyLength(Table.TableName)
	End Function

	Protected Function GetPrimaryKey(ByVal Table As LGInterfaces.LGTable) As String
		Return GetPrimaryKey(Table.TableName)
	End Function

	Protected Function GetPrimaryKeyType(ByVal Table As LGInterfaces.LGTable) As OleDbType
		Return GetPrimaryKeyType(Table.TableName)
	End Function

	Protected Function HasPrimaryKey(ByVal Table As LGInterfaces.LGTable) As Boolean
		Return HasPrimaryKey(Table.TableName)
	End Function

	''' <summary>
	''' Builds "sp" + proper-cased table name + action, e.g. "ORDERS" with Delete →
	''' "spOrdersDelete". Any ProcedureType other than Delete, Insert, Select or GetAll gets the
	''' Update suffix.
	''' </summary>
	Private Function GetStoredProcedureName(ByVal TableName As String, ByVal ProcedureType As ProcedureTypes) As String
		If ProcedureType = ProcedureTypes.Delete Then
			Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Delete"
		End If
		If ProcedureType = ProcedureTypes.Insert Then
			Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Insert"
		End If
		If ProcedureType = ProcedureTypes.Select Then
			Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Select"
		End If
		If ProcedureType = ProcedureTypes.GetAll Then
			Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "GetAll"
		End If
		Return "sp" & StrConv(TableName, VbStrConv.ProperCase) & "Update"
	End Function
#End Region
#End Region
End Class
