' Generates C# data-access source for one database table and writes it to a StreamWriter: Delete,
' Save, one GetBy method per foreign key, GetAll, and a partial class header. Each routine asks
' the plugin's table helpers for the primary key, fields, foreign keys, OLE DB type names and
' stored procedure names. It then emits code that runs those procedures through OleDb. The emitted
' instance methods depend on each other and on the generated class: the soft Delete calls Save,
' and Save saves related objects held in my-prefixed fields. Delete and Save also read and write
' m_-prefixed fields named after the columns. The m_SuppressComments setting decides whether
' explanatory comments are written into the output.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports LGInterfaces
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices


Partial Public Class MSAccessPlugin
    Implements ILGCSPlugin
    Implements ILGVBPlugin
    Implements ILGSQLPlugin


    

#Region "Code Content Writing Routines"

    ''' <summary>
    ''' Writes the Delete region and returns True only when soft-delete code was written, so the
    ''' caller can tell which form of Delete the generated class has. A table without a primary key
    ''' gets nothing written and returns False, because every emitted delete identifies the record
    ''' by that key.
    ''' </summary>
    Public Function DataWriteDeleteSub(ByVal outfile As IO.StreamWriter, ByVal TableName As String) As Boolean Implements ILGCSPlugin.DataWriteDeleteSub
        If Not HasPrimaryKey(TableName) Then
            Return False
        End If
        Dim FalseEraseFieldName As String = ""

        ' Soft delete needs a Boolean column whose name matches m_FalseEraseField, ignoring case,
        ' and the first match is kept with its real casing. For example, with m_FalseEraseField
        ' "Deleted", a Boolean column "DELETED" qualifies and the output uses m_DELETED. An
        ' Integer column named "Deleted" does not qualify, so FalseEraseFieldName stays empty and
        ' only hard delete is written.
        If (m_FalseErase) Then
            Dim fields As LGInterfaces.LGFieldCollection
            Dim field As LGInterfaces.LGField


            fields = GetFields(TableName)
            For Each field In fields
                If field.FieldName.ToLower = m_FalseEraseField.ToLower And field.FieldType = OleDbType.Boolean Then
                    FalseEraseFieldName = field.FieldName
                    Exit For
                End If
            Next
        End If
        

        ' The region wraps both Delete overloads so they stay together in the output.
        outfile.WriteLine("#region ""Delete SubRoutine""")

        ' Delete(bool) is written only for soft-delete tables. Passing false routes to the
        ' parameterless Delete, which in this case only flags the record. Passing true runs the
        ' delete stored procedure against the primary key.
        If ((m_FalseErase) And (FalseEraseFieldName <> "")) Then
            outfile.WriteLine("	public void Delete(bool TrueDelete)")
            outfile.WriteLine("	{")
            outfile.WriteLine("		if (TrueDelete == false) {")
            outfile.WriteLine("			Delete();")
            outfile.WriteLine("		} else {")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This variable holds the name of the stored procedure that")
                outfile.WriteLine("		// is called to retrieve the record")
            End If
            outfile.Write("		string storedProcedure = """ + GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine(""";")
            outfile.WriteLine("		System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This holds our connection string to the database")
            End If
            ' The generated class has to supply GetConnectString; the emitted delete code reads
            ' its connection string from it.
            outfile.WriteLine("		string ConnectionString = GetConnectString();")
            outfile.WriteLine("		System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This sets up the MSAccess stored procedure parameter")
            End If
            ' The single parameter is named after the primary key column, typed from its OLE DB
            ' type name, and filled from m_ plus the key name. For a key ID whose type name is
            ' Integer, this emits cmd.Parameters.Add("ID", System.Data.OleDb.OleDbType.Integer)
            ' and takes its value from this.m_ID.
            outfile.Write("		cmd.Parameters.Add(""" + GetPrimaryKey(TableName))
            outfile.WriteLine(""", System.Data.OleDb.OleDbType." + GetOLEDBType(TableName, GetPrimaryKey(TableName)) + ");")
            outfile.WriteLine("		cmd.Parameters[""" + GetPrimaryKey(TableName) + """].Value = this.m_" + GetPrimaryKey(TableName) + ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			conn.Open();")
            outfile.WriteLine("			cmd.ExecuteNonQuery();")
            ' On failure the emitted code closes the connection before rethrowing. On success it
            ' closes it after the try block, so both paths release the connection.
            outfile.WriteLine("		} catch (Exception ex) {")
            outfile.WriteLine("			conn.Close();")
            outfile.WriteLine("			throw ex;")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("			// TODO: You may want to add code here to handle any kind")
                outfile.WriteLine("			// error that could occur. If the stored procedures were NOT")
                outfile.WriteLine("			// modified, then only one of three things usually can throw an error here.")
                outfile.WriteLine("			// Possibility number one: The SQL Server is down or cannot be accessed for some reason")
                outfile.WriteLine("			// or possibility number two: The stored procedure can not be found")
                outfile.WriteLine("			// or possibility number three: the record cannot be deleted, possibly because")
                outfile.WriteLine("			// of a foreign key conflict")
            End If
            outfile.WriteLine("		}")
            outfile.WriteLine("		conn.Close();")
            outfile.WriteLine("		}")
            outfile.WriteLine("	}")
            outfile.WriteLine("")
        End If

        If (m_SuppressComments = False) Then
            outfile.WriteLine("	// This is the Delete Sub. It deletes the currently loaded record")
        End If
        outfile.WriteLine("	public void Delete()")
        outfile.WriteLine("	{")
        ' In the soft case Delete only sets the flag field, marks the record dirty and calls Save.
        ' The emitted Save does no database work unless m_IsDirty is set, so without that line the
        ' soft delete would change nothing in the table. This path relies on DataWriteSaveSub
        ' having written Save for the same table.
        If ((m_FalseErase) And (FalseEraseFieldName <> "")) Then
            outfile.WriteLine("		this.m_" + FalseEraseFieldName + " = true;")
            outfile.WriteLine("		this.m_IsDirty = true;")
            outfile.WriteLine("		this.Save();")
        Else
            ' Hard delete emits the same stored-procedure call as the TrueDelete branch, one
            ' indent level shallower.
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This variable holds the name of the stored procedure that")
                outfile.WriteLine("		// is called to retrieve the record")
            End If
            outfile.Write("		string storedProcedure = """ + GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine(""";")
            outfile.WriteLine("		System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This holds our connection string to the database")
            End If
            outfile.WriteLine("		string ConnectionString = GetConnectString();")
            outfile.WriteLine("		System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// This sets up the MSAccess stored procedure parameter")
            End If
            outfile.Write("		cmd.Parameters.Add(""" + GetPrimaryKey(TableName))
            outfile.WriteLine(""", System.Data.OleDb.OleDbType." + GetOLEDBType(TableName, GetPrimaryKey(TableName)) + ");")
            outfile.WriteLine("		cmd.Parameters[""" + GetPrimaryKey(TableName) + """].Value = this.m_" + GetPrimaryKey(TableName) + ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			conn.Open();")
            outfile.WriteLine("			cmd.ExecuteNonQuery();")
            outfile.WriteLine("		} catch (Exception ex) {")
            outfile.WriteLine("			conn.Close();")
            outfile.WriteLine("			throw ex;")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("			// TODO: You may want to add code here to handle any kind")
                outfile.WriteLine("			// error that could occur. If the stored procedures were NOT")
                outfile.WriteLine("			// modified, then only one of three things usually can throw an error here.")
                outfile.WriteLine("			// Possibility number one: The SQL Server is down or cannot be accessed for some reason")
                outfile.WriteLine("			// or possibility number two: The stored procedure can not be found")
                outfile.WriteLine("			// or possibility number three: the record cannot be deleted, possibly because")
                outfile.WriteLine("			// of a foreign key conflict")
            End If
            outfile.WriteLine("		}")
            outfile.WriteLine("		conn.Close();")
        End If
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' True tells the caller that Delete(bool) and the flag-based Delete were emitted.
        If ((m_FalseErase = True) And (FalseEraseFieldName <> "")) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Writes Save, which inserts or updates through stored procedures depending on the generated
    ''' m_IsUpdate flag. Views get nothing written at all.
    ''' </summary>
    Public Sub DataWriteSaveSub(ByVal outfile As IO.StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.DataWriteSaveSub
        Dim fields As LGInterfaces.LGFieldCollection
        Dim field As LGInterfaces.LGField
        Dim HasPrimary As Boolean
        Dim ForeignKeys As DataTable
        Dim ForeignKey As DataRow

        If (Me.IsView(TableName)) Then Exit Sub

        If HasPrimaryKey(TableName) Then
            HasPrimary = True
        Else
            HasPrimary = False
        End If

        ' Each foreign key row supplies a column name through FKCOLUMN_NAME. The loop below uses
        ' it to save related objects before this record.
        ForeignKeys = GetForeignKeys(TableName)

        outfile.WriteLine("#region ""Save Subroutine""")
        outfile.WriteLine("	")

        If (m_SuppressComments = False) Then
            outfile.WriteLine("	// This sub will either insert or update the current record into the table")
        End If
        outfile.WriteLine("	public void Save()")
        outfile.WriteLine("	{")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("		// This variable holds the name of the stored procedure that")
            outfile.WriteLine("		// is called to retrieve the record")
        End If
        ' storedProcedure starts null and is set in the update or insert branch, and both branches
        ' share this one command object and its parameters.
        outfile.WriteLine("		string storedProcedure = null;")
        outfile.WriteLine("		System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("		// This holds our connection string to the database")
        End If
        outfile.WriteLine("		string ConnectionString = GetConnectString();")
        outfile.WriteLine("		System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
        outfile.WriteLine("")

        ' For each foreign key column the emitted Save first saves any related object held in the
        ' my-prefixed field for that column. This makes related records reach the database before
        ' this record's own insert or update.
        If (ForeignKeys.Rows.Count > 0) Then
            If (m_SuppressComments = False) Then
                outfile.WriteLine("		// Before we save or update our record, we want update our foreign keys first.")
            End If
            For Each ForeignKey In ForeignKeys.Rows
                outfile.WriteLine("		if ((this.my" & ForeignKey("FKCOLUMN_NAME") & " != null)) {")
                outfile.WriteLine("			my" & ForeignKey("FKCOLUMN_NAME") & ".Save();")
                outfile.WriteLine("		}")
                outfile.WriteLine("")
            Next
        End If

        If (m_SuppressComments = False) Then
            outfile.WriteLine("		// Only update if this record is ""dirty""")
        End If
        ' Everything emitted after this test sits inside the m_IsDirty block, which is closed near
        ' the end of the method. A record that is not dirty therefore causes no database call,
        ' although related objects are still saved.
        outfile.WriteLine("		if (m_IsDirty) {")
        outfile.WriteLine("			conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("			cmd.Connection = conn;")
        outfile.WriteLine("			cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("")
        outfile.WriteLine("")

        fields = GetFields(TableName)
        ' Parameters are added in the order GetFields returns the columns, and that order has to
        ' line up with the parameter order of the Access insert and update queries.
        For Each field In fields
            If ((HasPrimary = True) AndAlso (IsIdentityField(TableName, GetPrimaryKey(TableName))) AndAlso (field.FieldName = GetPrimaryKey(TableName))) Then
                ' Do Nothing - We do not include the PrimaryKey identity field in insert or update
            Else
                If (m_SuppressComments = False) Then
                    outfile.WriteLine("			// Add " & field.FieldName & " as a parameter")
                End If
                outfile.Write("			cmd.Parameters.Add(""")
                outfile.WriteLine(field.FieldName & """, System.Data.OleDb.OleDbType." & GetOLEDBType(TableName, field.FieldName) & ");")
                ' Integer and Boolean fields are compared with their default value instead of
                ' null. Output for .NET 2.0 and later uses default() with the mapped C# type, and
                ' earlier output spells out 0 or false.
                If ((field.FieldType = OleDbType.Integer) Or (field.FieldType = OleDbType.Boolean)) Then
                    If (m_dotNetVersion >= DotNetVersions.dotNet20) Then
                        outfile.WriteLine("			if (this.m_" & field.FieldName & " != default(" & GetCSType(field.FieldType) & ")) {")
                    Else
                        If (field.FieldType = OleDbType.Integer) Then
                            outfile.WriteLine("			if (this.m_" & field.FieldName & " != 0) {")
                        ElseIf (field.FieldType = OleDbType.Boolean) Then
                            outfile.WriteLine("			if (this.m_" & field.FieldName & " != false) {")
                        End If
                    End If
                Else
                    ' Every other field type is tested against null before its value is sent.
                    outfile.WriteLine("			if (this.m_" & field.FieldName & " != null) {")
                End If
                outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = this.m_" & field.FieldName & ";")
                outfile.WriteLine("			} else {")
                ' The else branch supplies a fallback when the field holds its empty value. A null
                ' string field sends an empty string, and a null date sends DBNull. An integer
                ' field holding 0 takes the else path but still sends 0. Field types not listed
                ' here get an empty else block, so no value is assigned to that parameter.
                Select Case field.FieldType
                    Case OleDbType.BigInt, OleDbType.Integer, OleDbType.TinyInt, OleDbType.UnsignedBigInt, OleDbType.UnsignedInt, OleDbType.UnsignedSmallInt, OleDbType.UnsignedTinyInt, OleDbType.SmallInt
                        outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = 0;")

                    Case OleDbType.Boolean
                        outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = false;")

                    Case OleDbType.WChar, OleDbType.Char, OleDbType.VarChar, OleDbType.VarWChar
                        outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = """";")
                    Case OleDbType.Single, OleDbType.Double, OleDbType.VarNumeric, OleDbType.Numeric, OleDbType.Decimal, OleDbType.Currency
                        outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = 0.0;")
                    Case OleDbType.Date, OleDbType.DBDate
                        outfile.WriteLine("				cmd.Parameters[""" & field.FieldName & """].Value = System.DBNull.Value;")
                End Select
                outfile.WriteLine("			}")
                outfile.WriteLine("")
            End If
        Next

        If (m_SuppressComments = False) Then
            outfile.WriteLine("			// Test to see if we are updating or inserting")
        End If
        ' Both branches share the parameters added above. Only the update branch appends an
        ' identity primary key.
        outfile.WriteLine("			if (m_IsUpdate == true) {")
        outfile.Write("				storedProcedure = " & """" & GetStoredProcedureName(TableName, ProcedureTypes.Update) & """")
        outfile.WriteLine(";")
        outfile.WriteLine("				cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")

        ' OleDb binds stored procedure parameters by position, not by name. An identity key is
        ' left out of the field parameters, so on update it is added after them, as the last
        ' parameter of the Access update query. Any other key is already among the field
        ' parameters, and the query reads it again under the same name.
        If (HasPrimary = True) AndAlso IsIdentityField(TableName, GetPrimaryKey(TableName)) Then
            outfile.Write("			cmd.Parameters.Add(""")
            outfile.WriteLine(GetPrimaryKey(TableName) & """, System.Data.OleDb.OleDbType." & GetOLEDBType(TableName, GetPrimaryKey(TableName)) & ");")
            outfile.Write("				cmd.Parameters[""" & GetPrimaryKey(TableName))
            outfile.WriteLine("""].Value = this.m_" & GetPrimaryKey(TableName) & ";")
        End If

        ' The update call follows the same pattern as delete: close and rethrow on failure, close
        ' after success.
        outfile.WriteLine("				try {")
        outfile.WriteLine("					conn.Open();")
        outfile.WriteLine("					cmd.ExecuteNonQuery();")
        outfile.WriteLine("				} catch (Exception ex) {")
        outfile.WriteLine("					conn.Close();")
        outfile.WriteLine("					throw ex;")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("					// TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					// There are many reasons why an error could occur here, such")
            outfile.WriteLine("					// as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					// being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				}")
        outfile.WriteLine("				conn.Close();")
        outfile.WriteLine("			} else {")
        ' The adapter and dataset are declared for the identity lookup that follows the insert.
        outfile.WriteLine("				System.Data.OleDb.OleDbDataAdapter dai = new System.Data.OleDb.OleDbDataAdapter();")
        outfile.WriteLine("				System.Data.DataSet idset = new System.Data.DataSet();")
        ' Insert runs with the field parameters alone; an identity key was left out above because
        ' the database assigns it.
        outfile.Write("				storedProcedure = " & """" & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & """")
        outfile.WriteLine(";")
        outfile.WriteLine("				cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")
        outfile.WriteLine("				try {")
        outfile.WriteLine("					conn.Open();")
        outfile.WriteLine("					cmd.ExecuteNonQuery();")
        outfile.WriteLine("				} catch (Exception ex) {")
        outfile.WriteLine("					conn.Close();")
        outfile.WriteLine("					throw ex;")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("					// TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					// There are many reasons why an error could occur here, such")
            outfile.WriteLine("					// as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					// being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				}")
        ' For an identity key, the generated code runs SELECT @@IDENTITY on the same connection,
        ' which is still open after the insert. It casts the first cell of the result to the key's
        ' C# type and stores it in m_ plus the key name. The close comes after this because Access
        ' reports @@IDENTITY per connection, so the query must run before the connection is
        ' closed.
        If (HasPrimaryKey(TableName) AndAlso (IsIdentityField(TableName, GetPrimaryKey(TableName)))) Then
            outfile.WriteLine("				cmdGetIdentity = new System.Data.OleDb.OleDbCommand();")
            outfile.WriteLine("				cmdGetIdentity.CommandText = ""SELECT @@IDENTITY"";")
            outfile.WriteLine("				cmdGetIdentity.Connection = conn;")
            outfile.WriteLine("				dai.SelectCommand = cmdGetIdentity;")
            outfile.WriteLine("				dai.Fill(idset);")
            outfile.WriteLine("				this.m_" & GetPrimaryKey(TableName) & " = (" & GetCSType(GetOLEDBType(TableName, GetPrimaryKey(TableName))) & ")idset.Tables[0].Rows[0][0];")

        End If
        outfile.WriteLine("				conn.Close();")
        outfile.WriteLine("			}")
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    Public Sub DataWriteGetBySubs(ByVal outfile As IO.StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.DataWriteGetBySubs
        Dim ForeignKeys As DataTable
        Dim ForeignKey As DataRow

        ForeignKeys = GetForeignKeys(TableName)
        For Each ForeignKey In ForeignKeys.Rows
            ' Each foreign key gets its own region named after its column.
            outfile.WriteLine("#region ""GetBy" & ForeignKey("FKCOLUMN_NAME") & " SubRoutine""")
            If (m_SuppressComments = False) Then
                outfile.WriteLine("	// This function will retrieve records based on the foreign key passed to it")
            End If
            ' The method parameter's C# type comes from the referenced table's key column
            ' (PKTABLE_NAME, PKCOLUMN_NAME), mapped through GetSQLType and then GetCSType.
            outfile.WriteLine("	public static DataTable GetBy" & ForeignKey("FKCOLUMN_NAME") & "(" & GetCSType(GetSQLType(ForeignKey("PKTABLE_NAME"), ForeignKey("PKCOLUMN_NAME"))) & " " & ForeignKey("FKCOLUMN_NAME") & ")")
            outfile.WriteLine("	{")
            ' The procedure name is built here as sp + table + GetBy + column, not through
            ' GetStoredProcedureName, so the Access queries have to follow that pattern.
            outfile.WriteLine("		string storedProcedure = ""sp" & TableName & "GetBy" & ForeignKey("FKCOLUMN_NAME") & """;")
            outfile.WriteLine("		System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
            outfile.WriteLine("		string ConnectionString = GetConnectionString();")
            outfile.WriteLine("		System.Data.OleDb.OleDbConnection Conn = new System.Data.OleDb.OleDbConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		Conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = Conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            ' Unlike the Delete and Save parameters, this one carries an @ prefix and takes its
            ' OleDbType name from GetSQLType.
            outfile.WriteLine("		cmd.Parameters.Add(""@" & ForeignKey("FKCOLUMN_NAME") & """, System.Data.OleDb.OleDbType." & GetSQLType(ForeignKey("PKTABLE_NAME"), ForeignKey("PKCOLUMN_NAME")) & ");")
            outfile.WriteLine("		cmd.Parameters[""@" & ForeignKey("FKCOLUMN_NAME") & """].Value = " & ForeignKey("FKCOLUMN_NAME") & ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			DataSet ds;")
            outfile.WriteLine("			System.Data.OleDb.OleDbDataAdapter da;")
            outfile.WriteLine("			DataTable Table = null;")
            outfile.WriteLine("")
            outfile.WriteLine("			Conn.Open();")
            outfile.WriteLine("			da = new System.Data.OleDb.OleDbDataAdapter();")
            outfile.WriteLine("			da.SelectCommand = cmd;")
            outfile.WriteLine("")
            outfile.WriteLine("			ds = new DataSet();")
            outfile.WriteLine("			da.Fill(ds);")
            outfile.WriteLine("")
            ' The emitted method returns null, not an empty table, when the procedure yields no
            ' table or no rows, so callers of the generated code must test for null.
            outfile.WriteLine("			if (ds.Tables.Count > 0) {")
            outfile.WriteLine("				if (ds.Tables[0].Rows.Count > 0) {")
            outfile.WriteLine("					Table = ds.Tables[0];")
            outfile.WriteLine("				}")
            outfile.WriteLine("			}")
            outfile.WriteLine("			Conn.Close();")
            outfile.WriteLine("			return Table;")
            outfile.WriteLine("		} catch (Exception ex) {")
            outfile.WriteLine("			Conn.Close();")
            outfile.WriteLine("			throw ex;")
            outfile.WriteLine("		}")
            outfile.WriteLine("		Conn.Close();")
            outfile.WriteLine("	}")
            outfile.WriteLine("#endregion")
            outfile.WriteLine("")
        Next

    End Sub

    ''' <summary>
    ''' Writes a static GetAll that runs the table's GetAll stored procedure and returns its first
    ''' result table. Like the GetBy methods, it returns null when there are no rows.
    ''' </summary>
    Public Sub DataWriteGetAllSub(ByVal outfile As IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetAllSub
        outfile.WriteLine("#region ""GetAll SubRoutine""")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("	// This function will retrieve ALL the rows in the table")
            outfile.WriteLine("	// Use common sense when using this function. Obviously this ")
            outfile.WriteLine("	// should not be used on large tables. Usually this function is")
            outfile.WriteLine("	// used just before populating a drop down list.")
        End If
        outfile.WriteLine("	public static DataTable GetAll()")
        outfile.WriteLine("	{")
        outfile.WriteLine("		string storedProcedure = """ + GetStoredProcedureName(TableName, ProcedureTypes.GetAll) + """;")
        outfile.WriteLine("		System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
        outfile.WriteLine("		string ConnectionString = GetConnectionString();")
        outfile.WriteLine("		System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
        outfile.WriteLine("")
        outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("		cmd.Connection = conn;")
        outfile.WriteLine("		cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")
        outfile.WriteLine("		try {")
        outfile.WriteLine("			DataSet ds;")
        outfile.WriteLine("			System.Data.OleDb.OleDbDataAdapter da;")
        outfile.WriteLine("			DataTable Table = null;")
        outfile.WriteLine("")
        outfile.WriteLine("			conn.Open();")
        outfile.WriteLine("			da = new System.Data.OleDb.OleDbDataAdapter();")
        outfile.WriteLine("			da.SelectCommand = cmd;")
        outfile.WriteLine("")
        outfile.WriteLine("			ds = new DataSet();")
        outfile.WriteLine("			da.Fill(ds);")
        outfile.WriteLine("")
        ' An empty result leaves Table null, which is what the emitted method returns.
        outfile.WriteLine("			if (ds.Tables.Count > 0) {")
        outfile.WriteLine("				if (ds.Tables[0].Rows.Count > 0) {")
        outfile.WriteLine("					Table = ds.Tables[0];")
        outfile.WriteLine("				}")
        outfile.WriteLine("			}")
        outfile.WriteLine("			conn.Close();")
        outfile.WriteLine("			return Table;")
        outfile.WriteLine("		} catch (Exception ex) {")
        outfile.WriteLine("			conn.Close();")
        outfile.WriteLine("			throw ex;")
        If (m_SuppressComments = False) Then
            outfile.WriteLine("			// TODO: Add code here to catch any kind of error.")
            outfile.WriteLine("			// An error would only occur here if 1) The SQL server is down")
            outfile.WriteLine("			// or cannot be reached or 2) The GetAll stored procedure cannot")
            outfile.WriteLine("			// be found or 3) You are timing out because you are trying to pull too much data")
        End If
        outfile.WriteLine("		}")
        outfile.WriteLine("		conn.Close();")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Writes the using directives, then opens namespace DataLayer, a region and a partial class
    ''' named by SafeCSName(TableName). The class brace, the region and the namespace brace are all
    ''' left open, so code written after this must close them in that order.
    ''' </summary>
    Private Sub WritePartialClassHeaderCS(ByVal outfile As IO.StreamWriter, ByVal TableName As String)
        If m_SuppressComments = False Then
            outfile.WriteLine("// Import needed namespaces")
        End If
        outfile.WriteLine("using System;")
        outfile.WriteLine("using System.Data;")
        outfile.WriteLine("using System.Collections;")
        outfile.WriteLine("")
        ' C# requires every part of a partial class to share one namespace, so the other generated
        ' parts of this class must also sit in DataLayer.
        outfile.WriteLine("namespace DataLayer ")
        outfile.WriteLine("{")
        outfile.WriteLine("")
        outfile.WriteLine("#region """ + SafeCSName(TableName) + " Custom Query Class""")
        outfile.WriteLine("public partial class " + SafeCSName(TableName))
        outfile.WriteLine("{")
    End Sub

#End Region

    


End Class
