Imports LGInterfaces
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Reflection
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Windows.Forms

Partial Public Class SQLServerPlugin
    Implements ILGCSPlugin, ILGVBPlugin, ILGSQLPlugin

#Region "Delete Sub Methods"
    ' Can push down a "fake" delete
    Public Function DataWriteDeleteSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) As Boolean Implements ILGVBPlugin.DataWriteDeleteSub
        ' The generated Delete passes only the primary key to the stored procedure, so without
        ' a key no sub is written.
        Dim hasPK As Boolean = HasPrimaryKey(TableName)
        If hasPK = False Then
            ' we can't write the sub
            Return False
        End If

        ' An empty string means no usable soft-delete column was found. Every later branch
        ' tests this together with m_FalseErase.
        Dim FalseEraseField As String = ""

        ' look for a false erase field
        If m_FalseErase = True Then
            ' The field list is fetched only when soft delete is switched on, so tables that will
            ' get a plain Delete never pay for a GetFields call here.
            Dim fields As LGFieldCollection
            fields = Me.GetFields(TableName)
            Dim field As LGField
            For Each field In fields
                ' The match ignores case, only a Boolean column qualifies, and the first match
                ' wins.
                If field.FieldName.ToLower() = Me.m_FalseEraseField.ToLower() And field.FieldType = OleDbType.Boolean Then
                    ' The schema's own spelling of the column is kept rather than
                    ' m_FalseEraseField, so the generated member m_<column> and the generated
                    ' comments use the column's real casing. For example, a setting of "deleted"
                    ' matched against a Boolean column "Deleted" writes Me.m_Deleted below.
                    FalseEraseField = field.FieldName
                    Exit For
                End If
            Next
        End If

        ' Each generated section is wrapped in its own #Region block, and the matching #End Region
        ' is written near the end of this method in every path that writes anything.
        outfile.WriteLine("#Region ""Delete SubRoutine""")
        ' m_SuppressComments only gates the generic header comment here. The soft-delete
        ' explanation written just below is emitted whenever that form is chosen, whether or not
        ' comments are suppressed.
        If m_SuppressComments = False Then
            outfile.WriteLine("	' This is the Delete Sub. It deletes the currently loaded record")
        End If
        ' The same two-part test, flag on and a column found, picks the signature, the If/Else
        ' wrapper, the closing End If and the return value. All four must agree for the output to
        ' compile and for the caller to learn which form it got.
        If m_FalseErase = True And FalseEraseField <> "" Then
            outfile.WriteLine("	' This sub will not really delete the row from the database.")
            outfile.WriteLine("	' Instead, it just emulates a delete by setting """ & FalseEraseField & """ to true.")
            outfile.WriteLine("	' The stored procedures in the database are programmed not to")
            outfile.WriteLine("	' pull any records where """ & FalseEraseField & """ is set to true.")
            outfile.WriteLine("	' You can perform a real delete by passing a True value to this subroutine.")
            ' TrueDelete defaults to False, so a plain call to Delete() performs the soft
            ' delete.
            outfile.WriteLine("	Public Sub Delete(Optional ByVal TrueDelete As Boolean = False)")
        Else
            ' Without a usable flag column the sub takes no argument. Calling code written against
            ' the soft-delete form, such as Delete(True), stops compiling if the column disappears
            ' or false erase is switched off before regeneration.
            outfile.WriteLine("	Public Sub Delete()")
        End If
        ' This opens "If TrueDelete = False Then ... Else" in the generated code. The matching
        ' "End If" is written only under the identical condition further down, so both
        ' conditions must stay the same or the generated sub will not compile.
        If m_FalseErase = True And FalseEraseField <> "" Then
            ' implement the false erase

            outfile.WriteLine("		If TrueDelete = False Then")
            ' A soft delete only sets the flag column and marks the record dirty so the
            ' generated Save actually writes it. Save skips the database when m_IsDirty is
            ' False.
            outfile.WriteLine("			Me.m_" & FalseEraseField & " = True")
            outfile.WriteLine("			Me.m_IsDirty = True")
            outfile.WriteLine("			Me.Save()")
            ' The Else opened here encloses the real stored procedure call written below. Passing
            ' True skips the flag update and Save and deletes the row for real.
            outfile.WriteLine("		Else")
        End If
        If m_SuppressComments = False Then
            outfile.WriteLine("		' This variable holds the name of the stored procedure that")
            outfile.WriteLine("		' is called to retrieve the record")
        End If
        ' The opening quote is written here and the closing quote by the next line, producing
        ' a string literal in the output.
        outfile.Write("		Dim storedProcedure As String = " & Chr(34) & Me.GetStoredProcedureName(TableName, ProcedureTypes.Delete))
        outfile.WriteLine("""")
        ' The command and connection are created fresh inside each generated call, so no
        ' connection state is shared between generated methods or between calls.
        outfile.WriteLine("		Dim cmd As New SqlClient.SqlCommand")
        If m_SuppressComments = False Then
            outfile.WriteLine("		' This holds our connection string to the database")
        End If
        outfile.WriteLine("		Dim ConnectionString As String = GetConnectString()")
        outfile.WriteLine("		Dim conn As New SqlClient.SqlConnection")
        outfile.WriteLine("")
        outfile.WriteLine("		conn.ConnectionString = ConnectionString")
        ' The command is bound to the connection and set to call a stored procedure by name before
        ' the connection is opened inside the Try block.
        outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("		cmd.Connection = conn")
        outfile.WriteLine("		cmd.CommandText = storedProcedure")
        If m_SuppressComments = False Then
            outfile.WriteLine("		' This sets up the SQL stored procedure parameter")
        End If
        ' The parameter name is "@" plus the key column name, so the delete procedure must
        ' declare a parameter with exactly that name.
        outfile.Write("		cmd.Parameters.Add(""@" & GetPrimaryKey(TableName))
        ' GetSQLType's result is written directly after "SqlDbType.", so it must be the name of a
        ' SqlDbType enum member or the generated line will not compile.
        outfile.WriteLine(""", SqlDbType." & Me.GetSQLType(TableName, GetPrimaryKey(TableName)) & ")")
        ' The value comes from the generated m_<key> field, so Delete acts on whichever record the
        ' object currently holds. An object that was never loaded sends that field's default
        ' value.
        outfile.WriteLine("		cmd.Parameters(""@" & GetPrimaryKey(TableName) & """).Value = Me.m_" & GetPrimaryKey(TableName))
        outfile.WriteLine("")
        ' On failure the generated code closes the connection and rethrows, so Delete never
        ' swallows a database error. On success the Close after End Try releases the connection.
        outfile.WriteLine("		Try")
        outfile.WriteLine("			conn.Open()")
        outfile.WriteLine("			cmd.ExecuteNonQuery()")
        outfile.WriteLine("		Catch ex As Exception")
        outfile.WriteLine("			conn.Close()")
        outfile.WriteLine("			Throw ex")
        If m_SuppressComments = False Then
            outfile.WriteLine("			' TODO: You may want to add code here to handle any kind")
            outfile.WriteLine("			' error that could occur. If the stored procedures were NOT")
            outfile.WriteLine("			' modified, then only one of three things usually can throw an error here.")
            outfile.WriteLine("			' Possibility number one: The SQL Server is down or cannot be accessed for some reason")
            outfile.WriteLine("			' or possibility number two: The stored procedure can not be found")
            outfile.WriteLine("			' or possibility number three: the record cannot be deleted, possibly because")
            outfile.WriteLine("			' of a foreign key conflict")
        End If
        outfile.WriteLine("		End Try")
        outfile.WriteLine("		conn.Close()")
        If m_FalseErase = True And FalseEraseField <> "" Then
            outfile.WriteLine("		End If")
        End If
        ' End Sub and #End Region are written in both forms. Only the inner If/Else/End If wrapper
        ' depends on whether the soft-delete column was found.
        outfile.WriteLine("	End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

        ' Returns True only when the soft-delete form was written. It returns False both when
        ' nothing was written (no primary key) and when a plain delete was written.
        If m_FalseErase = True And FalseEraseField <> "" Then
            ' If we pushed down the false erase field, return true
            Return True
        End If

        ' Otherwise (false erase not turned on, or false erase field not found), return false
        Return False
    End Function
#End Region

#Region "DataWriteSaveSub Methods"
    ''' <summary>
    ''' Writes the Save sub. It first saves any loaded referenced objects, then, only when m_IsDirty
    ''' is set, sends the key plus every non-computed column to either the update or the insert
    ''' stored procedure. After an insert it copies the key back into m_&lt;key&gt;. The choice
    ''' between update and insert is made at run time by m_IsUpdate.
    ''' </summary>
    Sub DataWriteSaveSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteSaveSub
        ' Views get no Save sub at all, so the generated class for a view has no Save method.
        If Me.IsView(TableName) = True Then
            ' we can't write the Save Sub
            Exit Sub
        End If
        Dim fields As LGFieldCollection
        Dim hasPK As Boolean = HasPrimaryKey(TableName)
        ' The foreign key rows are read once, before any output. Their FKCOLUMN_NAME values are
        ' used here only to name the my<column> members that are saved first.
        Dim foreignKeyTable As DataTable = Me.GetForeignKeys(TableName)
        Dim row As DataRow
        Dim field As LGField

        outfile.WriteLine("#Region ""Save Subroutine""")
        outfile.WriteLine("	")
        If m_SuppressComments = False Then
            outfile.WriteLine("	' This sub will either insert or update the current record into the table")
        End If
        ' The generated Save reads m_IsUpdate and m_IsDirty but never changes either of them. The
        ' only field it writes is m_<key>, and only after an insert.
        outfile.WriteLine("	Public Sub Save()")
        If m_SuppressComments = False Then
            outfile.WriteLine("		' This variable holds the name of the stored procedure that")
            outfile.WriteLine("		' is called to retrieve the record")
        End If
        ' The procedure name is left unassigned here because the update and insert branches below
        ' each assign their own name before executing.
        outfile.WriteLine("		Dim storedProcedure As String")
        outfile.WriteLine("		Dim cmd As New SqlClient.SqlCommand")
        If m_SuppressComments = False Then
            outfile.WriteLine("		' This holds our connection string to the database")
        End If
        outfile.WriteLine("		Dim ConnectionString As String = GetConnectString()")
        outfile.WriteLine("		Dim conn As New SqlClient.SqlConnection")
        outfile.WriteLine("")
        ' Each referenced object, held in a member named "my" plus the foreign key column, is
        ' saved before this record. This happens outside the m_IsDirty check, so it runs even
        ' when this record is unchanged.
        If foreignKeyTable.Rows.Count > 0 Then
            If m_SuppressComments = False Then
                outfile.WriteLine("		' Before we save or update our record, we want update our foreign keys first.")
            End If
            For Each row In foreignKeyTable.Rows
                ' For a foreign key column CustomerID the generated lines are: If Not
                ' (Me.myCustomerID Is Nothing) Then myCustomerID.Save() End If. A referenced
                ' object that was never loaded is simply skipped.
                outfile.WriteLine("		If Not (Me.my" & CType(row("FKCOLUMN_NAME"), String) & " Is Nothing) Then")
                outfile.WriteLine("			my" & CType(row("FKCOLUMN_NAME"), String) & ".Save()")
                outfile.WriteLine("		End If")
                outfile.WriteLine("")
            Next
        End If
        If m_SuppressComments = False Then
            outfile.WriteLine("		' Only update if this record is ""dirty""")
        End If
        ' The block opened here holds all parameter setup and both procedure calls. Its matching
        ' End If is the last line written before End Sub.
        outfile.WriteLine("		If (m_IsDirty) Then")
        outfile.WriteLine("			conn.ConnectionString = ConnectionString")
        outfile.WriteLine("			cmd.Connection = conn")
        outfile.WriteLine("			cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("")
        ' The key parameter is added once, before the other fields. Its value and direction
        ' are set later, separately in the update and insert branches.
        If hasPK = True Then
            ' Add the primary key parameter
            outfile.Write("			cmd.Parameters.Add(""@")
            ' The key parameter takes its type from GetSQLType like any other column. Its
            ' Direction stays at the SqlParameter default, Input, until a branch below sets it
            ' explicitly.
            outfile.WriteLine(GetPrimaryKey(TableName) & """, SqlDbType." & Me.GetSQLType(TableName, GetPrimaryKey(TableName)) & ")")
        End If
        outfile.WriteLine("")
        ' Parameters are added in the order GetFields returns the columns. SqlClient matches
        ' stored procedure parameters by name, so this order need not match the procedure's
        ' declaration.
        fields = GetFields(TableName)
        For Each field In fields
            ' The primary key is skipped here because it was already added above. Adding it
            ' again would create a duplicate parameter name.
            If hasPK = True Then
                ' skip primary key
                If field.FieldName = GetPrimaryKey(TableName) Then
                    ' Jumping to the label at the end of the loop body acts as "Continue For".
                    GoTo nexit
                End If
            End If
            ' Computed fields are left out of the parameter list; the generated save never
            ' passes them to the update or insert procedure.
            If Me.IsComputedField(TableName, field.FieldName) = True Then
                ' skip computed fields
                GoTo nexit
            End If
            If m_SuppressComments = False Then
                ' Each non-key, non-computed column gets a declaration line, an If/Else that picks
                ' its value, and a blank line. Skipped columns produce no output at all.
                outfile.WriteLine("			' Add " & field.FieldName & " as a parameter")
            End If
            ' Each parameter is named "@" plus the column name, so the insert and update
            ' procedures must use the same names.
            outfile.Write("			cmd.Parameters.Add(""@")
            ' Example: a column Price whose GetSQLType result is Money produces
            ' cmd.Parameters.Add("@Price", SqlDbType.Money).
            outfile.WriteLine(field.FieldName & """, SqlDbType." & Me.GetSQLType(TableName, field.FieldName) & ")")
            ' In VB, "<> Nothing" compares against the type's default value, so 0, False, ""
            ' and the empty date all take the Else branch. Byte() is a reference type, so it
            ' is tested with "Is Nothing" instead. For example, an Integer field holding 0
            ' goes to Else and is still sent as 0. A Date holding its default value is sent as
            ' DBNull.
            If GetVBType(field.FieldType) = "Byte()" Then
                ' test for nothing, since we can't compare an object to a string
                outfile.WriteLine("			If Not (Me.m_" & field.FieldName & " Is Nothing) Then")
            Else
                outfile.WriteLine("			If Me.m_" & field.FieldName & " <> Nothing Then")
            End If

            ' When the field differs from its type's default, the member's value is sent
            ' unchanged.
            outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = Me.m_" & field.FieldName)
            ' The Else branch body depends on the column's OleDbType. A type matching none of the
            ' Case lists below gets no assignment line, so its Else branch is written empty.
            outfile.WriteLine("			Else")
            ' if the value is not set, pass a default value for its type
            Select Case field.FieldType
                ' Every integer width, signed or unsigned, falls back to 0. An Integer field
                ' already at 0 therefore reaches this branch and sends the same 0 it would have
                ' sent from the If branch.
                Case OleDbType.TinyInt, OleDbType.UnsignedTinyInt, OleDbType.SmallInt, OleDbType.UnsignedSmallInt, OleDbType.Integer, OleDbType.UnsignedInt, OleDbType.BigInt, OleDbType.UnsignedBigInt
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = 0")
                ' A Boolean reaches Else only when it is False, and it is sent as False.
                Case OleDbType.Boolean
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = False")
                ' The VB literal here ends in four quote characters, so the generated line reads
                ' .Value = "" and the column receives an empty string. A Nothing string also
                ' compares equal to Nothing and lands here.
                Case OleDbType.VarChar, OleDbType.LongVarChar, OleDbType.Char, OleDbType.VarWChar, OleDbType.WChar
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = """"")

                ' Currency and fractional numeric types send 0.0 when the field is at its default
                ' value.
                Case OleDbType.Currency, OleDbType.Decimal, OleDbType.Double, OleDbType.Numeric, OleDbType.VarNumeric, OleDbType.Single
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = 0.0")
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp
                    ' Dates that are still at their default are sent as DBNull, so the column
                    ' gets NULL rather than the minimum date.
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = System.DBNull.Value")

                ' LongVarBinary columns send Nothing when the field fails the test above.
                Case OleDbType.LongVarBinary
                    outfile.WriteLine("				cmd.Parameters(""@" & field.FieldName & """).Value = Nothing")

            End Select
            outfile.WriteLine("			End If")
            outfile.WriteLine("")
nexit:
        Next
        If m_SuppressComments = False Then
            outfile.WriteLine("			' Test to see if we are updating or inserting")
        End If
        ' m_IsUpdate alone decides between the update and insert procedures; the presence of a
        ' key value does not.
        outfile.WriteLine("			If m_IsUpdate = True Then")
        ' The update procedure name comes from GetStoredProcedureName with ProcedureTypes.Update,
        ' the same naming source the Delete and GetAll writers use.
        outfile.WriteLine("				storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Update) & """")
        outfile.WriteLine("				cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        ' On update the key is always sent as Input with the loaded m_<key> value, whether or not
        ' it is an identity column. The output-direction choice below applies only to inserts.
        If hasPK = True Then
            outfile.Write("				cmd.Parameters(""@" & GetPrimaryKey(TableName))
            outfile.WriteLine(""").Value = Me.m_" & GetPrimaryKey(TableName))
            outfile.Write("				cmd.Parameters(""@" & GetPrimaryKey(TableName))
            outfile.WriteLine(""").Direction = ParameterDirection.Input")
        End If
        ' Each branch opens, executes and closes the connection on its own. The one connection
        ' declared above is therefore opened once per Save that passes the dirty check.
        outfile.WriteLine("				Try")
        outfile.WriteLine("					conn.Open()")
        outfile.WriteLine("					cmd.ExecuteNonQuery()")
        outfile.WriteLine("				Catch ex As Exception")
        outfile.WriteLine("					conn.Close()")
        outfile.WriteLine("					Throw ex")
        If m_SuppressComments = False Then
            outfile.WriteLine("					' TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					' There are many reasons why an error could occur here, such")
            outfile.WriteLine("					' as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					' being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				End Try")
        outfile.WriteLine("				conn.Close()")
        ' Any m_IsUpdate value other than True, including a never-set False, takes the insert
        ' path.
        outfile.WriteLine("			Else")
        outfile.WriteLine("				storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & """")
        outfile.WriteLine("				cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        If hasPK = True Then
            outfile.Write("				cmd.Parameters(""@" & GetPrimaryKey(TableName))
            ' The key value is assigned before its direction is chosen, so the parameter always
            ' carries m_<key> when the command is built.
            outfile.WriteLine(""").Value = Me.m_" & GetPrimaryKey(TableName))
            outfile.Write("				cmd.Parameters(""@" & GetPrimaryKey(TableName))
            ' With an identity key, the parameter is an Output so the insert procedure can
            ' hand back the generated value. Otherwise the caller's key is passed in as Input.
            If Me.IsPrimaryKeyIdentity(TableName) = True Then
                outfile.WriteLine(""").Direction = ParameterDirection.Output")
            Else
                outfile.WriteLine(""").Direction = ParameterDirection.Input")
            End If
        End If
        outfile.WriteLine("				Try")
        outfile.WriteLine("					conn.Open()")
        outfile.WriteLine("					cmd.ExecuteNonQuery()")
        outfile.WriteLine("				Catch ex As Exception")
        outfile.WriteLine("					conn.Close()")
        outfile.WriteLine("					Throw ex")
        If m_SuppressComments = False Then
            outfile.WriteLine("					' TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("					' There are many reasons why an error could occur here, such")
            outfile.WriteLine("					' as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("					' being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("				End Try")
        ' The key is read back only after an insert. With an Input parameter this is the same
        ' value that was passed, and with an Output parameter it is the identity value the
        ' procedure set.
        If hasPK = True Then
            ' If table has a primary key, this sub also returns the primary key
            outfile.Write("				Me.m_" & GetPrimaryKey(TableName))
            ' The returned Object is converted with CType to the type name GetVBType gives for the
            ' key's type, so the record holds the key the insert produced or kept.
            outfile.Write(" = CType(cmd.Parameters(""@" & GetPrimaryKey(TableName))
            outfile.WriteLine(""").Value, " & GetVBType(GetPrimaryKeyType(TableName)) & ")")
        End If
        ' This Close covers a successful insert. The update branch closes its own connection
        ' above, and both Catch blocks close it before rethrowing.
        outfile.WriteLine("				conn.Close()")
        ' Closes the If m_IsUpdate block. The next End If closes the dirty check.
        outfile.WriteLine("			End If")
        ' This closes the "If (m_IsDirty)" block opened above.
        outfile.WriteLine("		End If")
        outfile.WriteLine("	End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

#End Region

#Region "DataWriteGetBySubsSub Methods"
    ''' <summary>
    ''' Writes one Shared GetBy&lt;column&gt; function per foreign key row of the table. Each runs a
    ''' stored procedure with the foreign key value and returns its first result table. A table with
    ''' no foreign keys gets no output from this method, not even an empty region.
    ''' </summary>
    Public Sub DataWriteGetBySubsVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteGetBySubs
        ' get the foreign key table
        Dim foreignKeyTable As DataTable = Me.GetForeignKeys(TableName)
        Dim row As DataRow
        ' One GetBy function is written per foreign key row, named after the foreign key
        ' column.
        For Each row In foreignKeyTable.Rows
            ' Example: for table Orders with foreign key column CustomerID, this writes the region
            ' "GetByCustomerID SubRoutine" and a function GetByCustomerID(ByVal CustomerID As ...)
            ' that calls spOrdersGetByCustomerID with parameter @CustomerID.
            outfile.WriteLine("#Region """ & "GetBy" & CType(row("FKCOLUMN_NAME"), String) & " SubRoutine""")
            If m_SuppressComments = False Then
                outfile.WriteLine("	' This function will retrieve records based on the foreign key passed to it")
            End If
            ' The parameter type comes from the referenced primary key column (PKTABLE_NAME,
            ' PKCOLUMN_NAME), not from the foreign key column.
            outfile.WriteLine("	Public Shared Function GetBy" & CType(row("FKCOLUMN_NAME"), String) & "(ByVal " & CType(row("FKCOLUMN_NAME"), String) & " As " & Me.GetVBType(Me.GetSQLType(CType(row("PKTABLE_NAME"), String), CType(row("PKCOLUMN_NAME"), String))) & ") As DataTable")
            ' This procedure name is built as "sp" + table + "GetBy" + column rather than
            ' through GetStoredProcedureName, so the procedure in the database must follow
            ' that exact pattern.
            outfile.WriteLine("		Dim storedProcedure As String = ""sp" & TableName & "GetBy" & CType(row("FKCOLUMN_NAME"), String) & """")
            outfile.WriteLine("		Dim cmd As New SqlClient.SqlCommand")
            ' The generated code calls GetConnectionString unqualified. DataCreateUniversalFileVB
            ' writes a Shared function with that name on DataLayer.Universal.
            outfile.WriteLine("		Dim ConnectionString As String = GetConnectionString()")
            ' VB identifiers are not case-sensitive, so Conn and conn in the generated function
            ' name the same variable.
            outfile.WriteLine("		Dim Conn As New SqlClient.SqlConnection")
            outfile.WriteLine("")
            outfile.WriteLine("		conn.ConnectionString = ConnectionString")
            outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure")
            outfile.WriteLine("		cmd.Connection = Conn")
            outfile.WriteLine("		cmd.CommandText = storedProcedure")
            ' The parameter is named after the foreign key column, but its SqlDbType comes from
            ' the referenced primary key column, the same source that sets the function's argument
            ' type.
            outfile.WriteLine("		cmd.Parameters.Add(""@" & CType(row("FKCOLUMN_NAME"), String) & """, SqlDbType." & Me.GetSQLType(CType(row("PKTABLE_NAME"), String), CType(row("PKCOLUMN_NAME"), String)) & ")")
            ' The value is the function's own argument, which was given the same name as the
            ' column.
            outfile.WriteLine("		cmd.Parameters(""@" & CType(row("FKCOLUMN_NAME"), String) & """).Value = " & CType(row("FKCOLUMN_NAME"), String))
            outfile.WriteLine("")
            outfile.WriteLine("		Try")
            outfile.WriteLine("			Dim ds As DataSet")
            outfile.WriteLine("			Dim da As SqlClient.SqlDataAdapter")
            ' Table stays Nothing unless the first result set has at least one row.
            outfile.WriteLine("			Dim Table As DataTable = Nothing")
            outfile.WriteLine("")
            ' The connection is opened before Fill. SqlDataAdapter.Fill leaves an already open
            ' connection open, so the generated code closes it itself before returning.
            outfile.WriteLine("			Conn.Open()")
            outfile.WriteLine("			da = New SqlClient.SqlDataAdapter")
            outfile.WriteLine("			da.SelectCommand = cmd")
            outfile.WriteLine("")
            outfile.WriteLine("			ds = New DataSet()")
            outfile.WriteLine("			da.Fill(ds)")
            outfile.WriteLine("")
            ' The generated function returns Nothing, not an empty table, when the procedure
            ' yields no rows. Callers must test for Nothing.
            outfile.WriteLine("			If ds.Tables.Count > 0 Then")
            outfile.WriteLine("				If ds.Tables(0).Rows.Count > 0 Then")
            outfile.WriteLine("					Table = ds.Tables(0)")
            outfile.WriteLine("				End If")
            outfile.WriteLine("			End If")
            ' The connection is closed before Return in the success path and inside Catch before
            ' the rethrow.
            outfile.WriteLine("			conn.Close()")
            outfile.WriteLine("			Return Table")
            outfile.WriteLine("		Catch ex As Exception")
            outfile.WriteLine("			Conn.Close()")
            outfile.WriteLine("			Throw ex")
            outfile.WriteLine("		End Try")
            outfile.WriteLine("		Conn.Close()")
            outfile.WriteLine("	End Function")
            outfile.WriteLine("#End Region")
            outfile.WriteLine("")
        Next
    End Sub
#End Region

#Region "DataWriteGetAllSub Methods"
    ''' <summary>
    ''' Writes a Shared GetAll function that runs the table's GetAll procedure with no parameters.
    ''' It returns the first result table, or Nothing when the procedure yields no rows.
    ''' </summary>
    Public Sub DataWriteGetAllSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteGetAllSub
        outfile.WriteLine("#Region ""GetAll SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine("	' This function will retrieve ALL the rows in the table")
            outfile.WriteLine("	' Use common sense when using this function. Obviously this ")
            outfile.WriteLine("	' should not be used on large tables. Usually this function is")
            outfile.WriteLine("	' used just before populating a drop down list.")
        End If
        outfile.WriteLine("	Public Shared Function GetAll() As DataTable")
        ' Unlike the GetBy functions, this procedure name comes from GetStoredProcedureName, so it
        ' follows whatever naming that method applies.
        outfile.WriteLine("		Dim storedProcedure As String = """ & Me.GetStoredProcedureName(TableName, ProcedureTypes.GetAll) & """")
        outfile.WriteLine("		Dim cmd As New SqlClient.SqlCommand")
        ' Like GetBy, this Shared function reaches the connection string through the unqualified
        ' GetConnectionString written into DataLayer.Universal.
        outfile.WriteLine("		Dim ConnectionString As String = GetConnectionString()")
        outfile.WriteLine("		Dim conn As New SqlClient.SqlConnection")
        outfile.WriteLine("")
        outfile.WriteLine("		conn.ConnectionString = ConnectionString")
        outfile.WriteLine("		cmd.Connection = conn")
        outfile.WriteLine("		cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("		cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        outfile.WriteLine("		Try")
        outfile.WriteLine("			Dim ds As DataSet")
        outfile.WriteLine("			Dim da As SqlClient.SqlDataAdapter")
        outfile.WriteLine("			Dim Table As DataTable = Nothing")
        outfile.WriteLine("")
        ' The connection is opened explicitly before Fill and closed explicitly in both the
        ' success path and the Catch path.
        outfile.WriteLine("			conn.Open()")
        outfile.WriteLine("			da = New SqlClient.SqlDataAdapter()")
        outfile.WriteLine("			da.SelectCommand = cmd")
        outfile.WriteLine("")
        outfile.WriteLine("			ds = New DataSet()")
        outfile.WriteLine("			da.Fill(ds)")
        outfile.WriteLine("")
        ' As with GetBy, an empty result comes back as Nothing rather than an empty DataTable.
        outfile.WriteLine("			If ds.Tables.Count > 0 Then")
        outfile.WriteLine("				If ds.Tables(0).Rows.Count > 0 Then")
        outfile.WriteLine("					Table = ds.Tables(0)")
        outfile.WriteLine("				End If")
        outfile.WriteLine("			End If")
        outfile.WriteLine("			conn.Close()")
        outfile.WriteLine("			Return Table")
        outfile.WriteLine("		Catch ex As Exception")
        outfile.WriteLine("			conn.Close()")
        outfile.WriteLine("			Throw ex")
        If m_SuppressComments = False Then
            outfile.WriteLine("			' TODO: Add code here to catch any kind of error.")
            outfile.WriteLine("			' An error would only occur here if 1) The SQL server is down")
            outfile.WriteLine("			' or cannot be reached or 2) The GetAll stored procedure cannot")
            outfile.WriteLine("			' be found or 3) You are timing out because you are trying to pull too much data")
        End If
        outfile.WriteLine("		End Try")
        ' No Close is written after End Try here. Both paths already close the connection, one
        ' before Return and one before the rethrow.
        outfile.WriteLine("	End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

#End Region

    ''' <summary>
    ''' Opens a Namespace, a Region and a Partial Class, and writes none of their closing lines;
    ''' the matching End lines are not written here.
    ''' </summary>
    Private Sub WritePartialClassHeaderVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)

        If m_SuppressComments = False Then
            outfile.WriteLine("' This option will restrict explicit data type conversions")
            outfile.WriteLine("' Its always a good idea to have this in your code")
        End If
        ' Option statements must come before any Imports in a VB file, so both options are written
        ' before the Imports lines.
        outfile.WriteLine("Option Strict On")
        If m_SuppressComments = False Then
            outfile.WriteLine("' This option forces you to declare all variables before you use them")
            outfile.WriteLine("' Again, this is always a good idea")
        End If
        outfile.WriteLine("Option Explicit On")
        outfile.WriteLine("")
        If m_SuppressComments = False Then
            outfile.WriteLine("' Import needed namespaces")
        End If
        outfile.WriteLine("Imports Microsoft.VisualBasic")
        outfile.WriteLine("Imports System")
        outfile.WriteLine("Imports System.Data")
        outfile.WriteLine("")
        ' The DataLayer namespace, the region and the partial class opened here are all closed by
        ' DataWriteFooterVB. That method writes End Class, #End Region and End Namespace, the
        ' reverse of the order they are opened here.
        outfile.WriteLine("Namespace DataLayer")
        outfile.WriteLine("")
        ' SafeVBName is applied to the class and region names, while stored procedure names
        ' use the raw table name.
        outfile.WriteLine("#Region """ & SafeVBName(TableName) & " Custom Query Class""")
        outfile.WriteLine("Partial Public Class " & SafeVBName(TableName))

    End Sub

#Region "CustomQuerySub Methods"
    ''' <summary>
    ''' Writes a Custom Query Methods region that holds only commented-out sample code, so it adds
    ''' nothing to the compiled class. With .NET 2.0 or later and NewFileOnPartial set, it first
    ''' writes a file header so the region sits in its own partial class file.
    ''' </summary>
    Public Sub DataWriteCustomQuerySubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteCustomQuerySub
        ' The header is written only when partial classes are available (.NET 2.0 and later)
        ' and the custom query code goes into its own file.
        If m_dotNetVersion >= DotNetVersions.DotNet20 And Me.NewFileOnPartial Then
            ' The header leaves the namespace, region and class open. The file needs closing lines
            ' afterwards, and DataWriteFooterVB writes exactly those three.
            WritePartialClassHeaderVB(outfile, TableName)
        End If
        outfile.WriteLine("#Region ""Custom Query Methods""")
        ' The sample is written even when m_SuppressComments is set, because the whole sample
        ' is comment text and compiles to nothing.
        outfile.WriteLine("	' TODO: Add your own customer queries here. To do this, simply")
        outfile.WriteLine("	' create a stored procedure in your database. Then use the")
        outfile.WriteLine("	' sample code below as a guide to calling your stored")
        outfile.WriteLine("	' procedure. Also, make sure you make the appropriate changes")
        outfile.WriteLine("	' in your Business Layer to call this function.")
        outfile.WriteLine("	'")
        outfile.WriteLine("	' Public Shared Function GetByFirstName(ByVal FirstName As String) As DataTable")
        ' The sample procedure name uses the raw table name. For table Orders, the sample reads
        ' spOrdersCustom.
        outfile.WriteLine("		' Dim storedProcedure As String = ""sp" & TableName & "Custom""")
        outfile.WriteLine("		' Dim cmd As New SqlClient.SqlCommand")
        outfile.WriteLine("		' Dim ConnectionString As String = GetConnectionString()")
        outfile.WriteLine("		' Dim conn As New SqlClient.SqlConnection")
        outfile.WriteLine("		'")
        outfile.WriteLine("		' conn.ConnectionString = ConnectionString")
        outfile.WriteLine("		' cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("		' cmd.Connection = conn")
        outfile.WriteLine("		' cmd.CommandText = storedProcedure")
        outfile.WriteLine("		' cmd.Parameters.Add(""@fname"", SqlDbType.VarChar)")
        outfile.WriteLine("		' cmd.Parameters(""@fname"").Value = FirstName")
        outfile.WriteLine("		'")
        outfile.WriteLine("		' Try")
        outfile.WriteLine("			' Dim ds As DataSet")
        outfile.WriteLine("			' Dim da As SqlClient.SqlDataAdapter")
        outfile.WriteLine("			' Dim Table As DataTable = Nothing")
        outfile.WriteLine("		'")
        outfile.WriteLine("			' conn.Open()")
        outfile.WriteLine("			' da = New SqlClient.SqlDataAdapter()")
        outfile.WriteLine("			' da.SelectCommand = cmd")
        outfile.WriteLine("		'")
        outfile.WriteLine("			' ds = New DataSet()")
        outfile.WriteLine("			' da.Fill(ds)")
        outfile.WriteLine("		'")
        outfile.WriteLine("			' If ds.Tables.Count > 0 Then")
        outfile.WriteLine("				' If ds.Tables(0).Rows.Count > 0 Then")
        outfile.WriteLine("					' Table = ds.Tables(0)")
        outfile.WriteLine("				' End If")
        outfile.WriteLine("			' End If")
        outfile.WriteLine("			' conn.Close()")
        outfile.WriteLine("			' Return Table")
        outfile.WriteLine("		' Catch ex As Exception")
        outfile.WriteLine("			' Throw ex")
        outfile.WriteLine("		' End Try")
        outfile.WriteLine("		' conn.Close()")
        outfile.WriteLine("	' End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub
#End Region
#Region "VB Footer, Universal and Business Layer Writers"
    ''' <summary>
    ''' Closes the class, the region and the namespace, in the reverse of the order
    ''' WritePartialClassHeaderVB opens them. TableName plays no part in the output.
    ''' </summary>
    Public Sub DataWriteFooterVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteFooter
        outfile.WriteLine("End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Writes DataLayer.Universal, whose Shared GetConnectionString returns the plugin's own
    ''' connection string. The string is written either as a literal or as encrypted text wrapped in
    ''' a generated Decrypt call. Commented alternatives that read it from configuration follow.
    ''' </summary>
    Public Sub DataCreateUniversalFileVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataCreateUniversalFile
        outfile.WriteLine("Namespace DataLayer")
        outfile.WriteLine(vbTab & "Public Class Universal")
        outfile.WriteLine(vbTab & vbTab & "Public Shared Function GetConnectionString() As String")
        outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: Need to decide on some kind of connection string method")
        outfile.WriteLine(vbTab & vbTab & vbTab & "' It may not be the best idea to have your connection string exposed right here unencrypted")
        outfile.WriteLine(vbTab & vbTab & vbTab & "' If this is going to be an ASP.NET application, your connection string should")
        outfile.WriteLine(vbTab & vbTab & vbTab & "' be in your web config file")
        If m_EncryptedConnectionString Then
            ' The string is encrypted now, at generation time. The same second argument is written
            ' into the generated Decrypt call, so the generated program recovers the original text
            ' at run time. That program also needs the Encryption64 class written by
            ' CreateEncryptFileVB.
            Dim myEnc As New Encryption64
            outfile.WriteLine(vbTab & vbTab & vbTab & "Dim enc As New Encryption64")
            outfile.WriteLine(vbTab & vbTab & vbTab & "Return enc.Decrypt(""" & FixVBQuotes(myEnc.Encrypt(Me.GetConnectionString, "SecretKeyPlaceholder")) & """,""SecretKeyPlaceholder"")")
        Else
            ' The plain connection string passes through FixVBQuotes before it is placed between
            ' the quotes of a VB string literal. The encrypted text above goes through the same
            ' step.
            outfile.WriteLine(vbTab & vbTab & vbTab & "Return """ & FixVBQuotes(Me.GetConnectionString) & """")
        End If
        outfile.WriteLine(vbTab & vbTab & vbTab & "' If this is an ASP.NET application, comment the line above and uncomment")
        outfile.WriteLine(vbTab & vbTab & vbTab & "' the line below. The line below will pull the connection string from the web.config file")
        ' ConfigurationManager exists only from .NET 2.0, so older targets get the
        ' ConfigurationSettings.AppSettings form instead. Every variant is written as a comment
        ' line and has no effect until uncommented.
        If m_dotNetVersion >= DotNetVersions.dotNet20 Then
            If m_EncryptedConnectionString Then
                ' The commented alternatives look up a configuration entry named SQLServer and,
                ' when encryption is on, decrypt it with the same Encryption64 call as the active
                ' line.
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Return enc.Decrypt(System.Configuration.ConfigurationManager.ConnectionStrings(""SQLServer"").ConnectionString,""SecretKeyPlaceholder"")")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Return System.Configuration.ConfigurationManager.ConnectionStrings(""SQLServer"").ConnectionString")
            End If
        Else
            If m_EncryptedConnectionString Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Return enc.Decrypt(ConfigurationSettings.AppSettings(""SQLServer""),""SecretKeyPlaceholder"")")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Return ConfigurationSettings.AppSettings(""SQLServer"")")
            End If
        End If
        outfile.WriteLine(vbTab & vbTab & "End Function")
        outfile.WriteLine(vbTab & "End Class")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Opens the business-layer file. The class has the same SafeVBName as the data-layer class and
    ''' inherits it, so it gets every member written into DataLayer.&lt;name&gt;. It also implements
    ''' IBusiness, which BusinessWriteInterfaceFileVB writes.
    ''' </summary>
    Public Sub BusinessWriteHeaderVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteHeader
        outfile.WriteLine("Option Strict On")
        outfile.WriteLine("Option Explicit On")
        outfile.WriteLine("")
        outfile.WriteLine("Imports Microsoft.VisualBasic")
        outfile.WriteLine("Imports System")
        outfile.WriteLine("Imports System.Data")
        outfile.WriteLine("")
        outfile.WriteLine("Namespace BusinessLayer")
        outfile.WriteLine("")
        outfile.WriteLine("#Region """ & SafeVBName(TableName) & " Class""")
        ' The Serializable attribute is always written on the business class, with no option to
        ' leave it off.
        outfile.WriteLine("<Serializable()> Public Class " & SafeVBName(TableName))
        outfile.WriteLine("    Inherits DataLayer." & SafeVBName(TableName))
        ' Implementing IBusiness requires Validate and Rollback, which
        ' BusinessWriteImplementationVB supplies.
        outfile.WriteLine("    Implements BusinessLayer.IBusiness")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Each generated constructor only forwards its argument to the DataLayer base class, so the
    ''' base class needs constructors with the same parameter lists.
    ''' </summary>
    Public Sub BusinessWriteConstructorsVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteConstructors
        outfile.WriteLine("#Region ""Constructors""")
        outfile.WriteLine(vbTab & "Public Sub New()")
        outfile.WriteLine(vbTab & vbTab & "MyBase.New()")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        ' Views get no key constructor, just as they get no Save. Tables get one whose argument
        ' has the VB type of the primary key.
        If Not IsView(TableName) Then
            outfile.WriteLine(vbTab & "Public Sub New(ByVal pkPrimaryKey As " & GetVBType(GetPrimaryKeyType(TableName)) & ")")
            outfile.WriteLine(vbTab & vbTab & "MyBase.New(pkPrimaryKey)")
            outfile.WriteLine(vbTab & "End Sub")
            outfile.WriteLine("")
        End If
        ' The DataRow constructor is the one the collection class's Load uses to build one object
        ' per row.
        outfile.WriteLine(vbTab & "Public Sub New(ByVal dtrRow As DataRow)")
        outfile.WriteLine(vbTab & vbTab & "MyBase.New(dtrRow)")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    Public Sub BusinessWriteImplementationVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteImplementation
        outfile.WriteLine("#Region ""Interface Implementation""")
        outfile.WriteLine(vbTab & "Public Sub Rollback() Implements IBusiness.Rollback")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Sub Validate() Implements IBusiness.Validate")
        outfile.WriteLine(vbTab & vbTab & "' TODO: Write your own validation code")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Closes the class and its region but writes no End Namespace, so the namespace opened by
    ''' BusinessWriteHeaderVB stays open. Of the writers here, BusinessWriteCollectionFooterVB and
    ''' DataWriteFooterVB write End Namespace.
    ''' </summary>
    Public Sub BusinessWriteFooterVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteFooter
        outfile.WriteLine("End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the plural collection class: sort enums, two comparers per sortable field, Sort
    ''' methods, constructors, Load, Item, Add, Save for tables, Rollback, and loaders fed by
    ''' GetBySQLStatement, GetAll and each foreign key. The class name is SafeVBName(TableName &amp;
    ''' "s"), but element types and data-layer calls use the raw TableName.
    ''' </summary>
    Public Sub BusinessWriteCollectionClassVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCollectionClass
        Dim fields As LGFieldCollection = GetFields(TableName)
        outfile.WriteLine("#Region """ & TableName & "s Class""")
        ' From .NET 2.0 the class is declared Partial. From .NET 4.0 it also implements the
        ' generic IEnumerable over the business type.
        If m_dotNetVersion >= DotNetVersions.dotNet20 Then
            outfile.WriteLine("<Serializable()> Partial Public Class " & SafeVBName(TableName & "s") & " : Inherits CollectionBase")
            If m_dotNetVersion >= DotNetVersions.dotNet40 Then
                outfile.WriteLine("    Implements System.Collections.Generic.IEnumerable(Of BusinessLayer." & TableName & ")")
            End If
        Else
            outfile.WriteLine("<Serializable()> Public Class " & SafeVBName(TableName & "s") & " : Inherits CollectionBase")
        End If
        outfile.WriteLine("")
        If m_dotNetVersion >= DotNetVersions.dotNet40 Then
            outfile.WriteLine("#Region ""LINQ Implementation""")
            ' Shadows hides CollectionBase's untyped GetEnumerator, so For Each over the
            ' collection yields business objects. Cast(Of T) is a LINQ extension on InnerList, and
            ' this block is written only for .NET 4.0 or later.
            outfile.WriteLine("    Public Shadows Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of BusinessLayer." & TableName & ") Implements System.Collections.Generic.IEnumerable(Of BusinessLayer." & TableName & ").GetEnumerator")
            outfile.WriteLine("        Return InnerList.Cast(Of BusinessLayer." & TableName & ")().GetEnumerator()")
            outfile.WriteLine("    End Function")
            outfile.WriteLine("#End Region")
        End If

        outfile.WriteLine("#Region ""Enumerated Sort Fields""")
        outfile.WriteLine(vbTab & "Public Enum SortFields")
        For Each field As LGField In fields
            ' Only fields that IsFieldSortable accepts get an enum member named SafeVBName("Sort_"
            ' & name). For example, Price becomes Sort_Price. The members take the default values
            ' 0, 1, 2 and so on in field order.
            If IsFieldSortable(field) Then outfile.WriteLine(vbTab & vbTab & SafeVBName("Sort_" & field.FieldName))
        Next
        outfile.WriteLine(vbTab & "End Enum")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Enum SortType")
        ' SortType starts at 1, so a zero or unset value matches neither member. Sort then treats
        ' it as descending, because only Ascending takes the first branch.
        outfile.WriteLine(vbTab & vbTab & "Ascending = 1")
        outfile.WriteLine(vbTab & vbTab & "Descending = 2")
        outfile.WriteLine(vbTab & "End Enum")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Sort Comparers""")
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                ' Each sortable field gets two classes, Comp_<field> for ascending and
                ' Comp_<field>_D for descending. The class names use the raw field name, while the
                ' compared property uses SafeVBName.
                For Each descending As Boolean In New Boolean() {False, True}
                    outfile.WriteLine("    Private Class Comp_" & field.FieldName & If(descending, "_D", ""))
                    outfile.WriteLine("        Implements IComparer")
                    outfile.WriteLine("")
                    outfile.WriteLine("        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare")
                    outfile.WriteLine("            Dim " & TableName & "1 As BusinessLayer." & TableName & " = CType(x, BusinessLayer." & TableName & ")")
                    outfile.WriteLine("            Dim " & TableName & "2 As BusinessLayer." & TableName & " = CType(y, BusinessLayer." & TableName & ")")
                    outfile.WriteLine("            Dim j As Integer")
                    outfile.WriteLine("")
                    outfile.WriteLine("            Try")
                    ' CompareTo gives the ascending result. The descending class flips the sign,
                    ' so j = 1 returns -1 and j = -1 returns 1, while j = 0 falls through to
                    ' Return j.
                    outfile.WriteLine("                j = " & TableName & "1." & SafeVBName(field.FieldName) & ".CompareTo(" & TableName & "2." & SafeVBName(field.FieldName) & ")")
                    If descending Then
                        outfile.WriteLine("                If j > 0 Then Return -1")
                        outfile.WriteLine("                If j < 0 Then Return 1")
                    End If
                    outfile.WriteLine("            Catch ex As Exception")
                    ' If the comparison throws, for instance when CompareTo is called on a Nothing
                    ' property, that pair is treated as equal.
                    outfile.WriteLine("                j = 0")
                    outfile.WriteLine("            End Try")
                    outfile.WriteLine("")
                    outfile.WriteLine("            Return j")
                    outfile.WriteLine("        End Function")
                    outfile.WriteLine("    End Class")
                    outfile.WriteLine("")
                Next
            End If
        Next
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Sort Functions""")
        ' Each sortable field adds its own If block. A SortField value that matches no block, such
        ' as a number outside the enum, leaves the list in its current order.
        outfile.WriteLine("    Public Sub Sort(ByVal SortField As SortFields, ByVal SortMethod As SortType)")
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                outfile.WriteLine("        If SortField = SortFields." & SafeVBName("Sort_" & field.FieldName) & " Then")
                outfile.WriteLine("            If SortMethod = SortType.Ascending Then")
                outfile.WriteLine("                Me.InnerList.Sort(New Comp_" & field.FieldName & ")")
                outfile.WriteLine("            Else")
                outfile.WriteLine("                Me.InnerList.Sort(New Comp_" & field.FieldName & "_D)")
                outfile.WriteLine("            End If")
                outfile.WriteLine("        End If")
                outfile.WriteLine("")
            End If
        Next
        outfile.WriteLine("    End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("    Public Sub Sort(ByVal SortField As SortFields)")
        ' The one-argument overload always sorts ascending.
        outfile.WriteLine("        Sort(SortField, SortType.Ascending)")
        outfile.WriteLine("    End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "#Region ""Constructors""")
        outfile.WriteLine(vbTab & vbTab & "Public Sub New()")
        outfile.WriteLine(vbTab & vbTab & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "Public Sub New(ByVal datarows As DataRowCollection)")
        ' Me.New() runs first, then Load appends one business object per row of the passed
        ' collection.
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.New()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Load(datarows)")
        outfile.WriteLine(vbTab & vbTab & "End Sub")
        outfile.WriteLine(vbTab & "#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Member Functions""")
        outfile.WriteLine(vbTab & "Protected Sub Load(ByVal dataRows As DataRowCollection)")
        outfile.WriteLine(vbTab & vbTab & "For Each dr As DataRow In dataRows")
        ' Each row goes through the DataRow constructor written by BusinessWriteConstructorsVB.
        ' Load never clears the list, so repeated loads accumulate.
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Add(New " & TableName & "(dr))")
        outfile.WriteLine(vbTab & vbTab & "Next")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        ' The getter casts InnerList's stored Object back to the element type. An index outside
        ' the list raises the ArrayList's ArgumentOutOfRangeException.
        outfile.WriteLine(vbTab & "Default Public Property Item(ByVal index As Integer) As " & TableName)
        outfile.WriteLine(vbTab & vbTab & "Get")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Return CType(MyBase.InnerList.Item(index), " & TableName & ")")
        outfile.WriteLine(vbTab & vbTab & "End Get")
        outfile.WriteLine(vbTab & vbTab & "Set(ByVal value As " & TableName & ")")
        outfile.WriteLine(vbTab & vbTab & vbTab & "MyBase.InnerList.Item(index) = value")
        outfile.WriteLine(vbTab & vbTab & "End Set")
        outfile.WriteLine(vbTab & "End Property")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Function Add(ByVal val As " & TableName & ") As Integer")
        ' Add returns the new item's index, as reported by ArrayList.Add.
        outfile.WriteLine(vbTab & vbTab & "Return MyBase.InnerList.Add(val)")
        outfile.WriteLine(vbTab & "End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        ' Views have no data-layer Save, so the collection Save is written only for tables. It
        ' saves each element in list order and stops at the first exception.
        If Not IsView(TableName) Then
            outfile.WriteLine("#Region ""Save Function""")
            outfile.WriteLine(vbTab & "Public Sub Save()")
            outfile.WriteLine(vbTab & vbTab & "For Each a As " & TableName & " In Me.InnerList")
            outfile.WriteLine(vbTab & vbTab & vbTab & "a.Save()")
            outfile.WriteLine(vbTab & vbTab & "Next")
            outfile.WriteLine(vbTab & "End Sub")
            outfile.WriteLine("#End Region")
            outfile.WriteLine("")
        End If
        outfile.WriteLine("#Region ""Rollback Sub""")
        ' Calls each element's Rollback, which is the empty IBusiness implementation unless
        ' someone has filled it in.
        outfile.WriteLine(vbTab & "Public Sub Rollback()")
        outfile.WriteLine(vbTab & vbTab & "For Each a As " & TableName & " In Me.InnerList")
        outfile.WriteLine(vbTab & vbTab & vbTab & "a.Rollback()")
        outfile.WriteLine(vbTab & vbTab & "Next")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Sub GetBySQLStatement(ByVal SQLText As String)")
        outfile.WriteLine(vbTab & vbTab & "Dim dt As DataTable = DataLayer." & TableName & ".GetBySQLStatement(SQLText)")
        ' A Nothing table, which the data layer returns when there are no rows, leaves the
        ' collection unchanged. Otherwise the rows are appended to whatever is already loaded.
        outfile.WriteLine(vbTab & vbTab & "If Not (dt Is Nothing) Then")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Load(dt.Rows)")
        outfile.WriteLine(vbTab & vbTab & "End If")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""GetAll Subroutine""")
        If Not m_SuppressComments Then outfile.WriteLine("' Loads all records from the table into the collection")
        outfile.WriteLine(vbTab & "Public Sub GetAll()")
        outfile.WriteLine(vbTab & vbTab & "Dim dt As DataTable = DataLayer." & TableName & ".GetAll()")
        outfile.WriteLine(vbTab & vbTab & "If Not (dt Is Nothing) Then")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Load(dt.Rows)")
        outfile.WriteLine(vbTab & vbTab & "End If")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        ' One GetBy sub per foreign key row, mirroring DataWriteGetBySubsVB. It uses the same
        ' column name and the same argument type from the referenced key, so the two layers stay
        ' in step.
        For Each row As DataRow In GetForeignKeys(TableName).Rows
            Dim column As String = CStr(row("FKCOLUMN_NAME"))
            If Not m_SuppressComments Then outfile.WriteLine("' Get all records which match the passed value of " & column)
            outfile.WriteLine(vbTab & "Public Sub GetBy" & column & "(ByVal " & column & " As " & GetVBType(GetSQLType(CStr(row("PKTABLE_NAME")), CStr(row("PKCOLUMN_NAME")))) & ")")
            outfile.WriteLine(vbTab & vbTab & "Dim dt As DataTable = DataLayer." & TableName & ".GetBy" & column & "(" & column & ")")
            outfile.WriteLine(vbTab & vbTab & "If Not (dt Is Nothing) Then")
            outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Load(dt.Rows)")
            outfile.WriteLine(vbTab & vbTab & "End If")
            outfile.WriteLine(vbTab & "End Sub")
            outfile.WriteLine("")
        Next
    End Sub

    Public Sub BusinessWriteCollectionHeaderVB(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String, ByVal Serialize As Boolean) Implements ILGVBPlugin.BusinessWriteCollectionHeader
        ' These comment lines are the only output that m_SuppressComments controls in this header.
        If Not m_SuppressComments Then OutFile.WriteLine("' This file was automatically created by LayerGen MMX")
        OutFile.WriteLine("Option Strict On")
        OutFile.WriteLine("Option Explicit On")
        OutFile.WriteLine("")
        OutFile.WriteLine("Imports Microsoft.VisualBasic")
        OutFile.WriteLine("Imports System")
        OutFile.WriteLine("Imports System.Data")
        OutFile.WriteLine("")
        OutFile.WriteLine("Namespace BusinessLayer")
        OutFile.WriteLine("")
        OutFile.WriteLine("#Region """ & TableName & "s Class""")
        If Not m_SuppressComments Then OutFile.WriteLine("' Create the table and make it Serializable()")
        ' Serialize controls the attribute, and Partial is added from .NET 2.0. For example, with
        ' Serialize True, a .NET 2.0 target and a name SafeVBName leaves unchanged, table Order
        ' gives <Serializable()> Partial Public Class Orders.
        OutFile.WriteLine(If(Serialize, "<Serializable()> ", "") & If(m_dotNetVersion >= DotNetVersions.dotNet20, "Partial ", "") & "Public Class " & SafeVBName(TableName & "s"))
        OutFile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Closes the class, the region and the namespace. The indentation differs from the header, but
    ''' that has no effect on compilation.
    ''' </summary>
    Public Sub BusinessWriteCollectionFooterVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCollectionFooter
        outfile.WriteLine(vbTab & "End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Writes a business-side custom query region made only of comments. Its sample calls
    ''' DataLayer.&lt;TableName&gt;.GetByFirstName, the same name used by the data-layer sample, and
    ''' loads rows through the collection's Load.
    ''' </summary>
    Public Sub BusinessWriteCustomQuerySubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCustomQuerySub
        outfile.WriteLine("#Region ""Custom Query Methods""")
        outfile.WriteLine("        ' TODO: Add your own custom Query Methods")
        outfile.WriteLine("        ' I have provided an example to show you how easy")
        outfile.WriteLine("        ' it is to add your own custom query. Don't forget")
        outfile.WriteLine("        ' to add your query method to the Data layer too")
        outfile.WriteLine("        '")
        outfile.WriteLine("        ' Public Sub GetByFirstName(ByVal FirstName As String)")
        outfile.WriteLine("        '     Dim dt As DataTable = DataLayer." & TableName & ".GetByFirstName(FirstName)")
        outfile.WriteLine("        '     If Not (dt Is Nothing) Then")
        outfile.WriteLine("        '         Me.Load(dt.Rows)")
        outfile.WriteLine("        '     End If")
        outfile.WriteLine("        ' End Sub")
        outfile.WriteLine("        '")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the IBusiness interface with exactly two members, Validate and Rollback. The business
    ''' classes implement both through BusinessWriteImplementationVB.
    ''' </summary>
    Public Sub BusinessWriteInterfaceFileVB(ByVal outfile As System.IO.StreamWriter) Implements ILGVBPlugin.BusinessWriteInterfaceFile
        outfile.WriteLine("Namespace BusinessLayer")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Interface IBusiness")
        outfile.WriteLine(vbTab & vbTab & "Sub Validate()")
        outfile.WriteLine(vbTab & vbTab & "Sub Rollback()")
        outfile.WriteLine(vbTab & "End Interface")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Writes the Encryption64 class that the generated GetConnectionString uses when encryption is
    ''' on. Both methods use DES with a fixed IV and a key made from the first 8 characters of the
    ''' key string as UTF-8 bytes. On failure they return e.Message instead of throwing, so a caller
    ''' receives the message text in place of a result.
    ''' </summary>
    Public Sub CreateEncryptFileVB(ByVal OutputFile As System.IO.StreamWriter) Implements ILGVBPlugin.CreateEncryptFile
        OutputFile.WriteLine("Imports System")
        OutputFile.WriteLine("Imports System.IO")
        OutputFile.WriteLine("Imports System.Xml")
        OutputFile.WriteLine("Imports System.Text")
        OutputFile.WriteLine("Imports System.Security.Cryptography")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("Public Class Encryption64")
        OutputFile.WriteLine(vbTab & "Private key() As Byte = {}")
        OutputFile.WriteLine(vbTab & "Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}")
        OutputFile.WriteLine("")
        OutputFile.WriteLine(vbTab & "Public Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String")
        OutputFile.WriteLine(vbTab & vbTab & "Dim inputByteArray(stringToDecrypt.Length) As Byte")
        OutputFile.WriteLine(vbTab & vbTab & "Try")
        ' Left takes at most 8 characters. A shorter key string gives fewer than 8 bytes, DES
        ' rejects that length, and Decrypt returns the exception's message text.
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim des As New DESCryptoServiceProvider")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "inputByteArray = Convert.FromBase64String(stringToDecrypt)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim ms As New MemoryStream")
        ' The Base64-decoded bytes pass through a decrypting CryptoStream into a MemoryStream.
        ' FlushFinalBlock processes the padded last block before the bytes are read back as UTF-8.
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "cs.Write(inputByteArray, 0, inputByteArray.Length)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "cs.FlushFinalBlock()")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Return System.Text.Encoding.UTF8.GetString(ms.ToArray())")
        OutputFile.WriteLine(vbTab & vbTab & "Catch e As Exception")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Return e.Message")
        OutputFile.WriteLine(vbTab & vbTab & "End Try")
        OutputFile.WriteLine(vbTab & "End Function")
        OutputFile.WriteLine("")
        OutputFile.WriteLine(vbTab & "Public Function Encrypt(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String")
        OutputFile.WriteLine(vbTab & vbTab & "Try")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim des As New DESCryptoServiceProvider")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(stringToEncrypt)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim ms As New MemoryStream")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "cs.Write(inputByteArray, 0, inputByteArray.Length)")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "cs.FlushFinalBlock()")
        ' The encrypted bytes are returned as Base64 so they can sit inside a VB string literal.
        ' Decrypt reverses this with FromBase64String.
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Return Convert.ToBase64String(ms.ToArray())")
        OutputFile.WriteLine(vbTab & vbTab & "Catch e As Exception")
        OutputFile.WriteLine(vbTab & vbTab & vbTab & "Return e.Message")
        OutputFile.WriteLine(vbTab & vbTab & "End Try")
        OutputFile.WriteLine(vbTab & "End Function")
        OutputFile.WriteLine("End Class")
    End Sub
#End Region
End Class
