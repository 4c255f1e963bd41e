' Generates C# data-layer source for a single database table read through OLE DB, writing each
' section of the class as text to a StreamWriter the caller supplies. The host first pushes
' settings through the write-only properties. It then calls the DataWrite methods, which read
' those backing fields at write time and look up columns, keys and types for the named table.
' DataWriteHeader opens the namespace and class braces, and the other sections are written inside
' them. The generated members depend on one another: constructors call SetConnectString and then
' Get or Fill, Get calls Fill, property setters raise m_IsDirty, and Fill and Get decide
' m_IsUpdate.
Imports LGInterfaces
Imports System.Data.OleDb
Imports System.IO
Imports System.Windows.Forms
Partial Public Class MSAccessPlugin

    Implements LGInterfaces.ILGCSPlugin
    Implements LGInterfaces.ILGSQLPlugin
    Implements LGInterfaces.ILGVBPlugin

    Private m_OptionsControl As Control
    Private WithEvents BrowseButton As New EnhancedGlassButton.GlassButton
    Private m_DatabaseFileName As String
    ''' <summary>
    ''' When True, every explanatory comment line in the generated output is skipped; the generated
    ''' code lines are written the same either way.
    ''' </summary>
    Private m_SuppressComments As Boolean
    ''' <summary>
    ''' Compared against dotNet20 in DataWriteHeader to decide whether the generated class is
    ''' declared partial.
    ''' </summary>
    Private m_dotNetVersion As LGInterfaces.DotNetVersions

    ''' <summary>
    ''' When True, character-typed properties are generated to encrypt on set and decrypt on get,
    ''' and an m_EncryptKey member is added to the instance variables.
    ''' </summary>
    Private m_Encryption As Boolean
    Private m_FalseErase As Boolean
    Private m_FalseEraseField As String
    Private m_Connection As OleDbConnection
    Private m_EncryptedConnectionString As Boolean


