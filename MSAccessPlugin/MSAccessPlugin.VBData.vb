' Writes the data-layer part of a generated Visual Basic class for one table, sending each region
' of source text to the given StreamWriter. Each writer reads table metadata through helpers such
' as GetFields, GetPrimaryKey and GetForeignKeys and turns it into declarations and method bodies.
' Comments inside the generated code are written only when m_SuppressComments is False. The
' generated members call each other by name: constructors call SetConnectString, Get and Fill, Get
' passes a row to Fill, and the soft Delete calls Save. m_Encryption and m_FalseErase pick which
' variants are written, and DataWriteDeleteSubVB reports through its result whether the
' soft-delete variant was written.
Imports LGInterfaces

Partial Public Class MSAccessPlugin
    Implements ILGVBPlugin, ILGCSPlugin, ILGSQLPlugin

#Region "Interface Implementations"

#Region "VB Interface Implementations"

    ''' <summary>
    ''' Writes the "Instance Variables" region: one Protected member per table field, then the fixed
    ''' bookkeeping members that the constructors, properties, Get, Fill and Delete written
    ''' elsewhere in this class refer to by name. After those, it optionally writes the encryption
    ''' key member and one cached object member per foreign key.
    ''' </summary>
    Public Sub DataWriteInstanceVariablesVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteInstanceVariables

        'Get fields
        Dim fields As LGFieldCollection = GetFields(TableName)

        'Write the regions
        outfile.WriteLine("#Region ""Instance Variables""")

        'Write all variables for the fields
        Dim curcol As LGField
        ' Field order follows the LGFieldCollection returned by GetFields, so the generated
        ' members appear in that order. An empty collection writes no field members, but the
        ' bookkeeping members below are still written.
        For Each curcol In fields
            ' The "m_" prefix is added before SafeVBName runs, so the whole member name is the one
            ' made safe. For a field CustomerID the line is "Protected " plus
            ' SafeVBName("m_CustomerID") plus " As " plus the VB type mapped from its OleDb type.
            outfile.Write(vbTab & "Protected " & SafeVBName("m_" & curcol.FieldName))
            outfile.WriteLine(" As " & GetVBType(curcol.FieldType))
        Next

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' The IsDirty flag is set whenever a property is changed")
        End If
        ' m_IsDirty is set to True by every generated property setter and by the soft Delete, so
        ' it has to be declared here for that code to compile.
        outfile.WriteLine(vbTab & "Protected m_IsDirty As Boolean")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' The m_ConnectionString holds the connection string")
        End If
        outfile.WriteLine(vbTab & "Protected m_ConnectString As String")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' The m_IsUpdate determines if, when we save a record ")
            outfile.WriteLine(vbTab & "' it is an insert or update")
        End If

        ' m_IsUpdate is written by the constructors, by Get and by Fill, and it records whether
        ' the loaded record came from the database.
        outfile.WriteLine(vbTab & "Protected m_IsUpdate As Boolean")

        outfile.WriteLine(vbTab & "Private cmdGetIdentity As OleDb.OleDbCommand")

        outfile.WriteLine("")

        'If encrypting fields, place encryption key variable here
        If m_Encryption = True Then
            outfile.WriteLine(vbTab & "' Change this next line to any key of your choosing")
            outfile.WriteLine(vbTab & "Protected m_EncryptKey As String = ""Ch@ngeMeF00b@r1234""")
            outfile.WriteLine("")
        End If

        ' The same foreign-key table is read again in DataWritePropertiesVB, and the "my" members
        ' declared here are the backing fields for the "F" properties written there.
        Dim foreignKeys As DataTable = GetForeignKeys(TableName)
        ' A Nothing result and a table with zero rows both skip this block, so tables without
        ' foreign keys get no object members.
        If Not foreignKeys Is Nothing Then
            If Not foreignKeys.Rows.Count = 0 Then
                Dim foreignKey As DataRow
                For Each foreignKey In foreignKeys.Rows
                    If m_SuppressComments = False Then
                        outfile.WriteLine(vbTab & "' This variable will hold an instantiated instance of our foreign key counterparts")
                    End If

                    ' Example: a row with FKCOLUMN_NAME "CategoryID" and PKTABLE_NAME "Categories"
                    ' writes "Protected myCategoryID As BusinessLayer.Categories". The type is
                    ' named after the referenced table, so a class with that name is expected
                    ' under BusinessLayer.
                    outfile.WriteLine(vbTab & "Protected my" & CStr(foreignKey("FKCOLUMN_NAME")) & " As BusinessLayer." & CStr(foreignKey("PKTABLE_NAME")))
                Next
            End If
        End If

        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the "Constructors" region. The empty constructor and the DataRow constructor are
    ''' always written. The primary-key constructor is written only for tables that have a primary
    ''' key, which is the same condition under which DataWriteGetSubVB writes the Get method that
    ''' this constructor calls.
    ''' </summary>
    Public Sub DataWriteConstructorsVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteConstructors

        'Write the regions
        outfile.WriteLine("#Region ""Constructors""")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This is the default empty constructor. Basically")
            outfile.WriteLine(vbTab & "' all it does is setup the connectionstring")
        End If
        ' The empty constructor is for new records, so it sets m_IsUpdate to False.
        outfile.WriteLine(vbTab & "Public Sub New()")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
            outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
        End If
        outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update")
            outfile.WriteLine(vbTab & vbTab & "' Since no primary key was passed, this is not an update. Its an insert.")
        End If
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = False")


        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")


        ' This check matches the one in DataWriteGetSubVB. Without it, the call to Me.Get written
        ' below would refer to a method that is never generated.
        If HasPrimaryKey(TableName) = True Then
            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & "' This is the default constructor called when passing a primary key.")
                outfile.WriteLine(vbTab & "' It basically does the same thing as the empty constructor, but it also")
                outfile.WriteLine(vbTab & "' loads the record passed and fills the instances variables")
            End If
            ' The parameter type is the VB type mapped from the primary key's OleDb type, the same
            ' mapping DataWriteGetSubVB uses for Get's primID parameter, so the call at the end of
            ' this constructor passes the value through unchanged.
            outfile.WriteLine(vbTab & "Public Sub New(ByVal pkPrimaryKey As " & GetVBType(GetPrimaryKeyType(TableName)) & ")")

            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update")
                outfile.WriteLine(vbTab & vbTab & "' Since no primary key was passed, this is not an update. Its an insert.")
            End If
            ' m_IsUpdate is set before Get runs. Fill clears it again if reading the primary key
            ' column fails, and Get clears it if no row is found.
            outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = True")

            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
                outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
            End If
            ' SetConnectString has to run before Me.Get, because Get reads the connection string
            ' through GetConnectString.
            outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & "' Call the Get subroutine to load the record and fill the member variables")
            End If
            outfile.WriteLine(vbTab & vbTab & "Me.Get(pkPrimaryKey)")
            outfile.WriteLine(vbTab & "End Sub")
            outfile.WriteLine("")
        End If

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This constructor is the default constructor called when")
            outfile.WriteLine(vbTab & "' a datarow is passed. It loads the member variables with the row data")
        End If
        ' A DataRow constructor is written for every table, whether or not the table has a primary
        ' key.
        outfile.WriteLine(vbTab & "Public Sub New(ByVal dtrRow As DataRow)")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update")
            outfile.WriteLine(vbTab & vbTab & "' Since no primary key was passed, this is not an update. Its an insert.")
        End If
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = True")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
            outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
        End If
        outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' Call the Fill subroutine to fill the member variables with the row passed")
        End If
        ' Fill may later clear m_IsUpdate if the row's primary key column cannot be read, so the
        ' True set just before it is not final.
        outfile.WriteLine(vbTab & vbTab & "Me.Fill(dtrRow)")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the "Properties" region: one read/write property per field over its "m_" member, then
    ''' one lazily loaded object property per foreign key. Every generated setter marks the object
    ''' dirty.
    ''' </summary>
    Public Sub DataWritePropertiesVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteProperties

        'Get fields
        Dim fields As LGFieldCollection = GetFields(TableName)

        'Write the regions
        outfile.WriteLine("#Region ""Properties""")
        Dim curcol As LGField
        For Each curcol In fields
            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & "' This property sets the " & curcol.FieldName & " Field")
            End If
            ' The public property name goes through SafeVBName, but the getter and setter bodies
            ' below refer to "m_" plus the raw field name.
            outfile.Write(vbTab & "Public Property " & SafeVBName(curcol.FieldName))
            outfile.WriteLine("() As " & GetVBType(curcol.FieldType))
            outfile.WriteLine(vbTab & vbTab & "Get")
            ' Encryption applies only to the four character types listed; other types are returned
            ' unchanged. The same four-type test is repeated in the setter so that both halves of
            ' the property agree.
            If m_Encryption = True And (curcol.FieldType = OleDb.OleDbType.Char Or _
                        curcol.FieldType = OleDb.OleDbType.VarChar Or _
                        curcol.FieldType = OleDb.OleDbType.VarWChar Or _
                        curcol.FieldType = OleDb.OleDbType.WChar) Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "Dim oES As New Encryption64")
                outfile.WriteLine("")
                ' In encryption mode the member holds the value that Encrypt produced, and the
                ' getter decrypts it on each read with m_EncryptKey.
                outfile.WriteLine(vbTab & vbTab & vbTab & "Return oES.Decrypt(Me.m_" & curcol.FieldName & ", m_EncryptKey)")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "Return Me.m_" & curcol.FieldName)
            End If

            outfile.WriteLine(vbTab & vbTab & "End Get")
            outfile.WriteLine(vbTab & vbTab & "Set(ByVal Value As " & GetVBType(curcol.FieldType) & ")")
            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "' The m_IsDirty flag is set because this row now needs to be saved")
            End If
            ' The dirty flag is set before the value is stored, so it is True even if the
            ' assignment or encryption below throws.
            outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_IsDirty = True")
            If m_Encryption = True And (curcol.FieldType = OleDb.OleDbType.Char Or _
                        curcol.FieldType = OleDb.OleDbType.VarChar Or _
                        curcol.FieldType = OleDb.OleDbType.VarWChar Or _
                        curcol.FieldType = OleDb.OleDbType.WChar) Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "Dim oES As New Encryption64")
                ' Values enter the member encrypted only through this setter. Fill and Copy assign
                ' row values to the member directly, so their values are stored as read from the
                ' row.
                outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_" & curcol.FieldName & " = oES.Encrypt(Value, m_EncryptKey)")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_" & curcol.FieldName & " = Value")
            End If
            outfile.WriteLine(vbTab & vbTab & "End Set")
            outfile.WriteLine(vbTab & "End Property")
            outfile.WriteLine("")
        Next

        ' This rereads the foreign keys that DataWriteInstanceVariablesVB used, so each "F"
        ' property written here has the matching "my" backing member declared there.
        Dim foreignKeys As DataTable = GetForeignKeys(TableName)
        If Not foreignKeys Is Nothing Then
            If Not foreignKeys.Rows.Count = 0 Then
                Dim foreignKey As DataRow
                For Each foreignKey In foreignKeys.Rows
                    If m_SuppressComments = False Then
                        outfile.WriteLine(vbTab & "' This property provides access to the foreign key table")
                    End If
                    ' Example: FKCOLUMN_NAME "CategoryID" gives a property named "FCategoryID" of
                    ' type BusinessLayer.Categories.
                    outfile.Write(vbTab & "Public Property F" & CStr(foreignKey("FKCOLUMN_NAME")))
                    outfile.WriteLine(" As BusinessLayer." & CStr(foreignKey("PKTABLE_NAME")))
                    outfile.WriteLine(vbTab & vbTab & "Get")
                    If m_SuppressComments = False Then
                        outfile.WriteLine(vbTab & vbTab & vbTab & "' If there hasn't been an instance instantiated, then we will do that now")
                    End If

                    outfile.WriteLine(vbTab & vbTab & vbTab & "If ((Me.my" & CStr(foreignKey("FKCOLUMN_NAME")) & " Is Nothing)) Then")
                    ' The related object is created on the first read by passing the current
                    ' foreign-key member value to the referenced class's constructor. Later reads
                    ' return the cached instance, even if the foreign-key member has changed since
                    ' then.
                    outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "Me.my" & CStr(foreignKey("FKCOLUMN_NAME")) & " = New BusinessLayer." & CStr(foreignKey("PKTABLE_NAME")) & "(Me.m_" & CStr(foreignKey("FKCOLUMN_NAME")) & ")")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "End If")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "Return Me.my" & CStr(foreignKey("FKCOLUMN_NAME")))
                    outfile.WriteLine(vbTab & vbTab & "End Get")
                    outfile.WriteLine(vbTab & vbTab & "Set(ByVal value As BusinessLayer." & CStr(foreignKey("PKTABLE_NAME")) & ")")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "Me.my" & CStr(foreignKey("FKCOLUMN_NAME")) & " = value")
                    ' Assigning Nothing clears the cached object but leaves the foreign-key value
                    ' as it was. A non-Nothing value copies its primary key property, named
                    ' through SafeVBName from PKCOLUMN_NAME, into the "m_" foreign-key member.
                    outfile.WriteLine(vbTab & vbTab & vbTab & "If Not value Is Nothing Then Me.m_" & CStr(foreignKey("FKCOLUMN_NAME")) & " = value." & SafeVBName(CStr(foreignKey("PKCOLUMN_NAME"))))
                    outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_IsDirty = True")
                    outfile.WriteLine(vbTab & vbTab & "End Set")
                    outfile.WriteLine(vbTab & "End Property")
                    outfile.WriteLine("")

                Next
            End If
        End If

        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Writes the "Connection Routines" region, which has three members: SetConnectString stores
    ''' DataLayer.Universal's connection string in m_ConnectString, GetConnectString returns that
    ''' stored value, and a Shared GetConnectionString reads DataLayer.Universal directly without
    ''' needing an instance.
    ''' </summary>
    Public Sub DataWriteConnectStringRoutinesVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteConnectStringRoutines

        outfile.WriteLine("#Region ""Connection Routines""")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This sub sets our member m_connectString to the value of the connection string,")
            outfile.WriteLine(vbTab & "' As pulled from our Universal file")
        End If

        outfile.WriteLine(vbTab & "Protected Sub SetConnectString()")
        ' The instance routine copies the string once. Get and Delete read it back through
        ' GetConnectString, so they use whatever value was stored when the object was constructed.
        outfile.WriteLine(vbTab & vbTab & "m_ConnectString = DataLayer.Universal.GetConnectionString()")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")


        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This function returns the value of our m_ConnectString variable")
        End If
        outfile.WriteLine(vbTab & "Protected Function GetConnectString() As String")
        outfile.WriteLine(vbTab & vbTab & "Return m_ConnectString")
        outfile.WriteLine(vbTab & "End Function")
        outfile.WriteLine("")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This function returns our Universal Connect string. It is a shared function")
            outfile.WriteLine(vbTab & "' meaning you can call it without instantiating an instance of this class")
        End If
        outfile.WriteLine(vbTab & "Protected Shared Function GetConnectionString() As String")
        outfile.WriteLine(vbTab & vbTab & "Return DataLayer.Universal.GetConnectionString()")
        outfile.WriteLine(vbTab & "End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes a public Copy method that assigns each named column of a DataRow to its member with
    ''' CType. Each field gets its own Try block, so a missing column or failed conversion skips
    ''' only that field. Copy does not check for DBNull and does not change m_IsUpdate or m_IsDirty.
    ''' </summary>
    Public Sub DataWriteCopySubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteCopySub

        'Get fields
        Dim fields As LGFieldCollection = GetFields(TableName)

        'Begin region
        outfile.WriteLine("#Region ""Copy SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' The Copy subroutine copies the values from")
            outfile.WriteLine(vbTab & "' the DataRow passed into the member variables")
        End If
        outfile.WriteLine(vbTab & "Public Sub Copy(dtrRow As DataRow)")
        Dim curcol As LGField
        For Each curcol In fields
            outfile.WriteLine(vbTab & vbTab & "Try")
            outfile.Write(vbTab & vbTab & vbTab & "Me.m_" & curcol.FieldName)
            ' For a field Price this writes "Me.m_Price = CType(dtrRow(""Price""), " followed by
            ' the mapped VB type and ")". A DBNull value that cannot be converted raises an error
            ' that the Catch below absorbs, and the member keeps its earlier value.
            outfile.Write(" = CType(dtrRow(""" & curcol.FieldName & """), ")
            outfile.WriteLine(GetVBType(curcol.FieldType) & ")")

            outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You might want to add code here to trap any")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' errors that might occur")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Usually the only way an error would occur at this particular")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' spot is if a field was removed from the database and this file was not")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' updated by LayerGen MMX")
            End If
            outfile.WriteLine(vbTab & vbTab & "End Try")
            outfile.WriteLine("")
        Next
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the protected Fill method that the DataRow constructor and Get use to load members.
    ''' It is like Copy, but it skips DBNull columns and keeps m_IsUpdate in step with whether the
    ''' primary key column was read.
    ''' </summary>
    Public Sub DataWriteFillSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteFillSub

        'Get fields and primary key
        Dim primarykey As String = GetPrimaryKey(TableName)
        ' The primary key name is compared against each field name below to decide where the
        ' m_IsUpdate lines are written.
        Dim fields As LGFieldCollection = GetFields(TableName)

        'Begin region
        outfile.WriteLine("#Region ""Fill SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' Fill Subroutine fills the member variables with a datarow passed to the sub")
        End If
        outfile.WriteLine(vbTab & "Protected Sub Fill(ByVal dtrRow As DataRow)")
        Dim curcol As LGField
        For Each curcol In fields
            outfile.WriteLine(vbTab & vbTab & "Try")
            ' DBNull columns are skipped, so the member keeps its default or earlier value instead
            ' of raising a conversion error.
            outfile.Write(vbTab & vbTab & vbTab & "If (Not dtrRow(""" & curcol.FieldName & """)")
            outfile.WriteLine(" Is DBNull.Value) Then")
            outfile.Write(vbTab & vbTab & vbTab & vbTab & "Me.m_" & curcol.FieldName)
            outfile.Write(" = CType(dtrRow(""" & curcol.FieldName & """)")
            outfile.WriteLine(", " & GetVBType(curcol.FieldType) & ")")
            ' Only the primary key's block sets m_IsUpdate to True, and only when that column is
            ' not DBNull. Other columns never change the flag.
            If primarykey = curcol.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = True")
            End If
            outfile.WriteLine(vbTab & vbTab & vbTab & "End If")
            outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
            ' If reading or converting the primary key column throws, the generated Catch clears
            ' m_IsUpdate. For example, a row without that column makes a later save treat the
            ' record as new.
            If primarykey = curcol.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = False")
            End If
            If m_SuppressComments = False Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You might want to add code here to trap any")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' errors that might occur")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' Usually the only way an error would occur at this particular")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' spot is if a field was removed from the database and this file was not")
                outfile.WriteLine(vbTab & vbTab & vbTab & "' updated by LayerGen MMX or you changed the data type for a field")
            End If
            outfile.WriteLine(vbTab & vbTab & "End Try")
        Next
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes the private Get method that loads one record by primary key through the Select stored
    ''' procedure and passes the first returned row to Fill. For a table without a primary key
    ''' nothing is written, matching the constructor writer's check.
    ''' </summary>
    Public Sub DataWriteGetSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.DataWriteGetSub

        'Begin region
        If HasPrimaryKey(TableName) = False Then
            Exit Sub
        End If

        outfile.WriteLine("#Region ""Get SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab)
        End If
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' The Get Subroutine retreives a single record based on the")
            outfile.WriteLine(vbTab & "' primary key passed to it. It then fills the member variables")
            outfile.WriteLine(vbTab & "' with the data retrieved")
        End If
        ' Get is written in brackets because Get is a Visual Basic keyword.
        outfile.WriteLine(vbTab & "Private Sub [Get](ByVal primID As " & GetVBType(GetPrimaryKeyType(TableName)) & ")")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This variable holds the name of the stored procedure that")
            outfile.WriteLine(vbTab & vbTab & "' is called to retrieve the record")
        End If
        ' The procedure name from GetStoredProcedureName is written into the generated code as a
        ' string literal. Renaming the procedure later therefore means regenerating this code.
        outfile.Write(vbTab & vbTab & "Dim storedProcedure As String = """ & GetStoredProcedureName(TableName, ProcedureTypes.[Select]))
        outfile.WriteLine("""")
        outfile.WriteLine(vbTab & vbTab & "Dim cmd As New OleDb.OleDbCommand")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This dataset will hold the results of the stored procedure")
        End If
        outfile.WriteLine(vbTab & vbTab & "Dim ds As DataSet")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This holds our connection string to the database")
        End If
        outfile.WriteLine(vbTab & vbTab & "Dim ConnectionString As String = GetConnectString()")
        outfile.WriteLine(vbTab & vbTab & "Dim conn As New OleDb.OleDbConnection")
        outfile.WriteLine(vbTab & vbTab & "Dim da As OleDb.OleDbDataAdapter")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine(vbTab & vbTab & "cmd.Connection = conn")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandText = storedProcedure")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This sets up the stored procedure parameter")
        End If
        ' The single parameter is named after the primary key column and typed through
        ' GetOLEDBType. Its value is the primID argument.
        outfile.Write(vbTab & vbTab & "cmd.Parameters.Add(""" & GetPrimaryKey(TableName))
        outfile.WriteLine(""", OleDb.OleDbType." & GetOLEDBType(TableName, GetPrimaryKey(TableName)) & ")")
        outfile.WriteLine(vbTab & vbTab & "cmd.Parameters(""" & GetPrimaryKey(TableName) & """).Value = primID")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "Try")
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Open()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da = New OleDb.OleDbDataAdapter()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & vbTab & "ds = New DataSet()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds)")
        outfile.WriteLine("")
        ' The flag is cleared before the row check. If no table or row comes back, the object
        ' stays marked as new; if a row is found, Fill sets the flag to True again when the key
        ' column is read.
        outfile.WriteLine(vbTab & vbTab & vbTab & "m_IsUpdate = False")
        outfile.WriteLine(vbTab & vbTab & vbTab & "If ds.Tables.Count > 0 Then")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "If ds.Tables(0).Rows.Count > 0 Then")
        ' Only the first row of the first result table is used, and any further rows are ignored.
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Fill(ds.Tables(0).Rows(0))")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
        outfile.WriteLine(vbTab & vbTab & vbTab & "End If")
        outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You may want to add code here to handle any kind")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' error that could occur. If the stored procedures were NOT")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' modified, then only one of two things usually can throw an error here.")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' Possibility number one: The SQL Server is down or cannot be accessed for some reason")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' or possibility number two: The stored procedure can not be found")
        End If
        ' On failure the connection is closed and the exception is rethrown to the caller, so a
        ' failed Get leaves the object as it was after the flag was cleared.
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Close()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
        outfile.WriteLine(vbTab & vbTab & "End Try")
        ' This Close runs only on the success path, because the Catch above always rethrows.
        outfile.WriteLine(vbTab & vbTab & "conn.Close()")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Writes the Delete method. The result is True only when the soft-delete variant was written,
    ''' meaning m_FalseErase is set and a matching Boolean field exists. A table without a primary
    ''' key writes nothing, and Exit Function then returns the Boolean default of False.
    ''' </summary>
    Public Function DataWriteDeleteSubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) As Boolean Implements ILGVBPlugin.DataWriteDeleteSub

        'Get fields and primary key
        If Not HasPrimaryKey(TableName) Then Exit Function

        ' This stays empty unless a field matches. The empty value is what later chooses the plain
        ' Delete signature and body.
        Dim FalseEraseField As String = ""
        If m_FalseErase = True Then
            Dim fields As LGFieldCollection = GetFields(TableName)
            For Each field As LGField In fields
                ' The match ignores case but requires the Boolean OleDb type. The first such field
                ' wins, and its real spelling is kept so that the generated member name matches
                ' the declared one.
                If field.FieldName.ToLower() = m_FalseEraseField.ToLower() And field.FieldType = OleDb.OleDbType.Boolean Then
                    FalseEraseField = field.FieldName
                    Exit For
                End If
            Next
        End If

        'Begin region
        outfile.WriteLine("#Region ""Delete SubRoutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & "' This is the Delete Sub. It deletes the currently loaded record")
        End If
        ' If m_FalseErase is on but no matching Boolean field was found, the plain Delete() is
        ' written and the function returns False.
        If m_FalseErase = True And FalseEraseField <> "" Then
            outfile.WriteLine(vbTab & "Public Sub Delete(Optional ByVal TrueDelete As Boolean = False)")
        Else
            outfile.WriteLine(vbTab & "Public Sub Delete()")
        End If

        ' In the soft variant the default call only sets the flag field, marks the object dirty
        ' and calls Save. The hard delete below becomes the Else branch and runs only when
        ' TrueDelete is True.
        If m_FalseErase = True And FalseEraseField <> "" Then
            outfile.WriteLine(vbTab & vbTab & "If TrueDelete = False Then")
            outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_" & FalseEraseField & " = True")
            outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_IsDirty = True")
            outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Save()")
            outfile.WriteLine(vbTab & vbTab & "Else")
        End If

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This variable holds the name of the stored procedure that")
            outfile.WriteLine(vbTab & vbTab & "' is called to retrieve the record")
        End If
        ' The Delete stored procedure name is written as a literal, in the same way as in Get.
        outfile.Write(vbTab & vbTab & "Dim storedProcedure As String = """ & GetStoredProcedureName(TableName, ProcedureTypes.Delete))
        outfile.WriteLine("""")
        outfile.WriteLine(vbTab & vbTab & "Dim cmd As New OleDb.OleDbCommand")

        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This holds our connection string to the database")
        End If
        outfile.WriteLine(vbTab & vbTab & "Dim ConnectionString As String = GetConnectString()")
        outfile.WriteLine(vbTab & vbTab & "Dim conn As New OleDb.OleDbConnection")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.StoredProcedure")
        outfile.WriteLine(vbTab & vbTab & "cmd.Connection = conn")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandText = storedProcedure")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & "' This sets up the SQL stored procedure parameter")
        End If
        outfile.Write(vbTab & vbTab & "cmd.Parameters.Add(""" & GetPrimaryKey(TableName))
        ' The parameter type here comes from GetSQLType, while Get uses GetOLEDBType.
        outfile.WriteLine(""", OleDb.OleDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ")")
        ' The key value comes from the loaded member "m_" plus the primary key name. On an object
        ' that was never loaded, that member holds its default value.
        outfile.WriteLine(vbTab & vbTab & "cmd.Parameters(""" & GetPrimaryKey(TableName) & """).Value = Me.m_" & GetPrimaryKey(TableName))
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "Try")
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Open()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "cmd.ExecuteNonQuery()")
        outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Close()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
        If m_SuppressComments = False Then
            outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You may want to add code here to handle any kind")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' error that could occur. If the stored procedures were NOT")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' modified, then only one of three things usually can throw an error here.")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' Possibility number one: The SQL Server is down or cannot be accessed for some reason")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' or possibility number two: The stored procedure can not be found")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' or possibility number three: the record cannot be deleted, possibly because")
            outfile.WriteLine(vbTab & vbTab & vbTab & "' of a foreign key conflict")
        End If
        outfile.WriteLine(vbTab & vbTab & "End Try")
        outfile.WriteLine(vbTab & vbTab & "conn.Close()")
        ' This closes the If/Else opened for the soft-delete variant, so it has to be written
        ' under exactly the same condition as the If line above.
        If m_FalseErase = True And FalseEraseField <> "" Then
            outfile.WriteLine(vbTab & vbTab & "End If")
        End If

        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

        ' The caller gets the same condition that chose the generated signature, so it can tell
        ' whether Delete accepts a TrueDelete argument.
        If m_FalseErase = True And FalseEraseField <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#End Region

End Class
