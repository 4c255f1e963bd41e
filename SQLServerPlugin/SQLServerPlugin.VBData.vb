' Writes the data-layer half of a generated Visual Basic class for one SQL Server table, as source
' text sent to a StreamWriter. Each public method ending in VB emits one #Region of that class,
' and the matching private ILGVBPlugin_ method forwards the interface call to it unchanged. The
' regions depend on each other by name: m_<field> members, m_IsDirty, m_IsUpdate, m_ConnectString,
' my<FK column> caches, and the SetConnectString, Fill and Get routines. The generated class only
' compiles once all of the regions are written. DataWriteHeaderVB must run first because it opens
' the namespace and class that the others write into, and none of these methods writes End Class
' or End Namespace. Gating comment lines with If Not m_SuppressComments leaves the emitted code
' the same either way.
Imports System.IO
Imports LGInterfaces

Partial Public Class SQLServerPlugin
	Implements LGInterfaces.ILGCSPlugin, LGInterfaces.ILGSQLPlugin, LGInterfaces.ILGVBPlugin

#Region "Writer Routines"

#Region "VB Writer"
#Region "VB DataWriter"

	''' <summary>
	''' Emits the file preamble (Option Strict, Option Explicit, imports), opens Namespace
	''' DataLayer, opens a region and declares the Serializable class. The same
	''' SafeVBName(TableName) text is used for the region label and the class name, and the other
	''' generators refer to the class by that name.
	''' </summary>
	Public Sub DataWriteHeaderVB(ByVal OutFile As StreamWriter, ByVal TableName As String)
		If Not m_SuppressComments Then
			OutFile.WriteLine("' This file was automatically created by LayerGen MMX")
			OutFile.WriteLine("")
		End If
		If Not m_SuppressComments Then
			OutFile.WriteLine("' This option will restrict explicit data type conversions")
			OutFile.WriteLine("' Its always a good idea to have this in your code")
		End If
		OutFile.WriteLine("Option Strict On")
		If Not m_SuppressComments Then
			OutFile.WriteLine("' This option forces you to declare all variables before you use them")
			OutFile.WriteLine("' Again, this is always a good idea")
		End If
		OutFile.WriteLine("Option Explicit On")
		OutFile.WriteLine("")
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

		' This region and the class begun below stay open after the method returns; every later
		' region is written inside them.
		OutFile.WriteLine("#Region """ & SafeVBName(TableName) & " Class""")

		If Not m_SuppressComments Then
			OutFile.WriteLine("' Create the class, based on our table and make it Serializable()")
			OutFile.WriteLine("' Making it Serializable means that we will be able to store an instance")
			OutFile.WriteLine("' of our class in a session variable or save and load it from disk")
		End If
		' For .NET 2.0 and later the class is declared Partial, so another source file can add
		' members to it. For older frameworks the plain class declaration is written instead.
		If (m_dotNetVersion >= DotNetVersions.dotNet20) Then
			OutFile.WriteLine("<Serializable()> Partial Public Class " & SafeVBName(TableName))
		Else
			OutFile.WriteLine("<Serializable()> Public Class " & SafeVBName(TableName))
		End If
		OutFile.WriteLine("")
	End Sub

	''' <summary>
	''' Each ILGVBPlugin member is a private explicit implementation that only delegates, so calls
	''' through the interface and direct calls to the public VB methods produce identical text.
	''' </summary>
	Private Sub ILGVBPlugin_DataWriteHeader(ByVal OutFile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteHeader
		DataWriteHeaderVB(OutFile, TableName)
	End Sub

	''' <summary>
	''' Declares one Protected member per column plus the bookkeeping flags. When m_Encryption is on
	''' it also declares a key field, and for each foreign key it adds a cached related object.
	''' </summary>
	Public Sub DataWriteInstanceVariablesVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		Dim _fields As LGFieldCollection = GetFields(TableName)
		Dim thisField As LGField
		Dim thisRow As DataRow
		Dim tblForeignKeys As DataTable

		outfile.WriteLine("#Region ""Instance Variables""")

		For Each thisField In _fields
			' SafeVBName is applied to the "m_" prefix only, and the raw field name is appended
			' after it. For a column OrderDate this gives "Protected m_OrderDate As" followed by
			' the GetVBType result. The properties, Copy and Fill all write "Me.m_" & FieldName,
			' so the spelling must stay in step across them.
			outfile.Write(vbTab & "Protected " & SafeVBName("m_") & thisField.FieldName)
			outfile.WriteLine(" As " & GetVBType(thisField.FieldType))
		Next thisField

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' The IsDirty flag is set whenever a property is changed")
		End If
		outfile.WriteLine(vbTab & "Protected m_IsDirty As Boolean")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' The m_ConnectionString holds the connection string")
		End If
		outfile.WriteLine(vbTab & "Protected m_ConnectString As String")


		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' The m_IsUpdate determines if, when we save a record ")
			outfile.WriteLine(vbTab & "' it is an insert or update")
		End If
		outfile.WriteLine(vbTab & "Protected m_IsUpdate As Boolean")

		outfile.WriteLine("")
		' The emitted m_EncryptKey is what the string property accessors pass to Encryption64.
		' Both this block and those accessors are gated on the same m_Encryption flag, so the
		' field exists exactly when it is referenced.
		If m_Encryption Then
			outfile.WriteLine(vbTab & "' Change this next line to any key of your choosing")
			outfile.WriteLine(vbTab & "Protected m_EncryptKey As String = ""Ch@ngeMeF00b@r1234""")
			outfile.WriteLine("")
		End If


		' GetForeignKeys may give Nothing or an empty table, and both skip the block. Each row
		' yields a my<FKCOLUMN_NAME> member typed as the BusinessLayer class named after
		' PKTABLE_NAME. For example, column CustomerID referencing Customers gives "Protected
		' myCustomerID As BusinessLayer.Customers". These names are used as read from the row,
		' without SafeVBName.
		tblForeignKeys = GetForeignKeys(TableName)
		If (Not tblForeignKeys Is Nothing) AndAlso (tblForeignKeys.Rows.Count > 0) Then
			For Each thisRow In tblForeignKeys.Rows
				If Not m_SuppressComments Then
					outfile.WriteLine(vbTab & "' This variable will hold an instantiated instance of our foreign key counterparts")
				End If
				outfile.WriteLine(vbTab & "Protected my" & CType(thisRow("FKCOLUMN_NAME"), String) & " As BusinessLayer." & CType(thisRow("PKTABLE_NAME"), String))
			Next thisRow
		End If
		outfile.WriteLine("#End Region")
		outfile.WriteLine("")
	End Sub

	Private Sub ILGVBPlugin_DataWriteInstanceVariables(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteInstanceVariables
		DataWriteInstanceVariablesVB(outfile, TableName)
	End Sub

	''' <summary>
	''' Writes up to three constructors. The empty one puts the instance in insert mode, the
	''' primary-key one is written only when the table has a key, and the DataRow one always loads
	''' from a row.
	''' </summary>
	Public Sub DataWriteConstructorsVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		outfile.WriteLine("#Region ""Constructors""")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' This is the default empty constructor. Basically")
			outfile.WriteLine(vbTab & "' all it does is setup the connectionstring")
		End If
		outfile.WriteLine(vbTab & "Public Sub New()")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
			outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
		End If
		outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update.")
			outfile.WriteLine(vbTab & vbTab & "' Since no primary key was passed, this will not be an update. It will be an insert.")
		End If
		outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = False")
		outfile.WriteLine(vbTab & "End Sub")
		outfile.WriteLine("")
		' The key constructor sets m_IsUpdate = True, but the emitted Get resets it to False and
		' Fill sets it back to True only when the key column is non-null. If no record matches,
		' the object therefore ends up in insert mode.
		If HasPrimaryKey(TableName) Then
			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & "' This is the default constructor called when passing a primary key.")
				outfile.WriteLine(vbTab & "' It basically does the same thing as the empty constructor, but it also")
				outfile.WriteLine(vbTab & "' loads the record passed and fills the instances variables")
			End If
			' The parameter type is built with the same GetVBType(GetPrimaryKeyType(...))
			' expression used for Get's primID, so the emitted Me.Get call type-checks.
			outfile.WriteLine(vbTab & "Public Sub New(ByVal pkPrimaryKey As " & GetVBType(GetPrimaryKeyType(TableName)) & ")")
			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update")
				outfile.WriteLine(vbTab & vbTab & "' Since a primary key was passed, this is be an update, not an insert.")
			End If
			outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = True")
			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
				outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
			End If
			' SetConnectString must precede Me.Get, because the emitted Get reads the connection
			' string through GetConnectString().
			outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & vbTab & "' Call the Get subroutine to load the record and fill the member variables")
			End If
			' Get exists only when DataWriteGetSubVB also saw a primary key. Both methods test
			' HasPrimaryKey, so this call and its target are emitted together.
			outfile.WriteLine(vbTab & vbTab & "Me.Get(pkPrimaryKey)")
			outfile.WriteLine(vbTab & "End Sub")
			outfile.WriteLine("")
		End If

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' This constructor is the default constructor called when")
			outfile.WriteLine(vbTab & "' a datarow is passed. It loads the member variables with the values from the row data")
		End If
		' This constructor leaves m_IsUpdate True unless Fill's Catch on the key column sets it
		' False. A DBNull key skips the assignment, so the flag stays True in that case.
		outfile.WriteLine(vbTab & "Public Sub New(ByVal dtrRow As DataRow)")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' The m_IsUpdate flag holds weather we are doing an insert or an update")
			outfile.WriteLine(vbTab & vbTab & "' Since a record will be loaded, this is will be an update, not an insert.")
		End If
		outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = True")
		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' Call SetConnectionString() to set our connection string")
			outfile.WriteLine(vbTab & vbTab & "' for connecting to the database")
		End If
		outfile.WriteLine(vbTab & vbTab & "SetConnectString()")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' Call the Fill subroutine to fill the member variables with the row passed")
		End If
		outfile.WriteLine(vbTab & vbTab & "Me.Fill(dtrRow)")
		outfile.WriteLine(vbTab & "End Sub")

		outfile.WriteLine("#End Region")
		outfile.WriteLine("")
	End Sub

	Private Sub ILGVBPlugin_DataWriteConstructors(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteConstructors
		DataWriteConstructorsVB(outfile, TableName)
	End Sub

	''' <summary>
	''' Emits one property per column and then one navigation property per foreign key.
	''' IsComputedField is evaluated twice per field, once to choose ReadOnly and once to decide
	''' whether to write a setter, and the two answers must agree for the output to compile.
	''' </summary>
	Public Sub DataWritePropertiesVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		Dim _fields As LGFieldCollection = GetFields(TableName)
		Dim thisField As LGField
		Dim thisRow As DataRow
		Dim tblForeignKeys As DataTable

		outfile.WriteLine("#Region ""Properties""")

		For Each thisField In _fields


			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & "' This property sets the " & thisField.FieldName & " Field")
			End If
			'If we are not supressing comments and we have a field description, then add it here
			If (Not m_SuppressComments And GetFieldDescription(TableName, thisField.FieldName) <> "") Then
				outfile.WriteLine(vbTab & "' " & GetFieldDescription(TableName, thisField.FieldName))
			End If

			If IsComputedField(TableName, thisField.FieldName) Then
				If Not m_SuppressComments Then
					outfile.WriteLine(vbTab & "' This property is set to read-only because it is a computed field")
				End If
				outfile.Write(vbTab & "Public ReadOnly Property " & SafeVBName(thisField.FieldName))
			Else
				outfile.Write(vbTab & "Public Property " & SafeVBName(thisField.FieldName))
			End If
			outfile.WriteLine("() As " & GetVBType(thisField.FieldType))

			' Get property
			outfile.WriteLine(vbTab & vbTab & "Get")
			' Under encryption, only the Char, VarChar, VarWChar and WChar types go through
			' Encryption64. The member then holds encrypted text, which Fill and Copy load
			' straight from the row, and the getter decrypts it on each read. Other types return
			' the member as is.
			If m_Encryption And _
			  (thisField.FieldType = OleDb.OleDbType.Char Or _
			  thisField.FieldType = OleDb.OleDbType.VarChar Or _
			  thisField.FieldType = OleDb.OleDbType.VarWChar Or _
			  thisField.FieldType = OleDb.OleDbType.WChar) Then
				outfile.WriteLine(vbTab & vbTab & vbTab & "Dim oES As New Encryption64")
				outfile.WriteLine("")
				outfile.WriteLine(vbTab & vbTab & vbTab & "Return oES.Decrypt(Me.m_" & thisField.FieldName & ", m_EncryptKey)")
			Else
				outfile.WriteLine(vbTab & vbTab & vbTab & "Return Me.m_" & thisField.FieldName)
			End If

			outfile.WriteLine(vbTab & vbTab & "End Get")

			' Computed fields get no Set block, which matches the ReadOnly declaration chosen
			' above.
			If Not IsComputedField(TableName, thisField.FieldName) Then
				'Set Property
				outfile.WriteLine(vbTab & vbTab & "Set(ByVal Value As " & GetVBType(thisField.FieldType) & ")")
				If Not m_SuppressComments Then
					outfile.WriteLine(vbTab & vbTab & vbTab & "' The m_IsDirty flag is set because this row now needs to be saved")
				End If
				' The dirty flag is set before the value is stored, on every assignment, even if
				' the value is unchanged.
				outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_IsDirty = True")
				' This type test repeats the getter's. If it differed, the getter would try to
				' decrypt a value that the setter stored unencrypted.
				If m_Encryption And _
				  (thisField.FieldType = OleDb.OleDbType.Char Or _
				  thisField.FieldType = OleDb.OleDbType.VarChar Or _
				  thisField.FieldType = OleDb.OleDbType.VarWChar Or _
				  thisField.FieldType = OleDb.OleDbType.WChar) Then
					outfile.WriteLine(vbTab & vbTab & vbTab & "Dim oES As New Encryption64")
					outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_" & thisField.FieldName & " = oES.Encrypt(Value, m_EncryptKey)")
				Else
					outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_" & thisField.FieldName & " = Value")

				End If
				outfile.WriteLine(vbTab & vbTab & "End Set")
			End If
			outfile.WriteLine(vbTab & "End Property")
			outfile.WriteLine("")

		Next thisField
		' Each foreign key becomes a property F<FKCOLUMN_NAME>. The getter lazily builds the
		' related object from the current m_<FK column> and caches it in my<FK column>. The setter
		' stores the object and, when it is not Nothing, copies its key back. For example,
		' assigning a Customers object c sets m_CustomerID = c.ID. Assigning Nothing clears only
		' the cache, so the next read reloads using the unchanged m_CustomerID.
		tblForeignKeys = GetForeignKeys(TableName)
		If (Not tblForeignKeys Is Nothing) AndAlso (tblForeignKeys.Rows.Count > 0) Then
			For Each thisRow In tblForeignKeys.Rows
				If Not m_SuppressComments Then
					outfile.WriteLine(vbTab & "' This property provides access to the foreign key table")
				End If
				outfile.Write(vbTab & "Public Property F" & CType(thisRow("FKCOLUMN_NAME"), String))
				outfile.WriteLine(" As BusinessLayer." & CType(thisRow("PKTABLE_NAME"), String))
				outfile.WriteLine(vbTab & vbTab & "Get")
				If Not m_SuppressComments Then
					outfile.WriteLine(vbTab & vbTab & vbTab & "' If there hasn't been an instance instantiated, then we will do that now")
				End If
				outfile.WriteLine(vbTab & vbTab & vbTab & "If ((Me.my" & CType(thisRow("FKCOLUMN_NAME"), String) & " Is Nothing)) Then")
				' The emitted call passes one key value to the related class's constructor. It
				' relies on that class having a one-argument constructor, like the one
				' DataWriteConstructorsVB writes for tables with a primary key.
				outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "Me.my" & CType(thisRow("FKCOLUMN_NAME"), String) & " = New BusinessLayer." & CType(thisRow("PKTABLE_NAME"), String) & "(Me.m_" & CType(thisRow("FKCOLUMN_NAME"), String) & ")")
				outfile.WriteLine(vbTab & vbTab & vbTab & "End If")
				outfile.WriteLine(vbTab & vbTab & vbTab & "Return Me.my" & CType(thisRow("FKCOLUMN_NAME"), String))
				outfile.WriteLine(vbTab & vbTab & "End Get")

				outfile.WriteLine(vbTab & vbTab & "Set(ByVal value As BusinessLayer." & CType(thisRow("PKTABLE_NAME"), String) & ")")
				outfile.WriteLine(vbTab & vbTab & vbTab & "Me.my" & CType(thisRow("FKCOLUMN_NAME"), String) & " = value")
				' PKCOLUMN_NAME goes through SafeVBName here because DataWritePropertiesVB names
				' the related class's property with SafeVBName(FieldName).
				outfile.WriteLine(vbTab & vbTab & vbTab & "If Not value Is Nothing Then Me.m_" & CType(thisRow("FKCOLUMN_NAME"), String) & " = value." & SafeVBName(CType(thisRow("PKCOLUMN_NAME"), String)))
				outfile.WriteLine(vbTab & vbTab & vbTab & "Me.m_IsDirty = True")
				outfile.WriteLine(vbTab & vbTab & "End Set")

				outfile.WriteLine(vbTab & "End Property")
				outfile.WriteLine("")
			Next thisRow
		End If

		outfile.WriteLine("#End Region")
		outfile.WriteLine("")

	End Sub

	Private Sub ILGVBPlugin_DataWriteProperties(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteProperties
		DataWritePropertiesVB(outfile, TableName)
	End Sub

	''' <summary>
	''' SetConnectString caches DataLayer.Universal.GetConnectionString() in m_ConnectString, and
	''' the constructors call it. GetConnectString returns that cached value for instance code such
	''' as Get. The Shared GetConnectionString reads the Universal value directly, without an
	''' instance. TableName is not used.
	''' </summary>
	Public Sub DataWriteConnectStringRoutinesVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		outfile.WriteLine("#Region ""Connection Routines""")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' This sub sets our member m_connectString to the value of the connection string,")
			outfile.WriteLine(vbTab & "' As pulled from our Universal file")
		End If
		outfile.WriteLine(vbTab & "Protected Sub SetConnectString()")
		outfile.WriteLine(vbTab & vbTab & "m_ConnectString = DataLayer.Universal.GetConnectionString()")
		outfile.WriteLine(vbTab & "End Sub")
		outfile.WriteLine("")
		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' This function returns the value of our m_ConnectString variable")
		End If
		outfile.WriteLine(vbTab & "Protected Function GetConnectString() As String")
		outfile.WriteLine(vbTab & vbTab & "Return m_ConnectString")
		outfile.WriteLine(vbTab & "End Function")
		outfile.WriteLine("")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' This function returns our Universal Connect string. It is a shared function")
			outfile.WriteLine(vbTab & "' meaning you can call it without instantiating an instance of this class")
		End If
		outfile.WriteLine(vbTab & "Protected Shared Function GetConnectionString() As String")
		outfile.WriteLine(vbTab & vbTab & "Return DataLayer.Universal.GetConnectionString()")
		outfile.WriteLine(vbTab & "End Function")

		outfile.WriteLine("#End Region")
		outfile.WriteLine("")
	End Sub

	Private Sub ILGVBPlugin_DataWriteConnectStringRoutines(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteConnectStringRoutines
		DataWriteConnectStringRoutinesVB(outfile, TableName)
	End Sub

	''' <summary>
	''' Copy is public and assigns every column without a DBNull check. Each assignment sits in its
	''' own Try, so a missing or unconvertible column leaves only that member unchanged and the loop
	''' goes on. Copy does not touch m_IsUpdate or m_IsDirty.
	''' </summary>
	Public Sub DataWriteCopySubVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		Dim _fields As LGFieldCollection = GetFields(TableName)
		Dim thisField As LGField
		outfile.WriteLine("#Region ""Copy SubRoutine""")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' The Copy subroutine copies the values from")
			outfile.WriteLine(vbTab & "' the DataRow passed into the member variables")
		End If
		outfile.WriteLine(vbTab & "Public Sub Copy(dtrRow As DataRow)")


		For Each thisField In _fields
			outfile.WriteLine(vbTab & vbTab & "Try")
			outfile.Write(vbTab & vbTab & vbTab & "Me.m_" & thisField.FieldName)
			outfile.Write(" = CType(dtrRow(""" & thisField.FieldName & """), ")
			outfile.WriteLine(GetVBType(thisField.FieldType) & ")")
			outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You might want to add code here to trap any")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' errors that might occur")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' Usually the only way an error would occur at this particular")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' spot is if a field was removed from the database and this file was not")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' updated by LayerGen MMX")
			End If
			outfile.WriteLine(vbTab & vbTab & "End Try")
			outfile.WriteLine("")
		Next thisField

		outfile.WriteLine(vbTab & "End Sub")
		outfile.WriteLine("#End Region")
		outfile.WriteLine("")
	End Sub

	Private Sub ILGVBPlugin_DataWriteCopySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteCopySub
		DataWriteCopySubVB(outfile, TableName)
	End Sub

	''' <summary>
	''' Fill skips DBNull columns, leaving those members at their previous values. It uses the
	''' primary-key column to set the insert/update mode. For example, a row with ID = 42 stores
	''' m_ID = 42 and sets m_IsUpdate = True, while a row lacking the ID column throws on
	''' dtrRow("ID") and the Catch sets m_IsUpdate = False.
	''' </summary>
	Public Sub DataWriteFillSubVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		Dim strPrimaryKey As String = GetPrimaryKey(TableName)
		Dim _fields As LGFieldCollection = GetFields(TableName)
		Dim thisField As LGField
		outfile.WriteLine("#Region ""Fill SubRoutine""")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' Fill Subroutine fills the member variables with a datarow passed to the sub")
		End If
		outfile.WriteLine(vbTab & "Protected Sub Fill(ByVal dtrRow As DataRow)")

		For Each thisField In _fields
			outfile.WriteLine(vbTab & vbTab & "Try")
			outfile.Write(vbTab & vbTab & vbTab & "If (Not dtrRow(""" & thisField.FieldName & """)")
			outfile.WriteLine(" Is DBNull.Value) Then")
			outfile.Write(vbTab & vbTab & vbTab & vbTab & "Me.m_" & thisField.FieldName)
			outfile.Write(" = CType(dtrRow(""" & thisField.FieldName & """)")
			outfile.WriteLine(", " & GetVBType(thisField.FieldType) & ")")
			' Only the primary-key field's block gets the m_IsUpdate lines, so the mode depends on
			' the key column alone.
			If strPrimaryKey = thisField.FieldName Then
				outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = True")
			End If


			outfile.WriteLine(vbTab & vbTab & vbTab & "End If")

			outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
			If strPrimaryKey = thisField.FieldName Then
				outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = False")
			End If
			If Not m_SuppressComments Then
				outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You might want to add code here to trap any")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' errors that might occur")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' Usually the only way an error would occur at this particular")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' spot is if a field was removed from the database and this file was not")
				outfile.WriteLine(vbTab & vbTab & vbTab & "' updated by LayerGen MMX or you changed the data type for a field")
			End If
			outfile.WriteLine(vbTab & vbTab & "End Try")

		Next thisField

		outfile.WriteLine(vbTab & "End Sub")
		outfile.WriteLine("#End Region")
		outfile.WriteLine("")
	End Sub


	Private Sub ILGVBPlugin_DataWriteFillSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteFillSub
		DataWriteFillSubVB(outfile, TableName)
	End Sub

	Public Sub DataWriteGetSubVB(ByVal outfile As StreamWriter, ByVal TableName As String)
		If Not HasPrimaryKey(TableName) Then
			Return
		End If
		outfile.WriteLine("#Region ""Get SubRoutine""")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab)
		End If
		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & "' The Get Subroutine retreives a single record based on the")
			outfile.WriteLine(vbTab & "' primary key passed to it. It then fills the member variables")
			outfile.WriteLine(vbTab & "' with the data retrieved")
		End If
		outfile.WriteLine(vbTab & "Private Sub [Get](ByVal primID As " & GetVBType(GetPrimaryKeyType(TableName)) & ")")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' This variable holds the name of the stored procedure that")
			outfile.WriteLine(vbTab & vbTab & "' is called to retrieve the record")
		End If
		' The procedure name is placed between double quotes as returned by
		' GetStoredProcedureName, with no escaping.
		outfile.Write(vbTab & vbTab & "Dim storedProcedure As String = """ & GetStoredProcedureName(TableName, SQLServerPlugin.ProcedureTypes.Select))
		outfile.WriteLine("""")

		outfile.WriteLine(vbTab & vbTab & "Dim cmd As New SqlClient.SqlCommand")
		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' This dataset will hold the results of the stored procedure")
		End If
		outfile.WriteLine(vbTab & vbTab & "Dim ds As DataSet")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' This holds our connection string to the database")
		End If
		outfile.WriteLine(vbTab & vbTab & "Dim ConnectionString As String = GetConnectString()")
		outfile.WriteLine(vbTab & vbTab & "Dim conn As New SqlClient.SqlConnection")
		outfile.WriteLine(vbTab & vbTab & "Dim da As SqlClient.SqlDataAdapter")
		outfile.WriteLine("")

		outfile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString")
		outfile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.StoredProcedure")
		outfile.WriteLine(vbTab & vbTab & "cmd.Connection = conn")
		outfile.WriteLine(vbTab & vbTab & "cmd.CommandText = storedProcedure")

		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & "' This sets up the SQL stored procedure parameter")
		End If
		outfile.Write(vbTab & vbTab & "cmd.Parameters.Add(""@" & GetPrimaryKey(TableName))
		' The SqlDbType member name comes from GetSQLType for the key column, so the parameter's
		' declared type follows the table's schema.
		outfile.WriteLine(""", SqlDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ")")
		outfile.WriteLine(vbTab & vbTab & "cmd.Parameters(""@" & GetPrimaryKey(TableName) & """).Value = primID")
		outfile.WriteLine("")

		outfile.WriteLine(vbTab & vbTab & "Try")
		outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Open()")
		outfile.WriteLine(vbTab & vbTab & vbTab & "da = New SqlClient.SqlDataAdapter()")
		outfile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd")
		outfile.WriteLine("")

		outfile.WriteLine(vbTab & vbTab & vbTab & "ds = New DataSet()")
		outfile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds)")
		outfile.WriteLine("")
		' Resetting to insert mode before reading means a lookup that returns no table, or no
		' rows, leaves the object as a new record. Only the first row of the first result table is
		' passed to Fill.
		outfile.WriteLine(vbTab & vbTab & vbTab & "m_IsUpdate = False")
		outfile.WriteLine(vbTab & vbTab & vbTab & "If ds.Tables.Count > 0 Then")
		outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "If ds.Tables(0).Rows.Count > 0 Then")
		outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Fill(ds.Tables(0).Rows(0))")
		outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "End If")
		outfile.WriteLine(vbTab & vbTab & vbTab & "End If")

		' On any failure the connection is closed and the exception is rethrown, so callers see
		' the error. On success the connection is closed after End Try instead.
		outfile.WriteLine(vbTab & vbTab & "Catch ex As Exception")
		If Not m_SuppressComments Then
			outfile.WriteLine(vbTab & vbTab & vbTab & "' TODO: You may want to add code here to handle any kind")
			outfile.WriteLine(vbTab & vbTab & vbTab & "' error that could occur. If the stored procedures were NOT")
			outfile.WriteLine(vbTab & vbTab & vbTab & "' modified, then only one of two things usually can throw an error here.")
			outfile.WriteLine(vbTab & vbTab & vbTab & "' Possibility number one: The SQL Server is down or cannot be accessed for some reason")
			outfile.WriteLine(vbTab & vbTab & vbTab & "' or possibility number two: The stored procedure can not be found")
		End If
		outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Close()")
		outfile.WriteLine(vbTab & vbTab & vbTab & "Throw ex")
		outfile.WriteLine(vbTab & vbTab & "End Try")
		outfile.WriteLine(vbTab & vbTab & "conn.Close()")
		outfile.WriteLine(vbTab & "End Sub")
		outfile.WriteLine("#End Region")
		outfile.WriteLine("")

	End Sub

	Private Sub ILGVBPlugin_DataWriteGetSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGVBPlugin.DataWriteGetSub
		DataWriteGetSubVB(outfile, TableName)
	End Sub
#End Region

#End Region

#End Region
End Class
