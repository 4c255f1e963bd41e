' Generates the SQL Server stored procedures for one table or view, reading its schema through
' helper methods of the plugin class. Each procedure is emitted twice: as a script written to a
' StreamWriter, and, when requested, as separate statements passed to AutoInsertWrite.
' CreateStoredProcedures builds them in a fixed order: select-by-key, insert, update, delete,
' get-all, then one get-by procedure per foreign key. Each procedure is preceded by a conditional
' DROP so the output can be re-run. Which procedures appear depends on whether a primary key
' exists and whether the object is a view.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LGInterfaces

'/// <summary>
'/// The SQLServerPlugin namespace contains the class that generates
'/// the SQL script to cerate the needed stored procedures.  Normally there should
'/// be a procedure for each CRUD (Create (Insert) / Read (Select) / Update / Delete) action,
'/// plus custom selects.  Instead of writing the stored procedure in a seperate
'/// application, and trying to keep track of which fields are in what table, and
'/// then syncing any changes with the application, stored procedures are part of the
'/// same structure in dataframes; thus keeping all data access within the discrete
'/// layer of the dataframes.
'/// 
'/// The SQLServerPlugin generates all the stored procedures for use with Microsoft
'/// SQL Server.  There are a number of options that can affect the programmatic
'/// construction of the procedures.
'/// </summary>
'<remarks>
'/// Comments can be included within the generated documentation.  Also, if the procedures
'/// are being created by hand, comments can be included within each stored procedure.
'<example>
'/// <code>
'/// CREATE PROCEDURE spMyTableGetAll
'/// AS
'/// SELECT * FROM MyTable
'/// </code>
'/// </example>
'/// </remarks>
Partial Public Class SQLServerPlugin
    Implements ILGCSPlugin, ILGSQLPlugin, ILGVBPlugin

