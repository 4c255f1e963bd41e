' Generates C# source text for the data-access members of a SQL Server table and writes it line by
' line to a StreamWriter. The Delete and Save writers, the per-foreign-key GetBy writer and the
' GetAll writer each build methods that call stored procedures through SqlCommand. Procedure
' names, key columns and parameter types come from schema helpers such as GetStoredProcedureName,
' GetPrimaryKey, GetSQLType, GetFields and GetForeignKeys. The shared settings m_SuppressComments,
' m_FalseErase, m_FalseEraseField and m_dotNetVersion change what text is written. The emitted
' methods use members they do not declare themselves, so the target class must supply m_IsDirty,
' m_IsUpdate, one m_ field per column, my-prefixed related objects and the connection-string
' getters.
Imports System.IO
Imports System.Reflection


Partial Public Class SQLServerPlugin
	Implements LGInterfaces.ILGSQLPlugin, LGInterfaces.ILGVBPlugin, LGInterfaces.ILGCSPlugin


#Region "Data Specific Routines"
	'This routine creates the delete sub for the table
	Public Function DataWriteDeleteSub(ByVal outfile As StreamWriter, ByVal TableName As String) As Boolean Implements LGInterfaces.ILGCSPlugin.DataWriteDeleteSub
		' Holds the actual column used for soft deletes; it stays empty unless a matching Boolean
		' column is found, and an empty value turns every soft-delete branch below off.
		Dim FalseEraseFieldName As String

		' This writes out the false delete routine if requested

		' See if table has a primary key, if not skip this part
		If Not HasPrimaryKey(TableName) Then Return False

		FalseEraseFieldName = ""
		' Fields are looked up only when soft delete is switched on; otherwise the name stays
		' empty and only the hard-delete form is written.
		If m_FalseErase = True Then
			' Try to get false erase field name
			Dim fields As LGInterfaces.LGFieldCollection
			Dim field As LGInterfaces.LGField

			fields = GetFields(TableName)

			' This set up by request. Perform an apparent delete (update) instead of an
			' actual delete.
			For Each field In fields
				' The match ignores case but requires a Boolean column, so a setting of "deleted"
				' matches a Boolean column named "Deleted" but not an Integer column of that name;
				' the column's own casing is kept because it becomes part of the emitted m_ field
				' name.
				If (field.FieldName.ToLower = m_FalseEraseField.ToLower And field.FieldType = OleDb.OleDbType.Boolean) Then
					FalseEraseFieldName = field.FieldName
					Exit For
				End If
			Next
		End If

        ' Write out the routine
        outfile.WriteLine("#region ""Delete SubRoutine""")
        ' With soft delete active, an extra Delete(bool TrueDelete) overload is written: passing
        ' false calls the soft Delete(), and passing true runs the real delete stored procedure
        ' inline.
        If (m_FalseErase = True) And (FalseEraseFieldName <> "") Then
            outfile.WriteLine("	public void Delete(bool TrueDelete)")
            outfile.WriteLine("	{")
            outfile.WriteLine("		if (TrueDelete == false) {")
            outfile.WriteLine("			Delete();")
            outfile.WriteLine("		} else {")
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This variable holds the name of the stored procedure that")
                outfile.WriteLine("		// is called to retrieve the record")
            End If
            ' The procedure name is resolved now and baked into the emitted C# as a string
            ' literal, so renaming the procedure later means regenerating the class.
            outfile.Write("		string storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine(""";")
            outfile.WriteLine("		System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This holds our connection string to the database")
            End If
            outfile.WriteLine("		string ConnectionString = GetConnectString();")
            outfile.WriteLine("		System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This sets up the SQL stored procedure parameter")
            End If
            ' The parameter is named "@" plus the key column, and its SqlDbType member name comes
            ' from GetSQLType; for primary key "ID" this writes cmd.Parameters.Add("@ID",
            ' SqlDbType.<type>) and then assigns this.m_ID as its value.
            outfile.Write("		cmd.Parameters.Add(""@" & GetPrimaryKey(TableName))
            outfile.WriteLine(""", SqlDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ");")
            outfile.WriteLine("		cmd.Parameters[""@" & GetPrimaryKey(TableName) & """].Value = this.m_" & GetPrimaryKey(TableName) & ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			conn.Open();")
            outfile.WriteLine("			cmd.ExecuteNonQuery();")
            outfile.WriteLine("		} catch (Exception ex) {")
            outfile.WriteLine("			conn.Close();")
            outfile.WriteLine("			throw ex;")
            If m_SuppressComments = False Then
                outfile.WriteLine("			// TODO: You may want to add code here to handle any kind")
                outfile.WriteLine("			// error that could occur. If the stored procedures were NOT")
                outfile.WriteLine("			// modified, then only one of three things usually can throw an error here.")
                outfile.WriteLine("			// Possibility number one: The SQL Server is down or cannot be accessed for some reason")
                outfile.WriteLine("			// or possibility number two: The stored procedure can not be found")
                outfile.WriteLine("			// or possibility number three: the record cannot be deleted, possibly because")
                outfile.WriteLine("			// of a foreign key conflict")
            End If
            outfile.WriteLine("		}")
            ' On success the connection is closed after ExecuteNonQuery, and the extra brace that
            ' follows closes the else branch of the TrueDelete test.
            outfile.WriteLine("		conn.Close();")
            outfile.WriteLine("		}")
            outfile.WriteLine("	}")
            outfile.WriteLine("")
        End If

        If m_SuppressComments = False Then
            outfile.WriteLine("	// This is the Delete Sub. It deletes the currently loaded record")
        End If
        ' The parameterless Delete is always written, and its body depends on whether a
        ' soft-delete column was found.
        outfile.WriteLine("	public void Delete()")
        outfile.WriteLine("	{")
        ' A soft delete sets the flag column to true and marks the record dirty, because the
        ' emitted Save only reaches the database when m_IsDirty is set; the row is then written
        ' through the update or insert procedure instead of being removed.
        If (m_FalseErase = True) And (FalseEraseFieldName <> "") Then
            outfile.WriteLine("		this.m_" & FalseEraseFieldName & " = true;")
            outfile.WriteLine("		this.m_IsDirty = true;")
            outfile.WriteLine("		this.Save();")
        Else
            ' Without soft delete, the body repeats the hard-delete text of the overload's true
            ' branch, so any change to one copy should be made to the other as well.
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This variable holds the name of the stored procedure that")
                outfile.WriteLine("		// is called to retrieve the record")
            End If
            outfile.Write("		string storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Delete))
            outfile.WriteLine(""";")
            outfile.WriteLine("		System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This holds our connection string to the database")
            End If
            outfile.WriteLine("		string ConnectionString = GetConnectString();")
            outfile.WriteLine("		System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            If m_SuppressComments = False Then
                outfile.WriteLine("		// This sets up the SQL stored procedure parameter")
            End If
            outfile.Write("		cmd.Parameters.Add(""@" & GetPrimaryKey(TableName))
            outfile.WriteLine(""", SqlDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ");")
            outfile.WriteLine("		cmd.Parameters[""@" & GetPrimaryKey(TableName) & """].Value = this.m_" & GetPrimaryKey(TableName) & ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			conn.Open();")
            outfile.WriteLine("			cmd.ExecuteNonQuery();")
            outfile.WriteLine("		} catch (Exception ex) {")
            outfile.WriteLine("			conn.Close();")
            outfile.WriteLine("			throw ex;")
            If m_SuppressComments = False Then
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

        ' Return a value indicating whether a "faux" delete is allowed by the calling module
        If (m_FalseErase = True) And (FalseEraseFieldName <> "") Then
            Return True
        End If
        Return False
    End Function

    'This routine creates the save sub for the tables
    Public Sub DataWriteSaveSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteSaveSub
        Dim ThereIsAPK As Boolean
        Dim flds As LGInterfaces.LGFieldCollection
        Dim fld As LGInterfaces.LGField
        Dim fk As DataTable

        ' Views get no Save method, because nothing is written for them before the early exit.
        If IsView(TableName) Then Exit Sub

        ThereIsAPK = HasPrimaryKey(TableName)
        ' Each row of this table describes one foreign key and must provide FKCOLUMN_NAME, which
        ' is read both here and by the GetBy writer.
        fk = GetForeignKeys(TableName)

        ' This is the save routine.
        outfile.WriteLine("#region ""Save Subroutine""")
        outfile.WriteLine("	")
        If m_SuppressComments = False Then
            outfile.WriteLine("	// This sub will either insert or update the current record into the table")
        End If
        outfile.WriteLine("	public void Save()")
        outfile.WriteLine("	{")
        If m_SuppressComments = False Then
            outfile.WriteLine("		// This variable holds the name of the stored procedure that")
            outfile.WriteLine("		// is called to retrieve the record")
        End If
        outfile.WriteLine("		string storedProcedure = null;")
        outfile.WriteLine("		System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
        If m_SuppressComments = False Then
            outfile.WriteLine("		// This holds our connection string to the database")
        End If
        outfile.WriteLine("		string ConnectionString = GetConnectString();")
        outfile.WriteLine("		System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
        outfile.WriteLine("")
        ' Related objects are saved before this record, each only if its my-prefixed reference is
        ' set; for a foreign key column CustomerID the emitted text calls myCustomerID.Save() when
        ' myCustomerID is not null.
        If fk.Rows.Count > 0 Then
            If m_SuppressComments = False Then
                outfile.WriteLine("		// Before we save or update our record, we want update our foreign keys first.")
            End If
            For Each f As DataRow In fk.Rows
                outfile.WriteLine("		if ((this.my" & CStr(f.Item("FKCOLUMN_NAME")) & " != null)) {")
                outfile.WriteLine("			my" & CStr(f.Item("FKCOLUMN_NAME")) & ".Save();")
                outfile.WriteLine("		}")
                outfile.WriteLine("")
            Next
        End If
        If m_SuppressComments = False Then
            outfile.WriteLine("		// Only update if this record is ""dirty""")
        End If
        ' All database work in the emitted Save sits inside this dirty test, so a clean record
        ' makes no call of its own even though its related objects above are still saved.
        outfile.WriteLine("		if (m_IsDirty) {")
        outfile.WriteLine("			conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("			cmd.Connection = conn;")
        outfile.WriteLine("			cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("")

        ' The key parameter is added once here, before the branch, and the update and insert
        ' branches later set its value and direction differently.
        If ThereIsAPK Then
            outfile.Write("			cmd.Parameters.Add(""@")
            outfile.WriteLine(GetPrimaryKey(TableName) & """, SqlDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ");")
        End If
        outfile.WriteLine("")

        ' Do the params here
        flds = GetFields(TableName)
        ' Every column except the key and computed columns gets a parameter; the key already has
        ' one, and computed columns are skipped because their values cannot be written.
        For Each fld In flds
            If ThereIsAPK Then
                ' This key comparison is case-sensitive, unlike the case-insensitive soft-delete
                ' column match above.
                If fld.FieldName = GetPrimaryKey(TableName) Then GoTo SaveSkipCode
            End If

            If IsComputedField(TableName, fld.FieldName) Then
                GoTo SaveSkipCode
            End If

            If m_SuppressComments = False Then
                outfile.WriteLine("			// Add " & fld.FieldName & " as a parameter")
            End If
            outfile.Write("			cmd.Parameters.Add(""@")
            outfile.WriteLine(fld.FieldName & """, SqlDbType." & GetSQLType(TableName, fld.FieldName) & ");")

            ' Integer and Boolean fields are tested against their zero value instead of null; a
            ' field holding 0 or false therefore takes the else branch, which writes the same 0 or
            ' false, so the parameter value ends up the same either way.
            If (fld.FieldType = OleDb.OleDbType.Integer) Or (fld.FieldType = OleDb.OleDbType.Boolean) Then
                ' This relies on the DotNetVersions enum being ordered by release. default(T) is
                ' used only from dotNet20 on; earlier targets get the literal 0 or false.
                If m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20 Then
                    outfile.WriteLine("			if (this.m_" & fld.FieldName & " != default(" & GetCSType(fld.FieldType) & ")) {")
                Else
                    If fld.FieldType = OleDb.OleDbType.Integer Then
                        outfile.WriteLine("			if (this.m_" & fld.FieldName & " != 0) {")
                    ElseIf fld.FieldType = OleDb.OleDbType.Boolean Then
                        outfile.WriteLine("			if (this.m_" & fld.FieldName & " != false) {")
                    End If
                End If
            Else
                ' All other field types are tested against null, and a null value falls through to
                ' the typed default written in the else branch.
                outfile.WriteLine("			if (this.m_" & fld.FieldName & " != null) {")
            End If
            outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = this.m_" & fld.FieldName & ";")
            outfile.WriteLine("			} else {")
            ' The else branch supplies a typed fallback: 0 for integer types, false for Boolean,
            ' an empty string for character types, 0.0 for floating and decimal types, and DBNull
            ' for dates; a type matching no Case gets an empty else block.
            Select Case fld.FieldType
                Case OleDb.OleDbType.BigInt, OleDb.OleDbType.Integer, OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedBigInt, OleDb.OleDbType.UnsignedInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedTinyInt, OleDb.OleDbType.SmallInt
                    outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = 0;")
                Case OleDb.OleDbType.Boolean
                    outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = false;")
                Case OleDb.OleDbType.Char, OleDb.OleDbType.VarChar, OleDb.OleDbType.VarWChar, OleDb.OleDbType.WChar
                    outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = """";")
                Case OleDb.OleDbType.Single, OleDb.OleDbType.Double, OleDb.OleDbType.Numeric, OleDb.OleDbType.Decimal, OleDb.OleDbType.Currency, OleDb.OleDbType.VarNumeric
                    outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = 0.0;")
                ' Date columns receive DBNull so the database stores NULL rather than an invented
                ' date.
                Case OleDb.OleDbType.DBDate, OleDb.OleDbType.Date
                    outfile.WriteLine("				cmd.Parameters[""@" & fld.FieldName & """].Value = System.DBNull.Value;")
            End Select
            outfile.WriteLine("			}")
            outfile.WriteLine("")
' The GoTo statements above jump here to skip a column, going straight on to the next field.
SaveSkipCode:
        Next

        If m_SuppressComments = False Then
            outfile.WriteLine("			// Test to see if we are updating or inserting")
        End If
        ' m_IsUpdate on the generated object decides at run time whether the update or the insert
        ' procedure runs; both names are fixed when the code is generated.
        outfile.WriteLine("			if (m_IsUpdate == true) {")
        outfile.WriteLine("				storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Update) & """;")
        outfile.WriteLine("				cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")
        ' On update the key is an input parameter that identifies the row being changed.
        If ThereIsAPK Then
            outfile.Write("				cmd.Parameters[""@" & GetPrimaryKey(TableName))
            outfile.WriteLine("""].Value = this.m_" & GetPrimaryKey(TableName) & ";")
            outfile.Write("				cmd.Parameters[""@" & GetPrimaryKey(TableName))
            outfile.WriteLine("""].Direction = ParameterDirection.Input;")
        End If
        outfile.WriteLine("				try {")
        outfile.WriteLine("					conn.Open();")
        outfile.WriteLine("					cmd.ExecuteNonQuery();")
        outfile.WriteLine("				} catch (Exception ex) {")
        outfile.WriteLine("					conn.Close();")
        outfile.WriteLine("					throw ex;")
        If m_SuppressComments = False Then
            outfile.WriteLine("					// TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					// There are many reasons why an error could occur here, such")
            outfile.WriteLine("					// as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					// being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				}")
        outfile.WriteLine("				conn.Close();")
        outfile.WriteLine("			} else {")
        outfile.WriteLine("				storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & """;")
        outfile.WriteLine("				cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")
        If ThereIsAPK Then
            outfile.Write("				cmd.Parameters[""@" & GetPrimaryKey(TableName))
            outfile.WriteLine("""].Value = this.m_" & GetPrimaryKey(TableName) & ";")
            outfile.Write("				cmd.Parameters[""@" & GetPrimaryKey(TableName))
            ' For an identity key the insert marks the parameter as Output so the value the
            ' database generates comes back; otherwise the caller's key value is sent as Input.
            If IsPrimaryKeyIdentity(TableName) Then
                outfile.WriteLine("""].Direction = ParameterDirection.Output;")
            Else
                outfile.WriteLine("""].Direction = ParameterDirection.Input;")
            End If
        End If
        outfile.WriteLine("				try {")
        outfile.WriteLine("					conn.Open();")
        outfile.WriteLine("					cmd.ExecuteNonQuery();")
        outfile.WriteLine("				} catch (Exception ex) {")
        outfile.WriteLine("					conn.Close();")
        outfile.WriteLine("					throw ex;")
        If m_SuppressComments = False Then
            outfile.WriteLine("					// TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					// There are many reasons why an error could occur here, such")
            outfile.WriteLine("					// as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					// being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				}")

        ' After the insert the key is read back from its parameter and cast to the key column's C#
        ' type, giving for key "ID" a line of the form this.m_ID =
        ' (<type>)cmd.Parameters["@ID"].Value; for an Input key this simply reads back the value
        ' already sent.
        If ThereIsAPK Then
            outfile.Write("				this.m_" & GetPrimaryKey(TableName))
            outfile.Write(" = (" & GetCSType(GetPrimaryKeyType(TableName)) & ")cmd.Parameters[""@" & GetPrimaryKey(TableName))
            outfile.WriteLine("""].Value;")
        End If

        outfile.WriteLine("				conn.Close();")
        outfile.WriteLine("			}")
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    'This routine creates the special getbyxx routines that are usually at the top
    'of the data class
    Public Sub DataWriteGetBySubs(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetBySubs
        ' One GetBy method is written per foreign key row, so a table with no foreign keys
        ' produces no output from this routine.
        Dim fks As DataTable
        Dim NewRow As DataRow

        ' This will write out the get by(x) routines based on foreign keys present in
        ' the TableName table

        fks = GetForeignKeys(TableName)
        For Each NewRow In fks.Rows
            ' Write out this sub
            outfile.WriteLine("#region ""GetBy" & CStr(NewRow("FKCOLUMN_NAME")) & " SubRoutine""")
            If m_SuppressComments = False Then
                outfile.WriteLine("	// This function will retrieve records based on the foreign key passed to it")
            End If
            ' The method is named GetBy plus the foreign key column, and its argument type comes
            ' from the referenced primary key column; a CustomerID column pointing at Customers.ID
            ' yields GetByCustomerID(<type of Customers.ID> CustomerID).
            outfile.WriteLine("	public static DataTable GetBy" & CStr(NewRow("FKCOLUMN_NAME")) & "(" & GetCSType(GetSQLType(CStr(NewRow("PKTABLE_NAME")), CStr(NewRow("PKCOLUMN_NAME")))) & " " & CStr(NewRow("FKCOLUMN_NAME")) & ")")
            outfile.WriteLine("	{")
            ' This procedure name is built directly as "sp" + table + "GetBy" + column instead of
            ' through GetStoredProcedureName, so the database must contain a procedure with
            ' exactly that name.
            outfile.WriteLine("		string storedProcedure = ""sp" & TableName & "GetBy" & CStr(NewRow("FKCOLUMN_NAME")) & """;")
            outfile.WriteLine("		System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
            ' This method and GetAll call GetConnectionString, while the emitted Delete and Save
            ' call GetConnectString, so the target class must provide each name that appears in
            ' its output.
            outfile.WriteLine("		string ConnectionString = GetConnectionString();")
            outfile.WriteLine("		System.Data.SqlClient.SqlConnection Conn = new System.Data.SqlClient.SqlConnection();")
            outfile.WriteLine("")
            outfile.WriteLine("		Conn.ConnectionString = ConnectionString;")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
            outfile.WriteLine("		cmd.Connection = Conn;")
            outfile.WriteLine("		cmd.CommandText = storedProcedure;")
            ' The parameter's SqlDbType is taken from the referenced table's key column, not from
            ' the foreign key column itself.
            outfile.WriteLine("		cmd.Parameters.Add(""@" & CStr(NewRow("FKCOLUMN_NAME")) & """, SqlDbType." & GetSQLType(CStr(NewRow("PKTABLE_NAME")), CStr(NewRow("PKCOLUMN_NAME"))) & ");")
            outfile.WriteLine("		cmd.Parameters[""@" & CStr(NewRow("FKCOLUMN_NAME")) & """].Value = " & CStr(NewRow("FKCOLUMN_NAME")) & ";")
            outfile.WriteLine("")
            outfile.WriteLine("		try {")
            outfile.WriteLine("			DataSet ds;")
            outfile.WriteLine("			System.Data.SqlClient.SqlDataAdapter da;")
            outfile.WriteLine("			DataTable Table = null;")
            outfile.WriteLine("")
            outfile.WriteLine("			Conn.Open();")
            outfile.WriteLine("			da = new System.Data.SqlClient.SqlDataAdapter();")
            outfile.WriteLine("			da.SelectCommand = cmd;")
            outfile.WriteLine("")
            outfile.WriteLine("			ds = new DataSet();")
            outfile.WriteLine("			da.Fill(ds);")
            outfile.WriteLine("")
            ' The emitted method returns null both when no result set comes back and when it has
            ' zero rows, so callers must test for null rather than check Rows.Count.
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

    'This routine creates the special getAll() sub
    Public Sub DataWriteGetAllSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetAllSub
        ' This subroutine should write out a block of code that returns ALL the records
        ' from the TableName table.

        outfile.WriteLine("#region ""GetAll SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine("	// This function will retrieve ALL the rows in the table")
            outfile.WriteLine("	// Use common sense when using this function. Obviously this ")
            outfile.WriteLine("	// should not be used on large tables. Usually this function is")
            outfile.WriteLine("	// used just before populating a drop down list.")
        End If
        outfile.WriteLine("	public static DataTable GetAll()")
        outfile.WriteLine("	{")
        ' Unlike GetBy, the GetAll procedure name comes from GetStoredProcedureName, so it follows
        ' the same naming as the Delete, Update and Insert procedures.
        outfile.WriteLine("		string storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & """;")
        outfile.WriteLine("		System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
        outfile.WriteLine("		string ConnectionString = GetConnectionString();")
        outfile.WriteLine("		System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
        outfile.WriteLine("")
        outfile.WriteLine("		conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("		cmd.Connection = conn;")
        outfile.WriteLine("		cmd.CommandText = storedProcedure;")
        outfile.WriteLine("")
        outfile.WriteLine("		try {")
        outfile.WriteLine("			DataSet ds;")
        outfile.WriteLine("			System.Data.SqlClient.SqlDataAdapter da;")
        outfile.WriteLine("			DataTable Table = null;")
        outfile.WriteLine("")
        outfile.WriteLine("			conn.Open();")
        outfile.WriteLine("			da = new System.Data.SqlClient.SqlDataAdapter();")
        outfile.WriteLine("			da.SelectCommand = cmd;")
        outfile.WriteLine("")
        outfile.WriteLine("			ds = new DataSet();")
        outfile.WriteLine("			da.Fill(ds);")
        outfile.WriteLine("")
        ' As in GetBy, an empty result gives null instead of an empty DataTable.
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
        If m_SuppressComments = False Then
            outfile.WriteLine("			// TODO: Add code here to catch any kind of error.")
            outfile.WriteLine("			// An error would only occur here if 1) The SQL server is down")
            outfile.WriteLine("			// or cannot be reached or 2) The GetAll stored procedure cannot")
            outfile.WriteLine("			// be found or 3) You are timing out because you are trying to pull too much data")
        End If
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

#End Region

#Region "Utility Routines"

    ''' <summary>
    ''' Writes the using lines, then opens the DataLayer namespace, a region and a partial class
    ''' named by SafeCSName(TableName); all three are left open, so whatever writes after this
    ''' header must add the closing #endregion and both closing braces.
    ''' </summary>
    Private Sub WritePartialClassHeaderCS(ByVal outfile As StreamWriter, ByVal TableName As String)

        If m_SuppressComments = False Then outfile.WriteLine("// Import needed namespaces")
        outfile.WriteLine("using System;")
        outfile.WriteLine("using System.Data;")
        outfile.WriteLine("using System.Collections;")
        outfile.WriteLine("")
        outfile.WriteLine("namespace DataLayer ")
        outfile.WriteLine("{")
        outfile.WriteLine("")
        outfile.WriteLine("#region """ & SafeCSName(TableName) & " Custom Query Class""")
        outfile.WriteLine("public partial class " & SafeCSName(TableName))
        outfile.WriteLine("{")
    End Sub

#End Region

End Class