#Region "Properties"
    ''' <summary>
    ''' Constant True; no setting or table changes this answer.
    ''' </summary>
    Private ReadOnly Property NewFileOnPartial() As Boolean Implements LGInterfaces.ILGCSPlugin.NewFileOnPartial
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' These setters only store the value. The generators read the stored fields while they write,
    ''' so a setting changed between two DataWrite calls affects only the sections written after it.
    ''' </summary>
    Public WriteOnly Property Encryption() As Boolean Implements LGInterfaces.ILGCSPlugin.Encryption
        Set(ByVal Value As Boolean)
            m_Encryption = Value
        End Set
    End Property

    Public WriteOnly Property FalseErase() As Boolean Implements LGInterfaces.ILGCSPlugin.FalseErase
        Set(ByVal Value As Boolean)
            m_FalseErase = Value
        End Set
    End Property

    Public WriteOnly Property SuppressComments() As Boolean Implements LGInterfaces.ILGCSPlugin.SuppressComments
        Set(ByVal Value As Boolean)
            m_SuppressComments = Value
        End Set
    End Property

    Public WriteOnly Property FalseEraseField() As String Implements LGInterfaces.ILGCSPlugin.FalseEraseField
        Set(ByVal Value As String)
            m_FalseEraseField = Value
        End Set
    End Property

    Public WriteOnly Property EncryptedConnectionString() As Boolean Implements LGInterfaces.ILGCSPlugin.EncryptedConnectionString
        Set(ByVal Value As Boolean)
            m_EncryptedConnectionString = Value
        End Set
    End Property

#End Region


#Region "Datalayer generating code"
    ''' <summary>
    ''' Emits a static method that runs caller-supplied SQL as CommandType.Text and returns the
    ''' first result table. TableName is not used, so the text is identical for every table. It
    ''' calls the static GetConnectionString emitted by DataWriteConnectStringRoutines, so both
    ''' sections must go into the same class.
    ''' </summary>
    Public Sub DataWriteGetBySQLStatement(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetBySQLStatement
        OutFile.WriteLine("#region ""GetBySQLStatement SubRoutine""")
        OutFile.WriteLine(vbTab & "public static DataTable GetBySQLStatement(string SQLText)")
        OutFile.WriteLine(vbTab & "{")
        OutFile.WriteLine(vbTab & vbTab & "System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
        OutFile.WriteLine(vbTab & vbTab & "string ConnectionString = GetConnectionString();")
        OutFile.WriteLine(vbTab & vbTab & "System.Data.OleDb.OleDbConnection Conn = new System.Data.OleDb.OleDbConnection();")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & "Conn.ConnectionString = ConnectionString;")
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.Text;")
        OutFile.WriteLine(vbTab & vbTab & "cmd.Connection = Conn;")
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandText = SQLText;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & "try {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "DataSet ds;")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "System.Data.OleDb.OleDbDataAdapter da;")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "DataTable Table = null;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Open();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da = new System.Data.OleDb.OleDbDataAdapter();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "ds = new DataSet();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds);")
        OutFile.WriteLine("")
        ' The two nested checks make the generated method return null, not an empty DataTable,
        ' when the query yields no result set or a result set with zero rows. For example, a
        ' SELECT matching nothing returns null.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "if (ds.Tables.Count > 0) {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "if (ds.Tables[0].Rows.Count > 0) {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Table = ds.Tables[0];")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "return Table;")
        OutFile.WriteLine(vbTab & vbTab & "} catch (Exception ex) {")
        ' The connection is closed before the exception is rethrown, so a failed query does not
        ' leave it open.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "throw ex;")
        OutFile.WriteLine(vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & "}")
        OutFile.WriteLine("#endregion")
        OutFile.WriteLine("")
    End Sub
    ''' <summary>
    ''' Writes the using directives, then opens the DataLayer namespace and the table's class. The
    ''' braces opened here stay open for the sections written after this call.
    ''' </summary>
    Public Sub DataWriteHeader(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteHeader
        If Me.m_SuppressComments = False Then
            OutFile.WriteLine("// This file was automatically created by LayerGen MMX")
            OutFile.WriteLine("")
        End If
        If Not m_SuppressComments Then OutFile.WriteLine("// These lines will import the needed namespaces")
        OutFile.WriteLine("using System;")
        OutFile.WriteLine("using System.Data;")
        OutFile.WriteLine("")
        If Not m_SuppressComments Then OutFile.WriteLine("// Declare our datalayer namespace")
        OutFile.WriteLine("namespace DataLayer")
        OutFile.WriteLine("{")
        OutFile.WriteLine("")
        OutFile.WriteLine("#region """ & SafeCSName(TableName) & " Class""")
        If Not m_SuppressComments Then OutFile.WriteLine("// Create the class, based on our table and make it Serializable()")
        If Not m_SuppressComments Then OutFile.WriteLine("// Making it Serializable means that we will be able to store an instance")
        If Not m_SuppressComments Then OutFile.WriteLine("// of our class in a session variable or save and load it from disk")
        ' C# partial classes need .NET 2.0 or later, so earlier targets get a plain class
        ' declaration.
        If m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20 Then
            OutFile.WriteLine("[Serializable()] public partial class " & SafeCSName(TableName))
        Else

            OutFile.WriteLine("[Serializable()] public class " & SafeCSName(TableName))
        End If
        OutFile.WriteLine("{")
        OutFile.WriteLine("")

    End Sub
    ''' <summary>
    ''' Declares one protected member per column, named m_ plus the column name and typed by
    ''' GetCSType from the column's OleDb type. It also declares the dirty, update and
    ''' connection-string state that the other generated sections read and write.
    ''' </summary>
    Public Sub DataWriteInstanceVariables(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteInstanceVariables
        Dim lgfCollection As LGInterfaces.LGFieldCollection
        Dim lgf As LGInterfaces.LGField
        Dim dtTable As DataTable
        Dim drRow As DataRow

        lgfCollection = GetFields(TableName)
        outfile.WriteLine("#region ""Instance Variables""")
        For Each lgf In lgfCollection
            outfile.Write(vbTab & "protected " & GetCSType(lgf.FieldType) & " ")
            outfile.WriteLine(SafeCSName("m_" & lgf.FieldName) & ";")
        Next

        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The IsDirty flag is set whenever a property is changed")
        outfile.WriteLine(vbTab & "protected bool m_IsDirty;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The m_ConnectionString holds the connection string")
        outfile.WriteLine(vbTab & "protected string m_ConnectString;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The m_IsUpdate determines if, when we save a record ")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// it is an insert or update")
        outfile.WriteLine(vbTab & "protected bool m_IsUpdate;")
        outfile.WriteLine(vbTab & "private System.Data.OleDb.OleDbCommand cmdGetIdentity;")
        outfile.WriteLine("")
        ' The key member written here is what the encrypted property getters and setters pass to
        ' Encryption64.
        If m_Encryption Then
            outfile.WriteLine(vbTab & "// Change this next line to any key of your choosing")
            outfile.WriteLine(vbTab & "protected string m_EncryptKey = ""Ch@ngeMeF00b@r1234"";")
            outfile.WriteLine("")
        End If

        'Get foreign keys
        dtTable = Me.GetForeignKeys(TableName)
        ' Each foreign-key row supplies PKTABLE_NAME (the referenced table) and FKCOLUMN_NAME (the
        ' local column). The cache member is named my plus the local column and is typed as the
        ' BusinessLayer class named after the referenced table. A null or empty key table emits
        ' nothing.
        If Not dtTable Is Nothing Then
            If dtTable.Rows.Count > 0 Then
                For Each drRow In dtTable.Rows
                    If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This variable will hold an instantiated instance of our foreign key counterparts")
                    outfile.WriteLine(vbTab & "protected BusinessLayer." & CStr(drRow("PKTABLE_NAME")) & " my" & CStr(drRow("FKCOLUMN_NAME")) & ";")
                Next
            End If

        End If

        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Writes three constructors. The empty one starts in insert mode. The primary-key one loads a
    ''' record through Get. The DataRow one loads through Fill. Each calls SetConnectString first,
    ''' because Get reads m_ConnectString through GetConnectString.
    ''' </summary>
    Public Sub DataWriteConstructors(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteConstructors
        outfile.WriteLine("#region ""Constructors""")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This is the default empty constructor. Basically")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// all it does is setup the connectionstring")
        outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "()")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
        outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = false;")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        ' This test matches the one in DataWriteGetSub, which is why the generated call to
        ' this.Get always has a Get method to bind to.
        If HasPrimaryKey(TableName) = True Then
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This is the default constructor called when passing a primary key.")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// It basically does the same thing as the empty constructor, but it also")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// loads the record passed and fills the instances variables")
            ' The parameter type comes from the primary key's OleDb type mapped through GetCSType,
            ' so it matches the Get signature built the same way.
            outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "(" & GetCSType(GetPrimaryKeyType(TableName)) & " pkPrimaryKey)")
            outfile.WriteLine(vbTab & "{")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
            ' The flag is set before Get, and Fill may then clear it. If the query returns no
            ' rows, Get clears it and every member keeps its default.
            outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = true;")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
            outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Call the Get subroutine to load the record and fill the member variables")
            outfile.WriteLine(vbTab & vbTab & "this.Get(pkPrimaryKey);")
            outfile.WriteLine(vbTab & "}")
            outfile.WriteLine("")
        End If

        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This constructor is the default constructor called when")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// a datarow is passed. It loads the member variables with the row data")
        outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
        ' Fill never touches the flag when the primary-key column holds DBNull. A row with a null
        ' key therefore leaves this constructor in update mode. A row whose key column is missing
        ' makes Fill's catch clear the flag.
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = true;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
        outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// Call the Fill subroutine to fill the member variables with the row passed")
        outfile.WriteLine(vbTab & vbTab & "this.Fill(dtrRow);")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")


    End Sub
    ''' <summary>
    ''' For each column, writes a public property whose setter always raises m_IsDirty. Then, for
    ''' each foreign key, writes a property that lazily loads the referenced business object.
    ''' </summary>
    Public Sub DataWriteProperties(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteProperties
        Dim lgfCollection As LGInterfaces.LGFieldCollection
        Dim lgf As LGInterfaces.LGField
        Dim dtTable As DataTable
        Dim drRow As DataRow

        lgfCollection = GetFields(TableName)
        outfile.WriteLine("#region ""Properties""")
        For Each lgf In lgfCollection
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This property sets the " & lgf.FieldName & " Field")
            outfile.Write(vbTab & "public " & GetCSType(lgf.FieldType) & " " & SafeCSName(lgf.FieldName))
            outfile.WriteLine(" {")
            outfile.Write(vbTab & vbTab & "get { ")
            ' Only the four OleDb character types go through encryption. Numeric, date and binary
            ' columns are read and written unchanged even when m_Encryption is set. With
            ' encryption on, the backing member holds the encrypted text and the getter decrypts
            ' it on every read.
            If m_Encryption And (lgf.FieldType = System.Data.OleDb.OleDbType.Char Or lgf.FieldType = System.Data.OleDb.OleDbType.VarChar Or lgf.FieldType = System.Data.OleDb.OleDbType.VarWChar Or lgf.FieldType = System.Data.OleDb.OleDbType.WChar) Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "Encryption64 oES = new Encryption64();")
                outfile.WriteLine(vbTab & vbTab & vbTab & "return oES.Decrypt(this.m_" & lgf.FieldName & ", m_EncryptKey); }")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "return this.m_" & lgf.FieldName & "; }")
            End If
            outfile.WriteLine(vbTab & vbTab & "set {")

            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// The m_IsDirty flag is set because this row now needs to be saved")
            outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_IsDirty = true;")
            If m_Encryption And (lgf.FieldType = System.Data.OleDb.OleDbType.Char Or lgf.FieldType = System.Data.OleDb.OleDbType.VarChar Or lgf.FieldType = System.Data.OleDb.OleDbType.VarWChar Or lgf.FieldType = System.Data.OleDb.OleDbType.WChar) Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "Encryption64 oES = new Encryption64();")
                outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_" & lgf.FieldName & " = oES.Encrypt(value, m_EncryptKey);")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_" & lgf.FieldName & " = value;")
            End If
            outfile.WriteLine(vbTab & vbTab & "}")
            outfile.WriteLine(vbTab & "}")
            outfile.WriteLine("")
        Next

        'Get foreign keys
        dtTable = Me.GetForeignKeys(TableName)
        ' For a column CustomerID that references table Customers, this emits property FCustomerID
        ' of type BusinessLayer.Customers, backed by myCustomerID. The first get builds the object
        ' through its primary-key constructor using m_CustomerID and caches it; later gets return
        ' the cached object.
        If Not dtTable Is Nothing Then
            If dtTable.Rows.Count > 0 Then
                For Each drRow In dtTable.Rows
                    If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This property provides access to the foreign key table")
                    outfile.Write(vbTab & "public BusinessLayer." & CStr(drRow("PKTABLE_NAME")) & " F" & CStr(drRow("FKCOLUMN_NAME")))
                    outfile.WriteLine(" {")
                    outfile.WriteLine(vbTab & vbTab & "get {")
                    If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// If there hasn't been an instance instantiated, then we will do that now")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "if (((this.my" & CStr(drRow("FKCOLUMN_NAME")) & " == null))) {")
                    outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "this.my" & CStr(drRow("FKCOLUMN_NAME")) & " = new BusinessLayer." & CStr(drRow("PKTABLE_NAME")) & "(this.m_" & CStr(drRow("FKCOLUMN_NAME")) & ");")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "}")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "return this.my" & CStr(drRow("FKCOLUMN_NAME")) & ";")
                    outfile.WriteLine(vbTab & vbTab & "}")
                    ' The generated setter stores the object and, only when it is non-null, copies
                    ' the referenced table's key column into the local foreign-key member and
                    ' marks the row dirty. Assigning null empties the cache but leaves
                    ' m_CustomerID unchanged, so the next get reloads the record by the old id.
                    outfile.WriteLine(vbTab & vbTab & "set { this.my" & CStr(drRow("FKCOLUMN_NAME")) & " = value; if (value != null) this.m_" & CStr(drRow("FKCOLUMN_NAME")) & " = value." & SafeCSName(CStr(drRow("PKCOLUMN_NAME"))) & "; this.m_IsDirty = true; }")
                    outfile.WriteLine(vbTab & "}")
                    outfile.WriteLine("")
                Next
            End If

        End If

        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub
    ''' <summary>
    ''' The instance pair caches DataLayer.Universal.GetConnectionString() in m_ConnectString once
    ''' per object, and GetConnectString returns that cached copy. The static GetConnectionString
    ''' goes straight to DataLayer.Universal, which is what the static GetBySQLStatement needs,
    ''' since it has no instance to read from.
    ''' </summary>
    Public Sub DataWriteConnectStringRoutines(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteConnectStringRoutines
        outfile.WriteLine("#region ""Connection Routines""")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This sub sets our member m_connectString to the value of the connection string,")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// As pulled from our Universal file")
        outfile.WriteLine(vbTab & "protected void SetConnectString()")
        outfile.WriteLine(vbTab & "{")
        outfile.WriteLine(vbTab & vbTab & "m_ConnectString = DataLayer.Universal.GetConnectionString();")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This function returns the value of our m_ConnectString variable")
        outfile.WriteLine(vbTab & "protected string GetConnectString()")
        outfile.WriteLine(vbTab & "{")
        outfile.WriteLine(vbTab & vbTab & "return m_ConnectString;")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This function returns our Universal Connect string. It is a shared function")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// meaning you can call it without instantiating an instance of this class")
        outfile.WriteLine(vbTab & "protected static string GetConnectionString()")
        outfile.WriteLine(vbTab & "{")
        outfile.WriteLine(vbTab & vbTab & "return DataLayer.Universal.GetConnectionString();")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub
    ''' <summary>
    ''' Emits a public Copy that casts each column straight from the row into its member. Unlike
    ''' Fill, it performs no DBNull check, so a DBNull value makes the cast throw and that member
    ''' keeps its earlier value. Each column has its own try block, so one bad column skips only
    ''' itself. Copy changes neither m_IsUpdate nor m_IsDirty.
    ''' </summary>
    Public Sub DataWriteCopySub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteCopySub
        Dim lgfCollection As LGInterfaces.LGFieldCollection
        Dim lgf As LGInterfaces.LGField

        lgfCollection = GetFields(TableName)
        outfile.WriteLine("#region ""Copy SubRoutine""")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The Copy subroutine copies the values from")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// the DataRow passed into the member variables")

        outfile.WriteLine(vbTab & "public void Copy(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")

        For Each lgf In lgfCollection
            outfile.WriteLine(vbTab & vbTab & "try {")
            outfile.Write(vbTab & vbTab & vbTab & "this.m_" & lgf.FieldName)
            outfile.WriteLine(" = (" & GetCSType(lgf.FieldType) & ")dtrRow[""" & lgf.FieldName & """];")
            outfile.WriteLine(vbTab & vbTab & "} catch (Exception) {")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You might want to add code here to trap any")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// errors that might occur")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// Usually the only way an error would occur at this particular")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// spot is if a field was removed from the database and this file was not")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// updated by LayerGen MMX")
            outfile.WriteLine(vbTab & vbTab & "}")
            outfile.WriteLine("")
        Next

        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub
    ''' <summary>
    ''' Emits the protected Fill used by the DataRow constructor and by Get. A DBNull column is
    ''' skipped and its member keeps its previous value. A missing column or a failed cast throws
    ''' inside that column's own try block and affects only that member.
    ''' </summary>
    Public Sub DataWriteFillSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteFillSub
        Dim lgfCollection As LGInterfaces.LGFieldCollection
        Dim lgf As LGInterfaces.LGField
        Dim sPrimaryKey As String

        sPrimaryKey = GetPrimaryKey(TableName)
        lgfCollection = GetFields(TableName)

        outfile.WriteLine("#region ""Fill SubRoutine""")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// Fill Subroutine fills the member variables with a datarow passed to the sub")
        outfile.WriteLine(vbTab & "protected void Fill(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")

        For Each lgf In lgfCollection
            outfile.WriteLine(vbTab & vbTab & "try {")
            outfile.Write(vbTab & vbTab & vbTab & "if (((!object.ReferenceEquals(dtrRow[""" & lgf.FieldName & """], ")
            outfile.WriteLine(" DBNull.Value)))) {")
            outfile.Write(vbTab & vbTab & vbTab & vbTab & "this.m_" & lgf.FieldName)
            outfile.WriteLine(" = (" & GetCSType(lgf.FieldType) & ")dtrRow[""" & lgf.FieldName & """];")
            ' Only the primary-key column decides insert or update. A non-null key loaded from the
            ' row sets m_IsUpdate to true; for example, a row whose key is 7 becomes an update
            ' target.
            If sPrimaryKey = lgf.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = true;")
            End If

            outfile.WriteLine(vbTab & vbTab & vbTab & "}")
            outfile.WriteLine(vbTab & vbTab & "} catch (Exception) {")
            ' The primary key is the one column whose read failure clears m_IsUpdate. A row
            ' lacking the key column therefore saves as an insert.
            If sPrimaryKey = lgf.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = false;")
            End If
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You might want to add code here to trap any")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// errors that might occur")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// Usually the only way an error would occur at this particular")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// spot is if a field was removed from the database and this file was not")
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// updated by LayerGen MMX or you changed the data type for a field")
            outfile.WriteLine(vbTab & vbTab & "}")

        Next

        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub
    ''' <summary>
    ''' Skipped for tables without a primary key. The emitted Get is private, so only the
    ''' primary-key constructor reaches it. It fetches one record through the Select stored
    ''' procedure and passes its first row to Fill.
    ''' </summary>
    Public Sub DataWriteGetSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetSub
        If HasPrimaryKey(TableName) = False Then Exit Sub


        outfile.WriteLine("#region ""Get SubRoutine""")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab)
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The Get Subroutine retreives a single record based on the")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// primary key passed to it. It then fills the member variables")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// with the data retrieved")
        outfile.WriteLine(vbTab & "private void Get(" & GetCSType(GetPrimaryKeyType(TableName)) & " primID)")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This variable holds the name of the stored procedure that")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// is called to retrieve the record")
        ' The procedure name is resolved now and written into the generated code as a string
        ' literal. Renaming the procedure later requires regenerating this file.
        outfile.Write(vbTab & vbTab & "string storedProcedure = """ & GetStoredProcedureName(TableName, ProcedureTypes.Select))
        outfile.WriteLine(""";")
        outfile.WriteLine(vbTab & vbTab & "System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This dataset will hold the results of the stored procedure")
        outfile.WriteLine(vbTab & vbTab & "DataSet ds;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This holds our connection string to the database")
        ' Uses the instance cache, not the static lookup, so SetConnectString must have run before
        ' Get. The generated constructor does this before calling Get.
        outfile.WriteLine(vbTab & vbTab & "string ConnectionString = GetConnectString();")
        outfile.WriteLine(vbTab & vbTab & "System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
        outfile.WriteLine(vbTab & vbTab & "System.Data.OleDb.OleDbDataAdapter da;")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString;")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine(vbTab & vbTab & "cmd.Connection = conn;")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandText = storedProcedure;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This sets up the MSAccess stored procedure parameter")
        ' The parameter is named after the primary-key column. GetOLEDBType must return the name
        ' of an OleDbType enum member, because that name is written directly into the generated C#
        ' expression.
        outfile.Write(vbTab & vbTab & "cmd.Parameters.Add(""" & GetPrimaryKey(TableName))
        outfile.WriteLine(""", System.Data.OleDb.OleDbType." & GetOLEDBType(TableName, GetPrimaryKey(TableName)) & ");")
        outfile.WriteLine(vbTab & vbTab & "cmd.Parameters[""" & GetPrimaryKey(TableName) & """].Value = primID;")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "try {")
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Open();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da = new System.Data.OleDb.OleDbDataAdapter();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd;")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & vbTab & "ds = new DataSet();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds);")
        outfile.WriteLine("")
        ' Clearing the flag here, after the fetch succeeded and before Fill runs, leaves a
        ' non-null primary key in the returned row as the only thing that sets it back to true.
        outfile.WriteLine(vbTab & vbTab & vbTab & "m_IsUpdate = false;")
        outfile.WriteLine(vbTab & vbTab & vbTab & "if (ds.Tables.Count > 0) {")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "if (ds.Tables[0].Rows.Count > 0) {")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Fill(ds.Tables[0].Rows[0]);")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "}")
        outfile.WriteLine(vbTab & vbTab & vbTab & "}")
        outfile.WriteLine(vbTab & vbTab & " } catch (Exception ex) {")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You may want to add code here to handle any kind")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// error that could occur. If the stored procedures were NOT")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// modified, then only one of two things usually can throw an error here.")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// Possibility number one: The SQL Server is down or cannot be accessed for some reason")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & vbTab & "// or possibility number two: The stored procedure can not be found")
        ' Closes the connection before rethrowing, so a missing procedure or an unreachable
        ' database still releases it. The exception then propagates out of the constructor that
        ' called Get.
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Close();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "throw ex;")
        outfile.WriteLine(vbTab & vbTab & "}")
        outfile.WriteLine(vbTab & vbTab & "conn.Close();")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

#End Region


End Class
