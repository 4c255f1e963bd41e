' Writes Visual Basic source text for the generated data-access and business classes of one
' Microsoft Access table onto a StreamWriter supplied by the caller. Each method emits one block
' of that source, such as a #Region of members, a constructor set, or a class header or footer.
' Table metadata comes from schema helpers such as GetFields, GetPrimaryKey, IsIdentityField,
' GetForeignKeys and GetOLEDBType. The blocks fit together only in order: a header such as
' WritePartialClassHeaderVB or BusinessWriteHeaderVB opens a namespace, region and class, and
' DataWriteFooterVB closes all three with its three lines. The shared m_SuppressComments flag
' removes only the explanatory comments from the output, never the generated code.
Imports System.Data.OleDb
Imports System.IO
Imports LGInterfaces

Partial Public Class MSAccessPlugin
    Implements ILGCSPlugin, ILGSQLPlugin, ILGVBPlugin

#Region "ILGVBPlugin Members"

    ''' <summary>
    ''' Emits a Save method that first saves related foreign-key objects and then calls the table's
    ''' update or insert stored procedure. The emitted code expects the generated class to have
    ''' members named m_IsDirty, m_IsUpdate, my&lt;ForeignKeyColumn&gt; and m_&lt;Field&gt; for
    ''' every field.
    ''' </summary>
    Public Sub DataWriteSaveSubVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteSaveSub

        ' No Save region is written for a view, so the generated class for a view has no Save
        ' method.
        If Me.IsView(TableName) Then
            Exit Sub
        End If

        Dim HasPrimaryKey As Boolean = Me.HasPrimaryKey(TableName)

        Dim fields As LGInterfaces.LGFieldCollection

        ' Each row of this table describes one foreign key. The FKCOLUMN_NAME, PKTABLE_NAME and
        ' PKCOLUMN_NAME columns are read here and in DataWriteGetBySubsVB.
        Dim ForeignKeys As DataTable = Me.GetForeignKeys(TableName)

        ' Chr(9) and vbTab both write a tab character. The number of tabs sets the indentation of
        ' each emitted line.
        outfile.WriteLine("#Region ""Save Subroutine""")
        outfile.WriteLine("" & Chr(9))
        ' Every m_SuppressComments test in this file guards only comment lines in the output, so
        ' the emitted code is the same with the flag on or off.
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & "' This sub will either insert or update the current record into the table")
        End If
        outfile.WriteLine("" & Chr(9) & "Public Sub Save()")

        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & "' This variable holds the name of the stored procedure that")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "' is called to retrieve the record")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim storedProcedure As String")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim cmd As New OleDb.OleDbCommand")

        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & "' This holds our connection string to the database")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim ConnectionString As String = GetConnectString()")

        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim conn As New OleDb.OleDbConnection")
        outfile.WriteLine("")

        ' Each referenced object is saved before this record is written, so the row it points to
        ' exists first. For a foreign key column CustomerID the output is "If Not (Me.myCustomerID
        ' Is Nothing) Then myCustomerID.Save()".
        If ForeignKeys.Rows.Count > 0 Then
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & "' Before we save or update our record, we want update our foreign keys first.")
            End If

            For Each dr As DataRow In ForeignKeys.Rows

                outfile.WriteLine(vbTab & vbTab & "If Not (Me.my" & dr("FKCOLUMN_NAME") & " Is Nothing) Then")
                outfile.WriteLine(vbTab & vbTab & vbTab & "my" & dr("FKCOLUMN_NAME") & ".Save()")
                outfile.WriteLine(vbTab & vbTab & "End If")
                outfile.WriteLine("")
            Next
        End If

        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & "' Only update if this record is ""dirty""")
        End If
        ' The parameter setup and the procedure call are all emitted inside this If, so a record
        ' that is not dirty makes no database call.
        outfile.WriteLine("" & Chr(9) & Chr(9) & "If (m_IsDirty) Then")

        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "conn.ConnectionString = ConnectionString")

        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "cmd.Connection = conn")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("")

        fields = GetFields(TableName)
        Dim f As LGField
        ' Every field becomes a command parameter, with one exception: a primary key that is an
        ' identity field is skipped, because the database assigns its value. In the update branch
        ' that key is added after the loop instead.
        For Each f In fields
            If (HasPrimaryKey) Then
                If (IsIdentityField(TableName, GetPrimaryKey(TableName))) Then
                    If (f.FieldName = GetPrimaryKey(TableName)) Then
                        Continue For
                    End If

                End If

            End If

            If Not (m_SuppressComments) Then
                outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Add " & f.FieldName & " as a parameter")
            End If
            ' Write followed by WriteLine builds one output line, for example
            ' cmd.Parameters.Add("Name", OleDb.OleDbType.VarWChar). GetOLEDBType returns the enum
            ' member name as text.
            outfile.Write("" & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters.Add(""")
            outfile.WriteLine(CStr(f.FieldName) + """, OleDb.OleDbType." + Me.GetOLEDBType(TableName, CStr(f.FieldName)) + ")")
            ' A byte array is tested with Is Nothing. For other types, "<> Nothing" compares the
            ' field with its type's default value. A field holding 0, False or "" therefore falls
            ' into the Else branch and receives the same default. A Date holding its default value
            ' is sent as DBNull.
            If (GetVBType(f.FieldType) = "Byte()") Then
                outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "If Not (Me.m_" & f.FieldName & " Is Nothing) Then")
            Else
                outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "If Me.m_" & f.FieldName & " <> Nothing Then")
            End If
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = Me.m_" & f.FieldName)
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Else")
            ' This chooses the value a parameter gets when its field is unset. Integer types get
            ' 0, Boolean gets False, character types get "", floating and decimal types get 0.0,
            ' and dates get DBNull. For any other type the emitted Else branch is left empty.
            Select Case f.FieldType
                Case OleDb.OleDbType.BigInt, OleDb.OleDbType.Integer, OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedBigInt, OleDb.OleDbType.UnsignedInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedTinyInt, OleDb.OleDbType.SmallInt
                    outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = 0")
                Case OleDb.OleDbType.Boolean
                    outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = False")
                Case OleDb.OleDbType.Char, OleDb.OleDbType.VarChar, OleDb.OleDbType.VarWChar, OleDb.OleDbType.WChar
                    outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = """"")
                Case OleDb.OleDbType.Single, OleDb.OleDbType.Double, OleDb.OleDbType.Numeric, OleDb.OleDbType.Decimal, OleDb.OleDbType.Currency, OleDb.OleDbType.VarNumeric
                    outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = 0.0")
                Case OleDb.OleDbType.Date, OleDb.OleDbType.DBDate
                    outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & f.FieldName & """).Value = System.DBNull.Value")
            End Select
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "End If")
            outfile.WriteLine("")
        Next
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Test to see if we are updating or inserting")
        End If
        ' At run time m_IsUpdate picks the procedure. Both procedure names are resolved now by
        ' GetStoredProcedureName and written into the output as string literals.
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "If m_IsUpdate = True Then")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Update) & """")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        ' An identity key parameter is added after every field parameter. The update procedure
        ' must take its parameters in that order, because OLE DB binds command parameters by
        ' position rather than by name. Any other key is already among the field parameters.
        If (HasPrimaryKey) AndAlso IsIdentityField(TableName, GetPrimaryKey(TableName)) Then
            outfile.Write("" & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters.Add(""")
            outfile.WriteLine(Me.GetPrimaryKey(TableName) + """, OleDb.OleDbType." + Me.GetOLEDBType(TableName, Me.GetPrimaryKey(TableName)) + ")")
            outfile.Write("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.Parameters(""" & Me.GetPrimaryKey(TableName))
            outfile.WriteLine(""").Value = Me.m_" & Me.GetPrimaryKey(TableName))
        End If
        ' In the emitted code the connection is closed in the Catch before the exception is
        ' rethrown. On success it is closed after End Try.
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Open()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.ExecuteNonQuery()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Catch ex As Exception")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Throw ex")
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' There are many reasons why an error could occur here, such")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "End Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        ' This is the insert branch. The adapter and DataSet declared here are used only when an
        ' identity key has to be read back after the insert.
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Else")

        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Dim dai As New OleDb.OleDbDataAdapter")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Dim idset As New DataSet")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Insert) & """")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Open()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmd.ExecuteNonQuery()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Catch ex As Exception")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Throw ex")
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' TODO: Write code here to handle any error that could occur.")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' There are many reasons why an error could occur here, such")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' as SQL Server not being found or the stored procedure not")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' being found or perhaps the primary key is a duplicate.")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "End Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "")
        ' For an identity primary key, the emitted code runs SELECT @@IDENTITY on the same
        ' connection that performed the insert, before conn.Close(). The returned value is stored
        ' in m_<PrimaryKey>, converted to the Visual Basic type that matches the key's OLE DB
        ' type.
        If Me.HasPrimaryKey(TableName) AndAlso IsIdentityField(TableName, GetPrimaryKey(TableName)) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmdGetIdentity = New OleDb.OleDbCommand")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmdGetIdentity.CommandText = ""SELECT @@IDENTITY""")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "cmdGetIdentity.Connection = conn")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "dai.SelectCommand = cmdGetIdentity")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "dai.Fill(idset)")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Me.m_" & GetPrimaryKey(TableName) & " = CType(idset.Tables(0).Rows(0)(0), " & GetVBType(GetOLEDBType(TableName, GetPrimaryKey(TableName))) & ")")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "End If")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "End If")
        outfile.WriteLine("" & Chr(9) & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Emits one shared GetBy&lt;ForeignKeyColumn&gt; function for each foreign key of the table.
    ''' If the table has no foreign keys, nothing is written.
    ''' </summary>
    Public Sub DataWriteGetBySubsVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteGetBySubs

        Dim ForeignKeys As DataTable = GetForeignKeys(TableName)
        For Each dr As DataRow In ForeignKeys.Rows
            outfile.WriteLine("#Region """ & "GetBy" & dr("FKCOLUMN_NAME") & " SubRoutine""")

            If Not (m_SuppressComments) Then
                outfile.WriteLine("" & Chr(9) & "' This function will retrieve records based on the foreign key passed to it")
            End If
            ' The parameter type comes from the referenced column (PKTABLE_NAME, PKCOLUMN_NAME),
            ' not from the foreign key column, so both sides of the key share one Visual Basic
            ' type.
            outfile.WriteLine("" & Chr(9) & "Public Shared Function GetBy" & dr("FKCOLUMN_NAME") & "(ByVal " & dr("FKCOLUMN_NAME") & " As " & Me.GetVBType(Me.GetOLEDBType(dr("PKTABLE_NAME"), dr("PKCOLUMN_NAME"))) & ") As DataTable")
            ' This procedure name is built directly, not through GetStoredProcedureName. For table
            ' Orders and foreign key CustomerID it is "spOrdersGetByCustomerID", so the database
            ' must have a procedure with exactly that name.
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim storedProcedure As String = ""sp" & TableName & "GetBy" & dr("FKCOLUMN_NAME") & """")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim cmd As New OleDb.OleDbCommand")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim ConnectionString As String = GetConnectionString()")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim Conn As New OleDb.OleDbConnection")
            outfile.WriteLine("")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "conn.ConnectionString = ConnectionString")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.CommandType = CommandType.StoredProcedure")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.Connection = Conn")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.CommandText = storedProcedure")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.Parameters.Add(""" & dr("FKCOLUMN_NAME") & """, OleDb.OleDbType." & Me.GetOLEDBType(dr("PKTABLE_NAME"), dr("PKCOLUMN_NAME")) & ")")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.Parameters(""" & dr("FKCOLUMN_NAME") & """).Value = " & dr("FKCOLUMN_NAME"))
            outfile.WriteLine("")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Try")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim ds As DataSet")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim da As OleDb.OleDbDataAdapter")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim Table As DataTable = Nothing")
            outfile.WriteLine("")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Conn.Open()")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da = New OleDb.OleDbDataAdapter")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da.SelectCommand = cmd")
            outfile.WriteLine("")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "ds = New DataSet()")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da.Fill(ds)")
            outfile.WriteLine("")
            ' The emitted function returns Nothing, not an empty DataTable, when no rows match.
            ' Callers of the generated code must test for Nothing.
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "If ds.Tables.Count > 0 Then")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "If ds.Tables(0).Rows.Count > 0 Then")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Table = ds.Tables(0)")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "End If")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "End If")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Return Table")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Catch ex As Exception")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Conn.Close()")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Throw ex")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "End Try")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "Conn.Close()")
            outfile.WriteLine("" & Chr(9) & "End Function")
            outfile.WriteLine("#End Region")
            outfile.WriteLine("")
        Next

    End Sub

    ''' <summary>
    ''' Emits a shared GetAll function that runs the GetAll stored procedure and returns its first
    ''' result table. Like the GetBy functions, it returns Nothing when the procedure yields no
    ''' rows.
    ''' </summary>
    Public Sub DataWriteGetAllSubVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteGetAllSub
        outfile.WriteLine("#Region ""GetAll SubRoutine""")
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & "' This function will retrieve ALL the rows in the table")
            outfile.WriteLine("" & Chr(9) & "' Use common sense when using this function. Obviously this ")
            outfile.WriteLine("" & Chr(9) & "' should not be used on large tables. Usually this function is")
            outfile.WriteLine("" & Chr(9) & "' used just before populating a drop down list.")
        End If
        outfile.WriteLine("" & Chr(9) & "Public Shared Function GetAll() As DataTable")
        ' The procedure name is resolved at generation time, so renaming the procedure later
        ' requires regenerating this code.
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim storedProcedure As String = """ & GetStoredProcedureName(TableName, ProcedureTypes.GetAll) + """")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim cmd As New OleDb.OleDbCommand")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim ConnectionString As String = GetConnectionString()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Dim conn As New OleDb.OleDbConnection")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "conn.ConnectionString = ConnectionString")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.Connection = conn")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "cmd.CommandText = storedProcedure")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim ds As DataSet")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim da As OleDb.OleDbDataAdapter")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Dim Table As DataTable = Nothing")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "conn.Open()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da = New OleDb.OleDbDataAdapter()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da.SelectCommand = cmd")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "ds = New DataSet()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "da.Fill(ds)")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "If ds.Tables.Count > 0 Then")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "If ds.Tables(0).Rows.Count > 0 Then")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "Table = ds.Tables(0)")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "End If")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "End If")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Return Table")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "Catch ex As Exception")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "Throw ex")
        If Not (m_SuppressComments) Then
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' TODO: Add code here to catch any kind of error.")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' An error would only occur here if 1) The SQL server is down")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' or cannot be reached or 2) The GetAll stored procedure cannot")
            outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' be found or 3) You are timing out because you are trying to pull too much data")
        End If
        outfile.WriteLine("" & Chr(9) & Chr(9) & "End Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "conn.Close()")
        outfile.WriteLine("" & Chr(9) & "End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Opens the partial data-layer class for a separate file. It writes the Option settings, the
    ''' imports, Namespace DataLayer, a #Region and the Partial Class line. DataWriteFooterVB later
    ''' writes the matching End Class, #End Region and End Namespace. The class name passes through
    ''' SafeVBName, so it matches the name BusinessWriteHeaderVB uses in its Inherits line.
    ''' </summary>
    Private Sub WritePartialClassHeaderVB(ByVal outfile As StreamWriter, ByVal TableName As String)
        If Not (m_SuppressComments) Then
            outfile.WriteLine("' This option will restrict explicit data type conversions")
            outfile.WriteLine("' Its always a good idea to have this in your code")
        End If
        outfile.WriteLine("Option Strict On")

        If Not (m_SuppressComments) Then
            outfile.WriteLine("' This option forces you to declare all variables before you use them")
            outfile.WriteLine("' Again, this is always a good idea")
        End If
        outfile.WriteLine("Option Explicit On")
        outfile.WriteLine("")

        If Not (m_SuppressComments) Then
            outfile.WriteLine("' Import needed namespaces")
        End If
        outfile.WriteLine("Imports Microsoft.VisualBasic")
        outfile.WriteLine("Imports System")
        outfile.WriteLine("Imports System.Data")
        outfile.WriteLine("")
        outfile.WriteLine("Namespace DataLayer")
        outfile.WriteLine("")
        outfile.WriteLine("#Region """ & SafeVBName(TableName) & " Custom Query Class""")
        outfile.WriteLine("Partial Public Class " & SafeVBName(TableName))

    End Sub

    ''' <summary>
    ''' Emits a commented-out sample of a custom query method. The header is written first only when
    ''' the target framework is at least .NET 2.0 and NewFileOnPartial is set. In that case the
    ''' block starts its own partial-class file; otherwise it is appended inside a class that is
    ''' already open.
    ''' </summary>
    Public Sub DataWriteCustomQuerySubVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteCustomQuerySub
        If (m_dotNetVersion >= DotNetVersions.dotNet20) And Me.NewFileOnPartial Then
            Me.WritePartialClassHeaderVB(outfile, TableName)
        End If

        outfile.WriteLine("#Region ""Custom Query Methods""")
        ' This sample block is written whatever the value of m_SuppressComments, because all of
        ' its output lines are comments. Only the procedure name inside it uses TableName, for
        ' example "spOrdersCustom".
        outfile.WriteLine("" & Chr(9) & "' TODO: Add your own customer queries here. To do this, simply")
        outfile.WriteLine("" & Chr(9) & "' create a stored procedure in your database. Then use the")
        outfile.WriteLine("" & Chr(9) & "' sample code below as a guide to calling your stored")
        outfile.WriteLine("" & Chr(9) & "' procedure. Also, make sure you make the appropriate changes")
        outfile.WriteLine("" & Chr(9) & "' in your Business Layer to call this function.")
        outfile.WriteLine("" & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & "' Public Shared Function GetByFirstName(ByVal FirstName As String) As DataTable")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Dim storedProcedure As String = ""sp" & TableName & "Custom""")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Dim cmd As New OleDb.OleDbCommand")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Dim ConnectionString As String = GetConnectionString()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Dim conn As New OleDb.OleDbConnection")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' conn.ConnectionString = ConnectionString")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' cmd.Connection = conn")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' cmd.CommandText = storedProcedure")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' cmd.Parameters.Add(""fname"", OleDb.OleDbType.VarChar)")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' cmd.Parameters(""fname"").Value = FirstName")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Dim ds As DataSet")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Dim da As OleDb.OleDbDataAdapter")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Dim Table As DataTable = Nothing")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' conn.Open()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' da = New OleDb.OleDbDataAdapter()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' da.SelectCommand = cmd")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' ds = New DataSet()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' da.Fill(ds)")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "'")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' If ds.Tables.Count > 0 Then")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' If ds.Tables(0).Rows.Count > 0 Then")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' Table = ds.Tables(0)")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "' End If")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' End If")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' conn.Close()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Return Table")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' Catch ex As Exception")
        outfile.WriteLine("" & Chr(9) & Chr(9) & Chr(9) & "' Throw ex")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' End Try")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' conn.Close()")
        outfile.WriteLine("" & Chr(9) & "' End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Closes, in order, the class, the region and the namespace opened by a header. The three
    ''' lines must stay in this order to nest correctly around the header's Namespace, #Region and
    ''' Class lines.
    ''' </summary>
    Public Sub DataWriteFooterVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteFooter
        outfile.WriteLine("End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Writes the shared Universal class, whose GetConnectionString is called by every generated
    ''' data method to get its connection string. The returned string is this plugin's own
    ''' GetConnectionString value, read at generation time and written into the output.
    ''' </summary>
    Public Sub DataCreateUniversalFileVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataCreateUniversalFile
        outfile.WriteLine("Namespace DataLayer")
        outfile.WriteLine(Chr(9) & "Public Class Universal")
        outfile.WriteLine(Chr(9) & Chr(9) & "Public Shared Function GetConnectionString() As String")
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' TODO: Need to decide on some kind of connection string method")
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' It may not be the best idea to have your connection string exposed right here unencrypted")
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' If this is going to be an ASP.NET application, your connection string should")
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' be in your web config file")
        ' With encryption on, the connection string is encrypted now with Encryption64. The
        ' emitted method then decrypts it at run time with the same key literal. FixVBQuotes is
        ' applied so the text can sit inside a quoted Visual Basic string literal.
        If m_EncryptedConnectionString Then
            Dim enc As New Encryption64
            outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "Dim enc As New Encryption64")
            outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "Return enc.Decrypt(""" & FixVBQuotes(enc.Encrypt(Me.GetConnectionString, "ENCRYPTION_KEY_PLACEHOLDER")) & """,""ENCRYPTION_KEY_PLACEHOLDER"")")
        Else
            outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "Return """ & FixVBQuotes(Me.GetConnectionString) & """")
        End If
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' If this is an ASP.NET application, comment the line above and uncomment")
        outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' the line below. The line below will pull the connection string from the web.config file")
        ' The commented-out alternative for reading the string from configuration depends on the
        ' target framework. From .NET 2.0 it uses ConfigurationManager.ConnectionStrings; for
        ' earlier targets it uses ConfigurationSettings.AppSettings, under the name
        ' "MSAccessServer". When encryption is on, the alternative is wrapped in the same decrypt
        ' call.
        If Me.DotNetTargetVersion >= DotNetVersions.dotNet20 Then
            If m_EncryptedConnectionString Then
                outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' Return enc.Decrypt(ConfigurationManager.ConnectionStrings(""MSAccessServer"").ConnectionString,""ENCRYPTION_KEY_PLACEHOLDER"")")
            Else
                outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' Return ConfigurationManager.ConnectionStrings(""MSAccessServer"").ConnectionString")
            End If

        Else
            If m_EncryptedConnectionString Then
                outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' Return enc.Decrypt(ConfigurationSettings.AppSettings(""MSAccessServer""),""ENCRYPTION_KEY_PLACEHOLDER"")")
            Else
                outfile.WriteLine(Chr(9) & Chr(9) & Chr(9) & "' Return ConfigurationSettings.AppSettings(""MSAccessServer"")")
            End If
        End If
        outfile.WriteLine(Chr(9) & Chr(9) & "End Function")
        outfile.WriteLine(Chr(9) & "End Class")
        outfile.WriteLine("End Namespace")

    End Sub

    ''' <summary>
    ''' Opens the business-layer class for the table. The class is marked Serializable, inherits the
    ''' data-layer class of the same SafeVBName in the DataLayer namespace, and implements
    ''' BusinessLayer.IBusiness. Unlike the data header, it writes no explanatory comments.
    ''' </summary>
    Public Sub BusinessWriteHeaderVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteHeader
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
        outfile.WriteLine("<Serializable()> Public Class " & SafeVBName(TableName))
        outfile.WriteLine("    Inherits DataLayer." & SafeVBName(TableName))

        outfile.WriteLine("    Implements BusinessLayer.IBusiness")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Emits constructors that pass their arguments to the matching data-layer base constructors: a
    ''' parameterless one, one taking a primary key, and one taking a DataRow.
    ''' </summary>
    Public Sub BusinessWriteConstructorsVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteConstructors
        outfile.WriteLine("#Region ""Constructors""")
        outfile.WriteLine("" & Chr(9) & "Public Sub New()")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "MyBase.New()")
        outfile.WriteLine("" & Chr(9) & "End Sub")
        outfile.WriteLine("")
        ' Views get no primary-key constructor. For tables, the parameter type is
        ' GetPrimaryKeyType mapped through GetVBType, so the base class must declare a constructor
        ' taking that same type.
        If Not IsView(TableName) Then
            outfile.WriteLine("" & Chr(9) & "Public Sub New(ByVal PrimaryKey As " & Me.GetVBType(Me.GetPrimaryKeyType(TableName)) & ")")
            outfile.WriteLine("" & Chr(9) & Chr(9) & "MyBase.New(PrimaryKey)")
            outfile.WriteLine("" & Chr(9) & "End Sub")
            outfile.WriteLine("")
        End If
        outfile.WriteLine("" & Chr(9) & "Public Sub New(ByVal dtrRow As DataRow)")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "MyBase.New(dtrRow)")
        outfile.WriteLine("" & Chr(9) & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    Public Sub BusinessWriteImplementationVB(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteImplementation
        outfile.WriteLine("#Region ""Interface Implementation""")
        outfile.WriteLine("" & Chr(9) & "Public Sub Rollback() Implements IBusiness.Rollback")
        If Not IsView(TableName) And IsIdentityField(TableName, GetPrimaryKey(TableName)) Then
        End If
        outfile.WriteLine("" & Chr(9) & "End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("" & Chr(9) & "Public Sub Validate() Implements IBusiness.Validate")
        outfile.WriteLine("" & Chr(9) & Chr(9) & "' TODO: Write your own validation code")
        outfile.WriteLine("" & Chr(9) & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub
#End Region

End Class