#Region " Create Stored Procedures "
    ''' <summary>
    ''' Writes every procedure for TableName to outfile. When AutoInsert is True it also passes the
    ''' same SQL, without the GO and SET lines, to AutoInsertWrite. When FalseErase is True, the
    ''' get-all and foreign-key procedures return only rows whose FalseEraseField column equals 0.
    ''' The key type, key length and field list are read once here, but GetPrimaryKey is called
    ''' again wherever the key name is needed.
    ''' </summary>
    Public Sub CreateStoredProcedures(ByVal outfile As StreamWriter, ByVal TableName As String, ByVal AutoInsert As Boolean, ByVal FalseErase As Boolean, ByVal FalseEraseField As String) Implements ILGSQLPlugin.CreateStoredProcedures
        ' AutoIns holds the text for one AutoInsertWrite call at a time. It is reset or reassigned
        ' before each new statement, so a DROP and a CREATE are never sent in the same call.
        Dim AutoIns As String = ""

        ' When the table has no primary key, pk is Nothing. The select-by-key and delete
        ' procedures are then skipped, and only insert, get-all and the foreign-key
        ' procedures are written.
        Dim pk As String = GetPrimaryKey(TableName)
        Dim pkLen As UInt32
        ' pkType decides whether the key parameter of the select and delete procedures gets a
        ' length.
        Dim pkType As OleDbType = GetPrimaryKeyType(TableName)
        ' The key length is appended as (n) only for Char, VarChar, VarWChar and WChar keys. A
        ' VarChar key named Code with length 10 becomes (@Code <type>(10)=null).
        pkLen = GetPrimaryKeyLength(TableName)
        ' Counts the items written on the current line. Each list resets it and breaks the line
        ' once it passes a limit: 7 for select lists, 6 for insert and update lists.
        Dim entries As Integer
        entries = 0

        Dim colFields As LGFieldCollection
        ' Every column list and parameter list below walks this same collection in the order
        ' GetFields returns it. This is what keeps parameters, columns and values lined up with
        ' each other.
        colFields = GetFields(TableName)


        Dim FirstEntry As Boolean
        ' Stays True until the first item of a list is written. Every later item gets a leading
        ' comma, so no list ends with a trailing comma.
        FirstEntry = True

        Dim oneField As LGField

        ' create select stored procedure
        If Not pk Is Nothing Then
            ' The DROP is sent on its own before the CREATE because SQL Server requires CREATE
            ' PROCEDURE to be the first statement in its batch. The script copy gets the same
            ' separation from the GO line written after its DROP.
            AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Select) & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
            AutoIns += "DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Select) & "]" & vbCrLf
            ' With AutoInsert on, the DROP is executed immediately, before any of the create text
            ' is built.
            If AutoInsert Then AutoInsertWrite(AutoIns)
            AutoIns = ""

            ' The script checks sysobjects for an existing procedure of this name and drops it.
            ' Running the script a second time therefore replaces the procedures instead of
            ' failing on them.
            outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
            outfile.Write(GetStoredProcedureName(TableName, ProcedureTypes.Select))
            outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
            outfile.Write("DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Select))
            outfile.WriteLine("]")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            ' SQL Server stores the QUOTED_IDENTIFIER and ANSI_NULLS settings in effect at CREATE
            ' PROCEDURE time with the procedure. These lines fix the settings the generated
            ' procedure runs under.
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            ' m_SuppressComments removes the header lines from both copies; the CREATE text is the
            ' same either way.
            If m_SuppressComments = False Then
                AutoIns += "-- This procedure is the SELECT procedure." & vbCrLf
                AutoIns += "-- It will pull one record based on the primary key passed to it." & vbCrLf
                AutoIns += "--" & vbCrLf
                AutoIns += "-- This procedure was automatically created" & vbCrLf
                AutoIns += "-- by LayerGen MMX" & vbCrLf
                outfile.WriteLine("-- This procedure is the SELECT procedure.")
                outfile.WriteLine("-- It will pull one record based on the primary key passed to it.")
                outfile.WriteLine("--")
                outfile.WriteLine("-- This procedure was automatically created")
                outfile.WriteLine("-- by LayerGen MMX")
            End If
            ' The CREATE text is appended after any header comments, so the comments and the
            ' CREATE reach AutoInsertWrite in one call.
            AutoIns += "CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Select)
            ' The parameter is named after the key column itself, so key column ID becomes @ID and
            ' the WHERE clause below compares [ID]=@ID.
            AutoIns += "(@" & GetPrimaryKey(TableName) & " " & GetSQLType(TableName, GetPrimaryKey(TableName))
            outfile.Write("CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Select))
            outfile.Write("(@" & GetPrimaryKey(TableName) & " " & GetSQLType(TableName, GetPrimaryKey(TableName)))
            ' Only the four character types take a length. Any other key type is written with just
            ' the name GetSQLType returns.
            If pkType = OleDbType.Char Or _
                pkType = OleDbType.VarChar Or _
                pkType = OleDbType.VarWChar Or _
                pkType = OleDbType.WChar Then
                ' The length goes after the type name and before the null default, giving text
                ' such as (@Code <type>(10)=null) AS.
                outfile.Write("(" & pkLen.ToString() & ")")
                AutoIns += "(" & pkLen.ToString() & ")"
            End If
            ' The parameter defaults to null, so the procedure can be called without passing a
            ' key.
            AutoIns += "=null) AS" & vbCrLf
            outfile.WriteLine("=null) AS")
            AutoIns += "SELECT "
            outfile.Write("SELECT ")

            For Each oneField In colFields
                If FirstEntry Then
                    AutoIns += "[" & oneField.FieldName & "]"
                    outfile.Write("[" & oneField.FieldName & "]")
                    FirstEntry = False
                Else
                    AutoIns += ", [" & oneField.FieldName & "]"
                    outfile.Write(", [" & oneField.FieldName & "]")
                End If
                entries += 1

                ' Select lists break after every eighth column. A 10-column table prints 8 names,
                ' a line break with indent, then 2. With exactly 8 columns, the break comes before
                ' FROM.
                If entries > 7 Then
                    entries = 0
                    AutoIns += vbCrLf
                    AutoIns += "     "
                    outfile.WriteLine("")
                    outfile.Write("    ")
                End If
            Next
            ' Column names are bracketed and the table name is not. The whole select procedure,
            ' header included, is sent to AutoInsertWrite as one statement.
            AutoIns += " FROM " & TableName & " WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName) & vbCrLf
            If AutoInsert Then AutoInsertWrite(AutoIns)
            AutoIns = ""
            ' Every piece of SQL is emitted once to each copy, so outfile and AutoIns must be
            ' changed together.
            outfile.WriteLine(" FROM " & TableName & " WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName))

            ' GO ends the CREATE batch in the script, and the SET lines change the session
            ' settings for whatever follows in the file.
            outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("")
            outfile.WriteLine("")

        End If

        ' An insert procedure is written for any table, with or without a primary key, but never
        ' for a view.
        If IsView(TableName) = False Then
            ' The insert DROP is sent separately for the same batch reason as the select DROP.
            AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
            AutoIns += "DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & "]" & vbCrLf
            If AutoInsert Then AutoInsertWrite(AutoIns)
            AutoIns = ""

            outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
            outfile.Write(GetStoredProcedureName(TableName, ProcedureTypes.Insert))
            outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
            outfile.Write("DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Insert))
            outfile.WriteLine("]")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("")

            If m_SuppressComments = False Then
                AutoIns += "-- This procedure is the INSERT procedure." & vbCrLf
                AutoIns += "-- It will INSERT one record into the database." & vbCrLf
                AutoIns += "-- If the primary key is identity, it will also grab the newly" & vbCrLf
                AutoIns += "-- generated primary key" & vbCrLf
                AutoIns += "--" & vbCrLf
                AutoIns += "-- This procedure was automatically created" & vbCrLf
                AutoIns += "-- by LayerGen MMX" & vbCrLf
                outfile.WriteLine("-- This procedure is the INSERT procedure.")
                outfile.WriteLine("-- It will INSERT one record into the database.")
                outfile.WriteLine("-- If the primary key is identity, it will also grab the newly")
                outfile.WriteLine("-- generated primary key")
                outfile.WriteLine("--")
                outfile.WriteLine("-- This procedure was automatically created")
                outfile.WriteLine("-- by LayerGen MMX")
            End If

            AutoIns += "CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & vbCrLf
            AutoIns += "(" & vbCrLf
            outfile.WriteLine("CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Insert))
            outfile.WriteLine("(")

            ' Both counters are reset because the select block may have left them mid-list. That
            ' block is skipped entirely when there is no key.
            FirstEntry = True
            entries = 0

            For Each oneField In colFields
                ' Computed columns cannot be assigned, so they are left out of every insert and
                ' update list. An identity key is still kept here as a parameter.
                If IsComputedField(TableName, oneField.FieldName) Then Continue For
                If FirstEntry Then
                    FirstEntry = False
                    AutoIns += "@" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName)
                    outfile.Write("@" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName))
                    ' GetSQLType is compared with the exact string "Decimal". When it matches, the
                    ' field's precision and scale are appended, so precision 10 and scale 2 give
                    ' Decimal(10, 2).
                    If GetSQLType(TableName, oneField.FieldName) = "Decimal" Then
                        outfile.Write("(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")")
                        AutoIns += "(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")"
                    End If
                    If oneField.FieldType = OleDbType.Char Or _
                        oneField.FieldType = OleDbType.VarChar Or _
                        oneField.FieldType = OleDbType.VarWChar Or _
                        oneField.FieldType = OleDbType.WChar Then
                        outfile.Write("(" & oneField.FieldLength.ToString() & ")")
                        AutoIns += "(" & oneField.FieldLength.ToString() & ")"
                    End If
                    ' An identity key stays in the insert parameter list, but marked OUTPUT,
                    ' so the caller gets the new key back. It is filled by the "SET
                    ' @key=SCOPE_IDENTITY()" line written after the INSERT.
                    If oneField.FieldName = GetPrimaryKey(TableName) And IsPrimaryKeyIdentity(TableName) Then
                        outfile.Write(" OUTPUT")
                        AutoIns += " OUTPUT"
                    End If
                Else
                    ' Applies the same type, length and OUTPUT rules as the first-item branch,
                    ' plus a leading comma. Both branches must be edited together, or the first
                    ' parameter would be declared differently from the rest.
                    outfile.Write(", @" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName))
                    AutoIns += ", @" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName)
                    If GetSQLType(TableName, oneField.FieldName) = "Decimal" Then
                        outfile.Write("(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")")
                        AutoIns += "(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")"
                    End If
                    If oneField.FieldType = OleDbType.Char Or _
                            oneField.FieldType = OleDbType.VarChar Or _
                            oneField.FieldType = OleDbType.VarWChar Or _
                            oneField.FieldType = OleDbType.WChar Then
                        outfile.Write("(" & oneField.FieldLength.ToString() & ")")
                        AutoIns += "(" & oneField.FieldLength.ToString() & ")"
                    End If
                    ' Repeated from the first-item branch so the identity key gets OUTPUT wherever
                    ' it sits in the field order.
                    If oneField.FieldName = GetPrimaryKey(TableName) And IsPrimaryKeyIdentity(TableName) Then
                        outfile.Write(" OUTPUT")
                        AutoIns += " OUTPUT"
                    End If
                End If
                entries += 1
                ' Insert and update lists break after every seventh item, so 9 parameters print 7,
                ' a line break with indent, then 2.
                If entries > 6 Then
                    outfile.WriteLine("")
                    AutoIns += vbCrLf & "     "
                    outfile.Write("    ")
                    entries = 0
                End If
            Next
            ' SET NOCOUNT ON stops SQL Server from sending a rows-affected message for the INSERT.
            AutoIns += " )" & vbCrLf & "AS" & vbCrLf & vbCrLf & "SET NOCOUNT ON" & vbCrLf
            AutoIns += "INSERT INTO " & TableName & vbCrLf & "("

            outfile.WriteLine(" )")
            outfile.WriteLine("AS")
            outfile.WriteLine("")
            outfile.WriteLine("SET NOCOUNT ON")
            outfile.WriteLine("")
            outfile.WriteLine("INSERT INTO " & TableName)
            outfile.Write("(")

            entries = 0
            FirstEntry = True

            ' The column list skips an identity key, whose value the database assigns, and
            ' computed columns.
            For Each oneField In colFields
                If oneField.FieldName = GetPrimaryKey(TableName) And IsPrimaryKeyIdentity(TableName) Then
                    Continue For
                End If
                If IsComputedField(TableName, oneField.FieldName) Then Continue For
                If FirstEntry Then
                    AutoIns += "[" & oneField.FieldName & "]"
                    outfile.Write("[" & oneField.FieldName & "]")
                    FirstEntry = False
                Else
                    AutoIns += ", [" & oneField.FieldName & "]"
                    outfile.Write(", [" & oneField.FieldName & "]")
                End If
                entries += 1
                ' The column list breaks without an indent, unlike the parameter lists.
                If entries > 6 Then
                    AutoIns += vbCrLf
                    outfile.WriteLine("")
                    entries = 0
                End If
            Next
            AutoIns += " ) VALUES (" & vbCrLf
            outfile.WriteLine(" ) VALUES (")
            entries = 0
            FirstEntry = True
            ' Must apply the same two skip tests as the column list above. Otherwise the VALUES
            ' entries would shift out of position against their columns.
            For Each oneField In colFields
                If oneField.FieldName = GetPrimaryKey(TableName) And IsPrimaryKeyIdentity(TableName) Then
                    Continue For
                End If
                If IsComputedField(TableName, oneField.FieldName) Then Continue For
                If FirstEntry Then
                    AutoIns += "@" & oneField.FieldName
                    outfile.Write("@" & oneField.FieldName)
                    FirstEntry = False
                Else
                    AutoIns += ", @" & oneField.FieldName
                    outfile.Write(", @" & oneField.FieldName)
                End If
                entries += 1
                If entries > 6 Then
                    AutoIns += vbCrLf
                    outfile.WriteLine("")
                    entries = 0
                End If
            Next

            ' Closes VALUES on a new line in both copies.
            AutoIns += vbCrLf & ")" & vbCrLf & vbCrLf
            outfile.WriteLine("")
            outfile.WriteLine(")")
            outfile.WriteLine("")

            ' SCOPE_IDENTITY returns the identity generated in the current scope. An identity
            ' created by a trigger on the table is therefore not what lands in the OUTPUT
            ' parameter.
            If IsPrimaryKeyIdentity(TableName) Then
                AutoIns += "SET @" & GetPrimaryKey(TableName) & "=SCOPE_IDENTITY()" & vbCrLf
                outfile.WriteLine("SET @" & GetPrimaryKey(TableName) & "=SCOPE_IDENTITY()")
            End If

            ' The insert procedure, from header to SCOPE_IDENTITY, is sent as one statement.
            ' AutoIns is not cleared here, because each later block starts by reassigning it.
            If AutoInsert Then AutoInsertWrite(AutoIns)

            outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("")
            outfile.WriteLine("")

        End If

        ' The update procedure matches on the primary key, so a table without one gets none.
        If IsView(TableName) = False And Not pk Is Nothing Then
            AutoIns = ""

            ' The update DROP is sent on its own, as for the other procedures.
            AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Update) & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
            AutoIns += "DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Update) & "]" & vbCrLf
            If AutoInsert Then AutoInsertWrite(AutoIns)
            AutoIns = ""
            outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
            outfile.Write(GetStoredProcedureName(TableName, ProcedureTypes.Update))
            outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
            outfile.Write("DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Update))
            outfile.WriteLine("]")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("")

            If m_SuppressComments = False Then
                AutoIns += "-- This procedure is the UPDATE procedure." & vbCrLf
                AutoIns += "-- It will modify an existing record based on the primary key." & vbCrLf
                AutoIns += "--" & vbCrLf
                AutoIns += "-- This procedure was automatically created" & vbCrLf
                AutoIns += "-- by LayerGen MMX" & vbCrLf
                outfile.WriteLine("-- This procedure is the UPDATE procedure.")
                outfile.WriteLine("-- It will modify an existing record based on the primary key.")
                outfile.WriteLine("--")
                outfile.WriteLine("-- This procedure was automatically created")
                outfile.WriteLine("-- by LayerGen MMX")
            End If

            ' The update parameter list opens on its own line; the closing parenthesis is written
            ' after the loop.
            AutoIns += "CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Update) & vbCrLf & "(" & vbCrLf

            outfile.WriteLine("CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Update))
            outfile.WriteLine("(")
            FirstEntry = True
            entries = 0
            ' Update parameters include every non-computed column, the key among them, because the
            ' key is needed for the WHERE clause. Unlike the insert list, no parameter is marked
            ' OUTPUT here.
            For Each oneField In colFields
                If IsComputedField(TableName, oneField.FieldName) Then Continue For
                If FirstEntry Then
                    FirstEntry = False
                    AutoIns += "@" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName)
                    outfile.Write("@" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName))
                    If GetSQLType(TableName, oneField.FieldName) = "Decimal" Then
                        outfile.Write("(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")")
                        AutoIns += "(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")"
                    End If
                    If oneField.FieldType = OleDbType.Char Or _
                            oneField.FieldType = OleDbType.VarChar Or _
                            oneField.FieldType = OleDbType.VarWChar Or _
                            oneField.FieldType = OleDbType.WChar Then
                        AutoIns += "(" & oneField.FieldLength.ToString() & ")"
                        outfile.Write("(" & oneField.FieldLength.ToString() & ")")
                    End If
                Else
                    outfile.Write(", @" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName))
                    AutoIns += ", @" & oneField.FieldName & " " & GetSQLType(TableName, oneField.FieldName)
                    If GetSQLType(TableName, oneField.FieldName) = "Decimal" Then
                        outfile.Write("(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")")
                        AutoIns += "(" & oneField.FieldPrecision.ToString() & ", " & oneField.FieldScale.ToString() & ")"
                    End If
                    If oneField.FieldType = OleDbType.Char Or _
                            oneField.FieldType = OleDbType.VarChar Or _
                            oneField.FieldType = OleDbType.VarWChar Or _
                            oneField.FieldType = OleDbType.WChar Then
                        AutoIns += "(" & oneField.FieldLength.ToString() & ")"
                        outfile.Write("(" & oneField.FieldLength.ToString() & ")")
                    End If
                End If
                entries += 1
                ' Breaks after every seventh parameter, as in the insert list.
                If entries > 6 Then
                    AutoIns += vbCrLf & "     "
                    outfile.WriteLine("")
                    outfile.Write("    ")
                    entries = 0
                End If
            Next
            AutoIns += " )" & vbCrLf & "AS" & vbCrLf & vbCrLf & "SET NOCOUNT ON" & vbCrLf & vbCrLf
            AutoIns += "UPDATE " & TableName & vbCrLf & "SET "

            outfile.WriteLine(" )")
            outfile.WriteLine("AS")
            outfile.WriteLine("")
            outfile.WriteLine("SET NOCOUNT ON")
            outfile.WriteLine("")
            outfile.WriteLine("UPDATE " & TableName)
            outfile.Write("SET ")
            FirstEntry = True
            entries = 0
            ' The SET list skips computed columns and an identity key. A key that is not identity
            ' stays in the list and is assigned its own parameter, which is also the value the
            ' WHERE clause matches on.
            For Each oneField In colFields
                If IsComputedField(TableName, oneField.FieldName) Then Continue For
                If oneField.FieldName = GetPrimaryKey(TableName) And IsPrimaryKeyIdentity(TableName) Then
                    Continue For
                End If
                If FirstEntry Then
                    FirstEntry = False
                    AutoIns += "[" & oneField.FieldName & "]=@" & oneField.FieldName
                    outfile.Write("[" & oneField.FieldName & "]=@" & oneField.FieldName)
                Else
                    AutoIns += ", [" & oneField.FieldName & "]=@" & oneField.FieldName
                    outfile.Write(", [" & oneField.FieldName & "]=@" & oneField.FieldName)
                End If
                entries += 1
                If entries > 6 Then
                    AutoIns += vbCrLf & "     "
                    outfile.WriteLine("")
                    outfile.Write("    ")
                    entries = 0
                End If
            Next

            ' Rows are matched on the primary key column equalling its parameter; no other column
            ' takes part in the match.
            AutoIns += vbCrLf & "WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName)
            AutoIns += vbCrLf & vbCrLf
            outfile.WriteLine("")
            outfile.WriteLine("WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName))
            outfile.WriteLine("")
            outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("")
            outfile.WriteLine("")

            ' The whole update procedure goes out in one call. AutoIns is reassigned by the delete
            ' block in any case.
            If AutoInsert Then
                AutoInsertWrite(AutoIns)
                AutoIns = ""
            End If
        End If

        ' create delete stored procedure
        If Not pk Is Nothing Then
            ' Like the select procedure, the delete procedure needs a key but is not blocked for
            ' views; only the key check guards it.
            AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Delete) & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
            AutoIns += "DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Delete) & "]" & vbCrLf
            ' The DROP is sent before the script copy is written. AutoIns is cleared further down,
            ' just before the header comments.
            If AutoInsert Then AutoInsertWrite(AutoIns)
            outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
            outfile.Write(GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
            outfile.Write("DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine("]")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("")

            ' Clears the DROP text so the header and CREATE build a fresh statement.
            AutoIns = ""

            If m_SuppressComments = False Then
                AutoIns += "-- This procedure is the DELETE procedure." & vbCrLf
                AutoIns += "-- It will delete a record from the database based on the primary key passed to it." & vbCrLf
                AutoIns += "--" & vbCrLf
                AutoIns += "-- This procedure was automatically created" & vbCrLf
                AutoIns += "-- by LayerGen MMX" & vbCrLf
                outfile.WriteLine("-- This procedure is the DELETE procedure.")
                outfile.WriteLine("-- It will delete a record from the database based on the primary key passed to it.")
                outfile.WriteLine("--")
                outfile.WriteLine("-- This procedure was automatically created")
                outfile.WriteLine("-- by LayerGen MMX")
            End If
            ' The parameter is shaped exactly as in the select procedure: key name, GetSQLType, a
            ' length for character keys, and a null default.
            AutoIns += "CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Delete) & "(@" & GetPrimaryKey(TableName) & " " & GetSQLType(TableName, GetPrimaryKey(TableName))

            outfile.Write("CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.Write("(@" & GetPrimaryKey(TableName) & " " & GetSQLType(TableName, GetPrimaryKey(TableName)))

            If pkType = OleDbType.Char Or _
                pkType = OleDbType.VarChar Or _
                pkType = OleDbType.VarWChar Or _
                pkType = OleDbType.WChar Then
                AutoIns += "(" & pkLen.ToString() & ")"
                outfile.Write("(" & pkLen.ToString() & ")")
            End If
            AutoIns += "=null) AS" & vbCrLf & "SET NOCOUNT ON" & vbCrLf
            AutoIns += "DELETE FROM " & TableName & " WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName) & vbCrLf
            outfile.WriteLine("=null) AS")
            outfile.WriteLine("SET NOCOUNT ON")
            outfile.WriteLine("DELETE FROM " & TableName & " WHERE [" & GetPrimaryKey(TableName) & "]=@" & GetPrimaryKey(TableName))
            outfile.WriteLine("")
            outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
            outfile.WriteLine("GO")
            outfile.WriteLine("SET ANSI_NULLS ON")
            outfile.WriteLine("GO")
            outfile.WriteLine("")
            outfile.WriteLine("")
            outfile.WriteLine("")

            ' The header, CREATE and DELETE statement are sent in one call, after the script copy
            ' is complete.
            If AutoInsert Then AutoInsertWrite(AutoIns)
        End If

        AutoIns = ""

        ' create GetAll stored procedure
        AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
        AutoIns += "DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & "]" & vbCrLf
        If AutoInsert Then AutoInsertWrite(AutoIns)
        AutoIns = ""

        outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
        outfile.Write(GetStoredProcedureName(TableName, ProcedureTypes.GetAll))
        outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
        outfile.Write("DROP PROCEDURE [dbo].[" & GetStoredProcedureName(TableName, ProcedureTypes.GetAll))
        outfile.WriteLine("]")
        outfile.WriteLine("GO")
        outfile.WriteLine("")
        outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
        outfile.WriteLine("GO")
        outfile.WriteLine("SET ANSI_NULLS OFF")
        outfile.WriteLine("GO")
        outfile.WriteLine("")

        If m_SuppressComments = False Then
            AutoIns += "-- This procedure is the GETALL procedure." & vbCrLf
            AutoIns += "-- It will pull all the records in the table and place them in a collection." & vbCrLf
            AutoIns += "--" & vbCrLf
            AutoIns += "-- This procedure was automatically created" & vbCrLf
            AutoIns += "-- by LayerGen MMX" & vbCrLf
            outfile.WriteLine("-- This procedure is the GETALL procedure.")
            outfile.WriteLine("-- It will pull all the records in the table and place them in a collection.")
            outfile.WriteLine("--")
            outfile.WriteLine("-- This procedure was automatically created")
            outfile.WriteLine("-- by LayerGen MMX")
        End If

        ' The leading vbCrLf in the AutoIns copy matches the blank line written to the script
        ' between the header and CREATE.
        AutoIns += vbCrLf & "CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & " AS" & vbCrLf & _
            "SELECT "
        outfile.WriteLine("")
        outfile.WriteLine("CREATE PROCEDURE " & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & " AS")
        outfile.Write("SELECT ")
        entries = 0
        FirstEntry = True
        Dim tmpField As LGField
        ' Uses the same wrapping as the select-by-key list: a line break after every eighth
        ' column.
        For Each tmpField In colFields
            If FirstEntry Then
                AutoIns += "[" & tmpField.FieldName & "]"
                outfile.Write("[" & tmpField.FieldName & "]")
                FirstEntry = False
            Else
                AutoIns += ", [" & tmpField.FieldName & "]"
                outfile.Write(", [" & tmpField.FieldName & "]")
            End If
            entries += 1
            If entries > 7 Then
                entries = 0
                AutoIns += vbCrLf
                AutoIns += "     "
                outfile.WriteLine("")
                outfile.Write("    ")
            End If
        Next
        ' Without FalseErase no WHERE clause is written, so get-all returns every row.
        AutoIns += " FROM " & TableName & vbCrLf
        outfile.WriteLine(" FROM " & TableName)
        ' FalseEraseField is placed into the SQL text as given, inside brackets. A row appears
        ' only if that column equals 0.
        If FalseErase Then
            AutoIns += "WHERE [" & FalseEraseField & "]=0" & vbCrLf
            outfile.WriteLine("WHERE [" & FalseEraseField & "]=0")
        End If
        AutoIns += vbCrLf
        If AutoInsert Then AutoInsertWrite(AutoIns)
        AutoIns = ""

        outfile.WriteLine("")
        outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
        outfile.WriteLine("GO")
        outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
        outfile.WriteLine("GO")
        outfile.WriteLine("SET ANSI_NULLS ON")
        outfile.WriteLine("GO")
        outfile.WriteLine("")
        outfile.WriteLine("")
        outfile.WriteLine("")

        ' create foreign key get procedures...
        Dim dtForeignKeys As DataTable = GetForeignKeys(TableName)
        Dim dr As DataRow
        Dim sizer As UInt32
        Dim theType As OleDbType
        Dim colForeignFields As LGFieldCollection
        Dim oneForeignField As LGField
        ' GetForeignKeys yields one row per foreign-key column of this table, read through
        ' PKTABLE_NAME, PKCOLUMN_NAME, FKTABLE_NAME and FKCOLUMN_NAME. Each row produces one
        ' get-by procedure.
        If dtForeignKeys.Rows.Count > 0 Then
            For Each dr In dtForeignKeys.Rows
                ' The parameter length comes from the referenced column in the parent table. That
                ' column is found by scanning the parent's fields for PKCOLUMN_NAME, and its type
                ' and length are kept in theType and sizer.
                colForeignFields = GetFields(CStr(dr("PKTABLE_NAME")))
                For Each oneForeignField In colForeignFields
                    If oneForeignField.FieldName = CStr(dr("PKCOLUMN_NAME")) Then
                        theType = oneForeignField.FieldType
                        sizer = oneForeignField.FieldLength
                    End If
                Next

                AutoIns = ""
                ' The name is built here as sp + table + GetBy + column rather than through
                ' GetStoredProcedureName. Table Orders with column CustomerID gives
                ' spOrdersGetByCustomerID. The DROP and the CREATE must spell it identically.
                AutoIns = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME"))
                AutoIns += "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" & vbCrLf
                AutoIns += "DROP PROCEDURE [dbo].[sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME"))
                AutoIns += "]" & vbCrLf
                ' Each foreign-key procedure gets its own DROP call and its own CREATE call, like
                ' the fixed procedures.
                If AutoInsert Then AutoInsertWrite(AutoIns)
                AutoIns = ""

                outfile.Write("if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[")
                outfile.Write("sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME")))
                outfile.WriteLine("]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)")
                outfile.Write("DROP PROCEDURE [dbo].[sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME")))
                outfile.WriteLine("]")
                outfile.WriteLine("GO")
                outfile.WriteLine("")
                outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
                outfile.WriteLine("GO")
                outfile.WriteLine("SET ANSI_NULLS OFF")
                outfile.WriteLine("GO")
                outfile.WriteLine("")

                If m_SuppressComments = False Then
                    ' Plain assignment rather than append, since AutoIns was already cleared after
                    ' the DROP was sent.
                    AutoIns = "-- This procedure is the GetBy" & CStr(dr("FKCOLUMN_NAME")) & " procedure." & vbCrLf
                    AutoIns += "-- It will pull all records based on the foreign key passed to it." & vbCrLf
                    AutoIns += "--" & vbCrLf
                    AutoIns += "-- This procedure was automatically created" & vbCrLf
                    AutoIns += "-- by LayerGen MMX" & vbCrLf
                    outfile.WriteLine("-- This procedure is the GetBy" & CStr(dr("FKCOLUMN_NAME")) & " procedure.")
                    outfile.WriteLine("-- It will pull all records based on the foreign key passed to it.")
                    outfile.WriteLine("--")
                    outfile.WriteLine("-- This procedure was automatically created")
                    outfile.WriteLine("-- by LayerGen MMX")
                End If

                AutoIns += "CREATE PROCEDURE sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME"))
                AutoIns += "(@" & CStr(dr("FKCOLUMN_NAME")) & " "
                ' The parameter's base type comes from the foreign-key column in FKTABLE_NAME,
                ' while its length comes from the parent column found above.
                AutoIns += GetSQLType(CStr(dr("FKTABLE_NAME")), CStr(dr("FKCOLUMN_NAME")))
                outfile.Write("CREATE PROCEDURE sp" & TableName & "GetBy" & CStr(dr("FKCOLUMN_NAME")))
                outfile.Write("(@" & CStr(dr("FKCOLUMN_NAME")) & " ")
                outfile.Write(GetSQLType(CStr(dr("FKTABLE_NAME")), CStr(dr("FKCOLUMN_NAME"))))
                ' A length is added only when the parent column has one of the four character
                ' types.
                If theType = OleDbType.Char Or _
                    theType = OleDbType.VarChar Or _
                    theType = OleDbType.VarWChar Or _
                    theType = OleDbType.WChar Then
                    outfile.Write("(" & sizer.ToString() & ")")
                    AutoIns += "(" & sizer.ToString() & ")"
                End If
                ' Defaults to null, like the key parameters of the select and delete procedures.
                AutoIns += "=null) AS" & vbCrLf & "SELECT "
                outfile.WriteLine("=null) AS")
                outfile.Write("SELECT ")
                FirstEntry = True
                entries = 0
                ' Returns all columns of this table, not of the parent table, filtered on the
                ' foreign-key column. A table with three foreign-key rows gets three such
                ' procedures.
                For Each tmpField In colFields
                    If FirstEntry Then
                        AutoIns += "[" & tmpField.FieldName & "]"
                        outfile.Write("[" & tmpField.FieldName & "]")
                        FirstEntry = False
                    Else
                        AutoIns += ", [" & tmpField.FieldName & "]"
                        outfile.Write(", [" & tmpField.FieldName & "]")
                    End If
                    entries += 1
                    If entries > 7 Then
                        entries = 0
                        AutoIns += vbCrLf
                        AutoIns += "     "
                        outfile.WriteLine("")
                        outfile.Write("    ")
                    End If
                Next
                ' The foreign-key column name serves as both the compared column and the parameter
                ' name.
                AutoIns += " FROM " & TableName & " WHERE [" & CStr(dr("FKCOLUMN_NAME")) & "]=@" & CStr(dr("FKCOLUMN_NAME")) & vbCrLf
                outfile.WriteLine(" FROM " & TableName & " WHERE [" & CStr(dr("FKCOLUMN_NAME")) & "]=@" & CStr(dr("FKCOLUMN_NAME")))
                ' The filter is joined with AND because a WHERE clause is already present, unlike
                ' in the get-all procedure.
                If FalseErase Then
                    AutoIns += "AND [" & FalseEraseField & "]=0" & vbCrLf
                    outfile.WriteLine("AND [" & FalseEraseField & "]=0")
                End If
                ' AutoIns is not cleared after sending; the next row's iteration resets it before
                ' any use.
                If AutoInsert Then AutoInsertWrite(AutoIns)
                outfile.WriteLine("SET QUOTED_IDENTIFIER ON")
                outfile.WriteLine("GO")
                outfile.WriteLine("SET QUOTED_IDENTIFIER OFF")
                outfile.WriteLine("GO")
                outfile.WriteLine("SET ANSI_NULLS ON")
                outfile.WriteLine("GO")
                outfile.WriteLine("")
                outfile.WriteLine("")
                outfile.WriteLine("")

            Next

        End If

    End Sub
#End Region

End Class
