' Part of the SQL Server stand-in (see Program.vb): answers the catalog procedures and the batches
' the plugin sends, computed from the schema script. Procedures created through CREATE PROCEDURE are
' kept for the life of the process.

''' <summary>One result set: column names with their TDS kind (nvarchar, int or bit), and rows.</summary>
Public Class ResultSet
    Public Names As New List(Of String)
    Public Kinds As New List(Of String)
    Public Rows As New List(Of Object())

    Public Sub New(ByVal ParamArray columns() As String)
        For Each c As String In columns
            Dim parts() As String = c.Split(":"c)
            Names.Add(parts(0))
            Kinds.Add(If(parts.Length > 1, parts(1), "nvarchar"))
        Next
    End Sub
End Class

''' <summary>A request the stand-in cannot answer; its message goes back to the client as a TDS error.</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Class Catalog
    Private ReadOnly m_Schema As Schema
    Private ReadOnly m_Procedures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal schema As Schema)
        m_Schema = schema
    End Sub

    ''' <summary>Runs a stored procedure call; returns its one result set.</summary>
    Public Function CallProcedure(ByVal name As String, ByVal args As Dictionary(Of String, String), ByVal database As String) As ResultSet
        Dim a = Function(key As String) As String
                    Dim v As String = Nothing
                    args.TryGetValue(key, v)
                    Return v
                End Function
        Select Case name.ToLowerInvariant()
            Case "sp_tables" : Return Tables(a("@table_name"), a("@table_owner"), a("@table_qualifier"), a("@table_type"), database)
            Case "sp_columns" : Return Columns(a("@table_name"), a("@column_name"))
            Case "sp_pkeys" : Return PrimaryKeys(a("@table_name"))
            Case "sp_fkeys" : Return ForeignKeys(a("@pktable_name"), a("@fktable_name"))
            Case "sp_columns_rowset" : Return ColumnsRowset(a("@table_name"), a("@column_name"))
        End Select
        Throw New SqlError(2812, "The SQL Server stand-in does not support the stored procedure '" & name & "'.")
    End Function

    ''' <summary>
    ''' Names match whole, ignoring case, so a % or _ pattern finds nothing here, while SQL Server's
    ''' sp_tables and sp_columns treat them as wildcards.
    ''' </summary>
    Private Function Matching(ByVal tableName As String) As IEnumerable(Of SqlTable)
        Return m_Schema.Tables.Where(Function(t) tableName Is Nothing OrElse SameName(t.Name, tableName))
    End Function

    Private Function Tables(ByVal tableName As String, ByVal owner As String, ByVal qualifier As String, ByVal types As String, ByVal database As String) As ResultSet
        If Not String.IsNullOrEmpty(qualifier) AndAlso Not SameName(qualifier, database) Then
            Throw New SqlError(15250, "The database name component of the object qualifier must be the name of the current database.")
        End If
        Dim rs As New ResultSet("TABLE_QUALIFIER", "TABLE_OWNER", "TABLE_NAME", "TABLE_TYPE", "REMARKS")
        For Each t As SqlTable In Matching(tableName)
            Dim type As String = If(t.IsView, "VIEW", "TABLE")
            If owner IsNot Nothing AndAlso Not SameName(owner, "dbo") Then Continue For
            If types IsNot Nothing AndAlso Not types.ToUpperInvariant().Contains("'" & type & "'") Then Continue For
            ' Every row names owner dbo and type TABLE or VIEW; SQL Server reports each table's
            ' real schema and also lists system tables.
            rs.Rows.Add(New Object() {database, "dbo", t.Name, type, Nothing})
        Next
        Return rs
    End Function

    Private Function Columns(ByVal tableName As String, ByVal columnName As String) As ResultSet
        ' SQL Server's sp_columns returns further columns, such as DATA_TYPE and NULLABLE, that
        ' are not sent here.
        Dim rs As New ResultSet("TABLE_NAME", "COLUMN_NAME", "TYPE_NAME", "PRECISION:int", "LENGTH:int", "SCALE:int")
        For Each t As SqlTable In Matching(tableName)
            For Each c As SqlColumn In t.Columns
                If columnName IsNot Nothing AndAlso Not SameName(c.Name, columnName) Then Continue For
                Dim m() As Object = Metrics(c)
                rs.Rows.Add(New Object() {t.Name, c.Name, c.TypeName & If(c.IsIdentity, " identity", ""), m(0), m(1), m(2)})
            Next
        Next
        Return rs
    End Function

    ''' <summary>PRECISION, LENGTH (bytes) and SCALE (Nothing where the type has none) as sp_columns reports them.</summary>
    Public Shared Function Metrics(ByVal c As SqlColumn) As Object()
        Dim isMax As Boolean = c.TypeArgs.Count > 0 AndAlso c.TypeArgs(0) = "max"
        Dim n As Integer = 1
        If c.TypeArgs.Count > 0 AndAlso Not isMax Then n = CInt(c.TypeArgs(0))
        Select Case c.TypeName
            Case "int" : Return {10, 4, 0}
            Case "bigint" : Return {19, 8, 0}
            Case "smallint" : Return {5, 2, 0}
            Case "tinyint" : Return {3, 1, 0}
            Case "bit" : Return {1, 1, Nothing}
            Case "decimal", "numeric"
                Dim prec As Integer = If(c.TypeArgs.Count > 0, n, 18)
                Return {prec, prec + 2, If(c.TypeArgs.Count > 1, CInt(c.TypeArgs(1)), 0)}
            Case "money" : Return {19, 21, 4}
            Case "smallmoney" : Return {10, 12, 4}
            Case "float" : Return {15, 8, Nothing}
            Case "real" : Return {7, 4, Nothing}
            Case "datetime" : Return {23, 16, 3}
            Case "smalldatetime" : Return {16, 16, 0}
            Case "date" : Return {10, 20, Nothing}
            Case "time" : Return {16, 32, 7}
            Case "datetime2" : Return {27, 54, 7}
            Case "uniqueidentifier" : Return {36, 16, Nothing}
            Case "timestamp" : Return {8, 8, Nothing}
            Case "char", "varchar", "binary", "varbinary"
                If isMax Then Return {2147483647, 2147483647, Nothing}
                Return {n, n, Nothing}
            Case "nchar", "nvarchar"
                If isMax Then Return {1073741823, 2147483646, Nothing}
                Return {n, 2 * n, Nothing}
            Case "text", "image" : Return {2147483647, 2147483647, Nothing}
            Case "ntext" : Return {1073741823, 2147483646, Nothing}
            Case "sql_variant" : Return {0, 8000, Nothing}
        End Select
        Return {0, 0, Nothing}
    End Function

    Private Function PrimaryKeys(ByVal tableName As String) As ResultSet
        Dim rs As New ResultSet("TABLE_NAME", "COLUMN_NAME", "KEY_SEQ:int")
        For Each t As SqlTable In Matching(tableName)
            For i As Integer = 0 To t.PrimaryKey.Count - 1
                rs.Rows.Add(New Object() {t.Name, If(t.FindColumn(t.PrimaryKey(i))?.Name, t.PrimaryKey(i)), i + 1})
            Next
        Next
        Return rs
    End Function

    Private Function ForeignKeys(ByVal pkTableName As String, ByVal fkTableName As String) As ResultSet
        Dim rs As New ResultSet("PKTABLE_NAME", "PKCOLUMN_NAME", "FKTABLE_NAME", "FKCOLUMN_NAME", "KEY_SEQ:int")
        ' With neither table named, every foreign key is listed; SQL Server's sp_fkeys requires at
        ' least one of the two names.
        For Each t As SqlTable In Matching(fkTableName)
            For Each fk As SqlForeignKey In t.ForeignKeys
                If pkTableName IsNot Nothing AndAlso Not SameName(fk.RefTable, pkTableName) Then Continue For
                Dim target As SqlTable = m_Schema.FindTable(fk.RefTable)
                Dim refColumn As String = If(fk.RefColumn, If(target IsNot Nothing AndAlso target.PrimaryKey.Count > 0, target.PrimaryKey(0), Nothing))
                ' KEY_SEQ is always 1, so a multi-column key comes back as several one-column
                ' keys, unlike SQL Server, which numbers the columns of one key 1, 2 and on.
                rs.Rows.Add(New Object() {If(target IsNot Nothing, target.Name, fk.RefTable), refColumn, t.Name, If(t.FindColumn(fk.Column)?.Name, fk.Column), 1})
            Next
        Next
        Return rs
    End Function

    Private Function ColumnsRowset(ByVal tableName As String, ByVal columnName As String) As ResultSet
        Dim rs As New ResultSet("TABLE_NAME", "COLUMN_NAME", "IS_COMPUTED:bit")
        For Each t As SqlTable In Matching(tableName)
            For Each c As SqlColumn In t.Columns
                If columnName Is Nothing OrElse SameName(c.Name, columnName) Then rs.Rows.Add(New Object() {t.Name, c.Name, c.IsComputed})
            Next
        Next
        Return rs
    End Function

    ''' <summary>
    ''' Runs a text batch: a SELECT from fn_listextendedproperty, a guarded DROP PROCEDURE or a CREATE
    ''' PROCEDURE. Returns the result set, or Nothing for a batch that returns none.
    ''' </summary>
    Public Function Execute(ByVal text As String, ByVal args As Dictionary(Of String, String)) As ResultSet
        Dim tokens As List(Of Token) = Tokenize(text)
        Dim f As Integer = tokens.FindIndex(Function(x) x.IsWord("fn_listextendedproperty"))
        If tokens.Count > 0 AndAlso tokens(0).IsWord("SELECT") AndAlso f > 0 Then Return ExtendedProperties(tokens, f + 1, args)

        Dim d As Integer = tokens.FindIndex(Function(x) x.IsWord("DROP"))
        ' The IF condition is never evaluated here: a known procedure is dropped and an unknown
        ' one passes silently, where SQL Server runs the condition first.
        If tokens.Count > 0 AndAlso (tokens(0).IsWord("IF") OrElse d = 0) AndAlso d >= 0 AndAlso d + 1 < tokens.Count AndAlso tokens(d + 1).IsWord("PROCEDURE", "PROC") Then
            Dim name As String = LastNamePart(tokens, d + 2)
            SyncLock m_Procedures
                If m_Procedures.Remove(name) Then
                    Console.WriteLine("DROP PROCEDURE " & name)
                ElseIf d = 0 Then
                    Throw New SqlError(3701, "Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.")
                End If
            End SyncLock
            Return Nothing
        End If

        If tokens.Count > 1 AndAlso tokens(0).IsWord("CREATE") AndAlso tokens(1).IsWord("PROCEDURE", "PROC") Then
            Dim name As String = LastNamePart(tokens, 2)
            SyncLock m_Procedures
                If m_Procedures.ContainsKey(name) Then Throw New SqlError(2714, "There is already an object named '" & name & "' in the database.")
                ' Only the text is kept; CallProcedure still rejects a call to it, where SQL
                ' Server would run the procedure.
                m_Procedures(name) = text
            End SyncLock
            Console.WriteLine("CREATE PROCEDURE " & name)
            Return Nothing
        End If

        Dim firstLine As String = text.Trim().Split(ControlChars.Lf)(0).Trim()
        Throw New SqlError(40000, "The SQL Server stand-in does not support this statement: " & firstLine)
    End Function

    Private Shared Function LastNamePart(ByVal tokens As List(Of Token), ByVal i As Integer) As String
        Dim name As String = tokens(i).Text
        While i + 2 < tokens.Count AndAlso tokens(i + 1).Is_(".")
            i += 2
            name = tokens(i).Text
        End While
        Return name
    End Function

    ''' <summary>fn_listextendedproperty(name, 'user', 'dbo', 'table', table, 'column', column): column descriptions.</summary>
    Private Function ExtendedProperties(ByVal tokens As List(Of Token), ByVal i As Integer, ByVal args As Dictionary(Of String, String)) As ResultSet
        Dim values As New List(Of String)
        While i < tokens.Count AndAlso Not tokens(i).Is_(")")
            Dim tk As Token = tokens(i)
            If tk.Kind = "S"c Then
                values.Add(tk.Text)
            ElseIf tk.IsWord("NULL", "default") Then
                values.Add(Nothing)
            ElseIf tk.Kind = "W"c AndAlso tk.Text.StartsWith("@") Then
                Dim v As String = Nothing
                If Not args.TryGetValue(tk.Text, v) Then Throw New SqlError(137, "Must declare the scalar variable """ & tk.Text & """.")
                values.Add(v)
            End If
            i += 1
        End While
        Dim rs As New ResultSet("objtype", "objname", "name", "value")
        ' A NULL property name gives no rows here, while SQL Server lists every property; the
        ' level types and the schema name are not compared either.
        If values.Count < 7 OrElse Not SameName(values(0), "MS_Description") Then Return rs
        Dim description As String = Nothing
        If m_Schema.Descriptions.TryGetValue((values(4) & "." & values(6)).ToLowerInvariant(), description) Then
            rs.Rows.Add(New Object() {"COLUMN", values(6), values(0), description})
        End If
        Return rs
    End Function

End Class
