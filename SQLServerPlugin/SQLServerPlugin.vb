' Emits the C# source of a data-layer class for one database table, writing each section through
' the StreamWriter the caller passes to every method. The host sets flags through the write-only
' properties before calling the writers, and each writer reads them at the moment it runs.
' SuppressComments drops the emitted // lines, and Encryption adds a key field and wraps string
' properties. DataWriteHeader opens the DataLayer namespace and the class and leaves both braces
' open, so the caller's later output must close them. The emitted sections depend on one another:
' constructors call SetConnectString, Get and Fill, and GetBySQLStatement calls
' GetConnectionString. Each of those is written by a different method here, so all of them must be
' written into the same class for it to compile.
Imports System.IO
Imports System.Windows.Forms

Partial Public Class SQLServerPlugin
    Inherits System.Object
    Implements LGInterfaces.ILGCSPlugin
    Implements LGInterfaces.ILGSQLPlugin
    Implements LGInterfaces.ILGVBPlugin

    ''' <summary>
    ''' Holds whatever control the host assigns through OptionsControl, and hands the same reference
    ''' back; nothing is created here.
    ''' </summary>
    Private m_OptionsControl As Control

    ''' <summary>
    ''' Both buttons are built with the plugin instance, before any options control is assigned, and
    ''' WithEvents lets Handles clauses attach to them.
    ''' </summary>
    Private WithEvents SQLAuthRB As New RadioButton
    Private WithEvents WindowsAuthRB As New RadioButton
    Private m_SQLAuthChecked As Boolean
    Private m_DatabaseName As String
    Private m_UserName As String
    Private m_Password As String
    Private m_ServerName As String

    ''' <summary>
    ''' When True, every writer skips the // lines it would add to the output; the code lines it
    ''' emits are the same either way.
    ''' </summary>
    Private m_SuppressComments As Boolean
    ''' <summary>
    ''' In this file this is only compared against dotNet20, to decide whether the class is
    ''' partial.
    ''' </summary>
    Private m_dotNetVersion As LGInterfaces.DotNetVersions

    ''' <summary>
    ''' Read separately by DataWriteInstanceVariables, which declares m_EncryptKey, and by
    ''' DataWriteProperties, which emits code that uses m_EncryptKey. The flag must therefore not
    ''' change between those two calls for one table.
    ''' </summary>
    Private m_Encryption As Boolean
    Private m_FalseErase As Boolean
    Private m_FalseEraseField As String
    Private m_EncryptedConnectionString As Boolean

    ''' <summary>
    ''' The host's panel for this plugin's options; AddGUIElements fills it.
    ''' </summary>
    Public Property OptionsControl() As Control Implements LGInterfaces.ILGSQLPlugin.OptionsControl
        Get
            Return m_OptionsControl
        End Get
        Set(ByVal value As Control)
            m_OptionsControl = value
        End Set
    End Property

    ''' <summary>
    ''' Always answers True. This holds even when DataWriteHeader emits a non-partial class because
    ''' the .NET version is below dotNet20.
    ''' </summary>
    ReadOnly Property NewFileOnPartial() As Boolean Implements LGInterfaces.ILGCSPlugin.NewFileOnPartial
        Get
            Return True
        End Get
    End Property

#Region "DataLayer Functions"

#Region "Properties"
    ''' <summary>
    ''' Setters only; the host pushes each option in and the writers read the backing field on every
    ''' call, so the last value set before a section is written is the one that shapes it.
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

    ''' <summary>
    ''' Only affects emitted comment lines, never the generated declarations or statements.
    ''' </summary>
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

#Region "Stored Procedures"
    ''' <summary>
    ''' Emits a static method that runs arbitrary SQL text and returns the first result table. The
    ''' emitted method gets its connection through the static GetConnectionString written by
    ''' DataWriteConnectStringRoutines, so that section must be in the same class.
    ''' </summary>
    Public Sub DataWriteGetBySQLStatement(ByVal OutFile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetBySQLStatement
        OutFile.WriteLine("#region ""GetBySQLStatement SubRoutine""")
        OutFile.WriteLine(vbTab & "public static DataTable GetBySQLStatement(string SQLText)")
        OutFile.WriteLine(vbTab & "{")
        OutFile.WriteLine(vbTab & vbTab & "System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
        OutFile.WriteLine(vbTab & vbTab & "string ConnectionString = GetConnectionString();")
        OutFile.WriteLine(vbTab & vbTab & "System.Data.SqlClient.SqlConnection Conn = new System.Data.SqlClient.SqlConnection();")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & "Conn.ConnectionString = ConnectionString;")
        ' Text command type: SQLText is sent as written, unlike the generated Get, which calls a
        ' stored procedure by name.
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.Text;")
        OutFile.WriteLine(vbTab & vbTab & "cmd.Connection = Conn;")
        OutFile.WriteLine(vbTab & vbTab & "cmd.CommandText = SQLText;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & "try {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "DataSet ds;")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "System.Data.SqlClient.SqlDataAdapter da;")
        ' Starting at null makes null the answer for both a statement with no result set and one
        ' whose first table has no rows.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "DataTable Table = null;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Open();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da = new System.Data.SqlClient.SqlDataAdapter();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd;")
        OutFile.WriteLine("")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "ds = new DataSet();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds);")
        OutFile.WriteLine("")
        ' Example: a SELECT that matches nothing fills ds with one table of zero rows, so the
        ' outer test passes, the inner one fails, and the method returns null rather than an empty
        ' DataTable.
        OutFile.WriteLine(vbTab & vbTab & vbTab & "if (ds.Tables.Count > 0) {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "if (ds.Tables[0].Rows.Count > 0) {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Table = ds.Tables[0];")
        OutFile.WriteLine(vbTab & vbTab & vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "return Table;")
        ' The emitted catch closes the connection before rethrowing, so a failing query does not
        ' leave it open.
        OutFile.WriteLine(vbTab & vbTab & "} catch (Exception ex) {")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & vbTab & vbTab & "throw ex;")
        OutFile.WriteLine(vbTab & vbTab & "}")
        OutFile.WriteLine(vbTab & vbTab & "Conn.Close();")
        OutFile.WriteLine(vbTab & "}")
        OutFile.WriteLine("#endregion")
        OutFile.WriteLine("")
    End Sub
#End Region

#Region "File Writing Routines"
    ''' <summary>
    ''' The class name passes through SafeCSName here, and DataWriteConstructors uses the same call
    ''' for the constructor names. Both must keep doing so, or the constructors will not match the
    ''' class.
    ''' </summary>
    Public Sub DataWriteHeader(ByVal OutFile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteHeader
        ' Writes the namespace stuff and the class declaration
        ' Write file info
        If Not m_SuppressComments Then
            OutFile.WriteLine("// This file was automatically created by LayerGen MMX")
            OutFile.WriteLine("")
        End If

        ' Declare namespaces to import
        If Not m_SuppressComments Then OutFile.WriteLine("// These lines will import the needed namespaces")
        ' System.Data is imported because the emitted code uses DataTable, DataRow, DataSet,
        ' SqlDbType and CommandType unqualified; the SqlClient types are always written fully
        ' qualified, so no using is needed for them.
        OutFile.WriteLine("using System;")
        OutFile.WriteLine("using System.Data;")
        OutFile.WriteLine("")

        ' Declare our datalayer namespace
        If Not m_SuppressComments Then OutFile.WriteLine("// Declare our datalayer namespace")
        ' Later sections refer to DataLayer.Universal and to BusinessLayer types, so the generated
        ' class sits beside Universal in this namespace.
        OutFile.WriteLine("namespace DataLayer")
        OutFile.WriteLine("{")
        OutFile.WriteLine("")

        ' Create class
        OutFile.WriteLine("#region """ & SafeCSName(TableName) & " Class""")
        If Not m_SuppressComments Then
            OutFile.WriteLine("// Create the class, based on our table and make it Serializable()")
            OutFile.WriteLine("// Making it Serializable means that we will be able to store an instance")
            OutFile.WriteLine("// of our class in a session variable or save and load it from disk")
        End If
        ' C# partial classes need .NET 2.0 or later, so any version value ordered at or above
        ' dotNet20 gets the partial modifier and anything lower gets a plain class.
        If m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20 Then
            OutFile.WriteLine("[Serializable()] public partial class " & SafeCSName(TableName))
        Else
            OutFile.WriteLine("[Serializable()] public class " & SafeCSName(TableName))
        End If
        ' Class brace opened here; the following writer methods add members inside it.
        OutFile.WriteLine("{")
        OutFile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Declares one protected member per column, then the dirty, connection and update flags, then
    ''' the optional key and one cached related object per foreign key. Each later section assigns
    ''' or reads members declared here.
    ''' </summary>
    Public Sub DataWriteInstanceVariables(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteInstanceVariables
        ' Writes the instance variables for our class
        Dim Fields As LGInterfaces.LGFieldCollection
        ' Variable to load all the fields into

        Dim foreignkeys As DataTable
        ' Will hold all our foreign keys for the table

        Dim dtrRow As DataRow
        ' Will hold the row used to get the 

        Fields = GetFields(TableName)
        ' load all the fields into our variable

        outfile.WriteLine("#region ""Instance Variables""")
        ' Members are written in the order the field collection yields them, which is also the
        ' order used by Properties, Copy and Fill.
        For Each lgfField As LGInterfaces.LGField In Fields
            ' Loop through and get the Varible Name and data type,
            ' then write the instance variable
            outfile.Write(vbTab & "protected " & GetCSType(lgfField.FieldType) & " ")
            ' The whole "m_" plus field name passes through SafeCSName. Properties, Copy and Fill
            ' write this.m_ plus the raw field name, so they refer to these members only when
            ' SafeCSName leaves that text as it is.
            outfile.WriteLine(SafeCSName("m_" & lgfField.FieldName) & ";")
        Next

        ' Add the IsDirty, ConnectString, and m_IsUpdate flag
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The IsDirty flag is set whenever a property is changed")
        ' Set to true by every generated property setter, including the foreign-key setters.
        outfile.WriteLine(vbTab & "protected bool m_IsDirty;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// The m_ConnectionString holds the connection string")
        ' Filled by SetConnectString, which every generated constructor calls, and read back by
        ' GetConnectString inside Get.
        outfile.WriteLine(vbTab & "protected string m_ConnectString;")

        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// The m_IsUpdate determines if, when we save a record ")
            outfile.WriteLine(vbTab & "// it is an insert or update")
        End If
        ' Constructors, Fill and Get all assign this flag; it records whether the loaded record
        ' came from the database.
        outfile.WriteLine(vbTab & "protected bool m_IsUpdate;")
        outfile.WriteLine("")

        ' Add the encryption key if encryption is turned
        ' on for the class
        If m_Encryption Then
            ' Only emitted under m_Encryption, the same flag that makes DataWriteProperties emit
            ' calls using m_EncryptKey, so the two stay in step as long as the flag is unchanged
            ' between the calls.
            outfile.WriteLine(vbTab & "// Change this next line to any key of your choosing")
            outfile.WriteLine(vbTab & "protected string m_EncryptKey = ""Ch@ngeMeF00b@r1234"";")
            outfile.WriteLine("")
        End If

        ' Okay, now we check to see if this table has any foreign keys
        ' if it does we will create the private instance variable to hold 
        ' a copy of the referenced class
        foreignkeys = GetForeignKeys(TableName)
        ' Get our datatable that contains our foreign keys

        If foreignkeys IsNot Nothing Then
            ' We got our foreign keys, so lets check to make sure there is atleast one row
            If foreignkeys.Rows.Count > 0 Then
                ' We've got some rows, so lets loop through them
                For Each dtrRow In foreignkeys.Rows
                    ' Runs once per foreign-key row; a Nothing table or one with zero rows emits
                    ' no related-object members at all.
                    If Not m_SuppressComments Then
                        outfile.WriteLine(vbTab & "// This variable will hold an instantiated instance of " _
                         & "our foreign key counterparts")
                    End If
                    ' Example: an FKCOLUMN_NAME of CustomerID with a PKTABLE_NAME of Customers
                    ' writes "protected BusinessLayer.Customers myCustomerID;". Neither name goes
                    ' through SafeCSName, and DataWriteProperties builds the same "my" name to
                    ' read this member.
                    outfile.WriteLine(vbTab & "protected BusinessLayer." & _
                     CStr(dtrRow("PKTABLE_NAME")) & " my" & CStr(dtrRow("FKCOLUMN_NAME")) & ";")
                Next
            End If
        End If
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes an empty constructor, a primary-key constructor and a DataRow constructor, the second
    ''' only when the table has a primary key. In each, SetConnectString runs before any load,
    ''' because the loads read m_ConnectString.
    ''' </summary>
    Public Sub DataWriteConstructors(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteConstructors
        ' Write our instance constructors
        outfile.WriteLine("#region ""Constructors""")

        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// This is the default empty constructor. Basically")
            outfile.WriteLine(vbTab & "// all it does is setup the connectionstring")
        End If

        ' Create Public New Class
        outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "()")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
            outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
        End If
        ' SetConnectString is written into the class by DataWriteConnectStringRoutines.
        outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
            outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
        End If
        ' A new, empty object starts as not loaded from the database.
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = false;")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        ' Create constructor thats called when table name is passed
        ' only if there is a primary key
        If HasPrimaryKey(TableName) Then
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & "// This is the default constructor called when passing a primary key.")
                outfile.WriteLine(vbTab & "// It basically does the same thing as the empty constructor, but it also")
                outfile.WriteLine(vbTab & "// loads the record passed and fills the instances variables")
            End If
            ' The parameter type uses the same GetCSType(GetPrimaryKeyType(...)) expression as the
            ' Get signature in DataWriteGetSub, so this.Get(pkPrimaryKey) binds. Both members are
            ' gated on HasPrimaryKey, so they are emitted together or not at all.
            outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "(" & GetCSType(GetPrimaryKeyType(TableName)) & _
             " pkPrimaryKey)")
            outfile.WriteLine(vbTab & "{")
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
                outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
            End If
            ' m_IsUpdate is set before Get runs. If Get finds no matching row, Get clears it.
            outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = true;")
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
                outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
            End If
            ' Must come before this.Get, since Get reads the connection through GetConnectString
            ' and would otherwise see an unset m_ConnectString.
            outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & "// Call the Get subroutine to load the record and fill the member variables")
            End If
            ' Get is private to the generated class, so this constructor is its entry point from
            ' outside.
            outfile.WriteLine(vbTab & vbTab & "this.Get(pkPrimaryKey);")
            outfile.WriteLine(vbTab & "}")
            outfile.WriteLine("")
        End If

        ' Create constructor if datarow is passed
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// This constructor is the default constructor called when")
            outfile.WriteLine(vbTab & "// a datarow is passed. It loads the member variables with the row data")
        End If
        outfile.WriteLine(vbTab & "public " & SafeCSName(TableName) & "(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// The m_IsUpdate flag holds weather we are doing an insert or an update")
            outfile.WriteLine(vbTab & vbTab & "// Since no primary key was passed, this is not an update. Its an insert.")
        End If
        ' This constructor sets the flag to true before Fill runs. Fill only changes it for the
        ' primary-key column, so a row whose key is DBNull leaves it true and a failed key cast
        ' sets it to false.
        outfile.WriteLine(vbTab & vbTab & "m_IsUpdate = true;")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// Call SetConnectionString() to set our connection string")
            outfile.WriteLine(vbTab & vbTab & "// for connecting to the database")
        End If
        ' Runs before Fill for the same ordering reason as in the key constructor.
        outfile.WriteLine(vbTab & vbTab & "SetConnectString();")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// Call the Fill subroutine to fill the member variables with the row passed")
        End If
        ' Fill is protected and emitted by DataWriteFillSub.
        outfile.WriteLine(vbTab & vbTab & "this.Fill(dtrRow);")
        outfile.WriteLine(vbTab & "}")

        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes one property per column, getter always and setter unless the column is computed, then
    ''' one lazy-loading property per foreign key. When encryption is on, string-typed columns are
    ''' decrypted on get and encrypted on set, so the member always holds the encrypted form.
    ''' </summary>
    Public Sub DataWriteProperties(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteProperties
        Dim Fields As LGInterfaces.LGFieldCollection
        ' Will hold our fields

        Dim foreignkeys As DataTable
        ' Will hold all our foreign keys for the table

        Dim dtrRow As DataRow
        ' Will hold the row used to get the 

        Fields = GetFields(TableName)
        ' load all the fields into our variable

        outfile.WriteLine("#region ""Properties""")
        ' Iterates the same field collection as the instance variables, so every property has a
        ' matching m_ member.
        For Each lgfField As LGInterfaces.LGField In Fields
            ' Loop through all fields
            If Not m_SuppressComments Then outfile.WriteLine(vbTab & "// This property sets the " & lgfField.FieldName & " Field")

            ' Write the field Description
            If Not m_SuppressComments And GetFieldDescription(TableName, lgfField.FieldName) <> "" Then
                ' The description is written only when it is non-empty and comments are on.
                outfile.WriteLine(vbTab & "// " & GetFieldDescription(TableName, lgfField.FieldName))
            End If

            ' if this is a computed field, the property gets no setter
            If IsComputedField(TableName, lgfField.FieldName) Then
                ' Both branches write the same declaration text; a computed column becomes
                ' read-only because the setter block further down is skipped for it.
                If Not m_SuppressComments Then
                    outfile.WriteLine(vbTab & "// This property is set to read-only because it is a computed field")
                End If
                outfile.Write(vbTab & "public " & GetCSType(lgfField.FieldType) & " " & SafeCSName(lgfField.FieldName))
            Else
                outfile.Write(vbTab & "public " & GetCSType(lgfField.FieldType) & " " & SafeCSName(lgfField.FieldName))
            End If

            outfile.WriteLine(" {")
            outfile.Write(vbTab & vbTab & "get { ")
            ' Only Char, VarChar, VarWChar and WChar columns are encrypted. Other types, such as
            ' numeric ones, return the member directly even when encryption is on.
            If m_Encryption And (lgfField.FieldType = OleDb.OleDbType.Char Or lgfField.FieldType = OleDb.OleDbType.VarChar Or _
             lgfField.FieldType = OleDb.OleDbType.VarWChar Or lgfField.FieldType = OleDb.OleDbType.WChar) Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "Encryption64 oES = new Encryption64();")
                ' Example: with encryption on, a VarChar column Name yields a getter that returns
                ' oES.Decrypt(this.m_Name, m_EncryptKey). Fill and Copy store database values into
                ' m_Name unchanged, so the column is expected to hold encrypted text.
                outfile.WriteLine(vbTab & vbTab & vbTab & "return oES.Decrypt(this.m_" & lgfField.FieldName & ", m_EncryptKey); }")
            Else
                outfile.WriteLine(vbTab & vbTab & vbTab & "return this.m_" & lgfField.FieldName & "; }")
            End If
            ' Same IsComputedField check as above; a computed column gets no set block.
            If IsComputedField(TableName, lgfField.FieldName) = False Then
                outfile.WriteLine(vbTab & vbTab & "set {")
                If Not m_SuppressComments Then
                    outfile.WriteLine(vbTab & vbTab & vbTab & "// The m_IsDirty flag is set because this row now needs to be saved")
                End If
                ' The flag is raised on every assignment, even if the new value equals the old
                ' one.
                outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_IsDirty = true;")
                If m_Encryption And (lgfField.FieldType = OleDb.OleDbType.Char Or lgfField.FieldType = OleDb.OleDbType.VarChar Or _
                    lgfField.FieldType = OleDb.OleDbType.VarWChar Or lgfField.FieldType = OleDb.OleDbType.WChar) Then
                    outfile.WriteLine(vbTab & vbTab & vbTab & "Encryption64 oES = new Encryption64();")
                    ' Mirrors the getter: the value is encrypted with m_EncryptKey before storing,
                    ' so a set followed by a get round-trips to the original text.
                    outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_" & lgfField.FieldName & " = oES.Encrypt(value, m_EncryptKey);")
                Else
                    outfile.WriteLine(vbTab & vbTab & vbTab & "this.m_" & lgfField.FieldName & " = value;")
                End If
                outfile.WriteLine(vbTab & vbTab & "}")
            End If

            outfile.WriteLine(vbTab & "}")
            outfile.WriteLine("")
        Next

        ' Same foreign-key table and row order as in DataWriteInstanceVariables, which declared
        ' the my-prefixed members used below.
        foreignkeys = GetForeignKeys(TableName)
        ' Get our datatable that contains our foreign keys

        If foreignkeys IsNot Nothing Then
            ' We got our foreign keys, so lets check to make sure there is atleast one row
            If foreignkeys.Rows.Count > 0 Then
                ' We've got some rows, so lets loop through them
                For Each dtrRow In foreignkeys.Rows
                    If Not m_SuppressComments Then
                        outfile.WriteLine(vbTab & "// This property provides access to the foreign key table")
                    End If
                    ' Example: FKCOLUMN_NAME CustomerID and PKTABLE_NAME Customers give a property
                    ' FCustomerID of type BusinessLayer.Customers.
                    outfile.Write(vbTab & "public BusinessLayer." & CStr(dtrRow("PKTABLE_NAME")) & " F" _
                     & CStr(dtrRow("FKCOLUMN_NAME")))
                    outfile.WriteLine(" {")
                    outfile.WriteLine(vbTab & vbTab & "get {")
                    If Not m_SuppressComments Then
                        outfile.WriteLine(vbTab & vbTab & vbTab & "// If there hasn't been an instance instantiated, then we will do that now")
                    End If
                    ' First read builds the related object from the current foreign-key member
                    ' value and caches it in the my member. Later reads return that cached object
                    ' until the setter replaces it.
                    outfile.WriteLine(vbTab & vbTab & vbTab & "if (((this.my" & _
                      CStr(dtrRow("FKCOLUMN_NAME")) & " == null))) {")
                    outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "this.my" & _
                      CStr(dtrRow("FKCOLUMN_NAME")) & " = new BusinessLayer." & _
                       CStr(dtrRow("PKTABLE_NAME")) & "(this.m_" & _
                       CStr(dtrRow("FKCOLUMN_NAME")) & ");")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "}")
                    outfile.WriteLine(vbTab & vbTab & vbTab & "return this.my" & _
                      CStr(dtrRow("FKCOLUMN_NAME")) & ";")
                    outfile.WriteLine(vbTab & vbTab & "}")
                    ' The setter replaces the cached object and takes its key into the foreign key
                    ' column, so the next Save writes the new relation.
                    outfile.WriteLine(vbTab & vbTab & "set { this.my" & _
                      CStr(dtrRow("FKCOLUMN_NAME")) & " = value; if (value != null) this.m_" & CStr(dtrRow("FKCOLUMN_NAME")) & " = value." & SafeCSName(CStr(dtrRow("PKCOLUMN_NAME"))) & "; this.m_IsDirty = true; }")
                    ' Closes the foreign-key property after its get and set blocks.
                    outfile.WriteLine(vbTab & "}")
                    outfile.WriteLine("")
                Next
            End If
        End If
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes three members: an instance setter, an instance getter and a static getter. The static
    ''' one exists for GetBySQLStatement, which has no instance. SetConnectString and the static
    ''' getter both delegate to DataLayer.Universal.GetConnectionString.
    ''' </summary>
    Public Sub DataWriteConnectStringRoutines(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteConnectStringRoutines
        ' Write our connection string routines
        outfile.WriteLine("#region ""Connection Routines""")

        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// This sub sets our member m_connectString to the value of the connection string,")
            outfile.WriteLine(vbTab & "// As pulled from our Universal file")
        End If

        ' Create SetConnectString
        outfile.WriteLine(vbTab & "protected void SetConnectString()")
        outfile.WriteLine(vbTab & "{")
        ' The value is fetched once, in the constructor, and cached on the instance.
        outfile.WriteLine(vbTab & vbTab & "m_ConnectString = DataLayer.Universal.GetConnectionString();")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        ' Create GetConnectString Function
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// This function returns the value of our m_ConnectString variable")
        End If
        outfile.WriteLine(vbTab & "protected string GetConnectString()")
        outfile.WriteLine(vbTab & "{")
        ' Returns the cached value, so it is only meaningful after SetConnectString has run.
        outfile.WriteLine(vbTab & vbTab & "return m_ConnectString;")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("")

        ' Create GetConnectionString Static Function
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// This function returns our Universal Connect string. It is a shared function")
            outfile.WriteLine(vbTab & "// meaning you can call it without instantiating an instance of this class")
        End If
        ' Static, so the emitted static GetBySQLStatement can call it without an instance.
        outfile.WriteLine(vbTab & "protected static string GetConnectionString()")
        outfile.WriteLine(vbTab & "{")
        outfile.WriteLine(vbTab & vbTab & "return DataLayer.Universal.GetConnectionString();")
        outfile.WriteLine(vbTab & "}")

        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes a public Copy that casts each column of a DataRow into its member, with one try block
    ''' per column. A failing column leaves its member unchanged and the loop goes on to the next.
    ''' Copy does not touch m_IsDirty or m_IsUpdate.
    ''' </summary>
    Public Sub DataWriteCopySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteCopySub
        Dim Fields As LGInterfaces.LGFieldCollection
        ' Will hold our fields

        Fields = GetFields(TableName)
        ' load all the fields into our variable

        outfile.WriteLine("#region ""Copy SubRoutine""")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// The Copy subroutine copies the values from")
            outfile.WriteLine(vbTab & "// the DataRow passed into the member variables")
        End If
        outfile.WriteLine(vbTab & "public void Copy(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")

        For Each lgfField As LGInterfaces.LGField In Fields
            ' Loop through all fields and copy each value from the row
            outfile.WriteLine(vbTab & vbTab & "try {")
            outfile.Write(vbTab & vbTab & vbTab & "this.m_" & lgfField.FieldName)
            ' The cast uses the same GetCSType type as the member declaration. Copy has no DBNull
            ' test, so a null column makes the cast throw, and the catch below absorbs it.
            outfile.WriteLine(" = (" & GetCSType(lgfField.FieldType) & ")dtrRow[""" & lgfField.FieldName & """];")
            ' Nothing in the emitted catch except optional comments; the exception is dropped.
            outfile.WriteLine(vbTab & vbTab & "} catch (Exception) {")
            ' Write comments
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You might want to add code here to trap any")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// errors that might occur")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// Usually the only way an error would occur at this particular")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// spot is if a field was removed from the database and this file was not")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// updated by LayerGen MMX")
            End If

            outfile.WriteLine(vbTab & vbTab & "}")
            outfile.WriteLine("")
        Next
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes a protected Fill, like Copy but skipping DBNull columns. It also uses the primary-key
    ''' column to decide m_IsUpdate.
    ''' </summary>
    Public Sub DataWriteFillSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteFillSub
        Dim PrimaryKey As String
        Dim Fields As LGInterfaces.LGFieldCollection
        ' Will hold our fields

        PrimaryKey = GetPrimaryKey(TableName)
        ' Fields and PrimaryKey are read once and reused for every column written below.
        Fields = GetFields(TableName)
        ' load all the fields into our variable

        outfile.WriteLine("#region ""Fill SubRoutine""")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// Fill Subroutine fills the member variables with a datarow passed to the sub")
        End If
        outfile.WriteLine(vbTab & "protected void Fill(DataRow dtrRow)")
        outfile.WriteLine(vbTab & "{")

        For Each lgfField As LGInterfaces.LGField In Fields
            ' Loop through all fields and fill each member variable from the row
            outfile.WriteLine(vbTab & vbTab & "try {")
            ' DBNull.Value is a single shared instance, so a reference comparison is enough to
            ' detect a database null.
            outfile.Write(vbTab & vbTab & vbTab & "if (((!object.ReferenceEquals(dtrRow[""" & _
              lgfField.FieldName & """], ")
            outfile.WriteLine(" DBNull.Value)))) {")
            outfile.Write(vbTab & vbTab & vbTab & vbTab & "this.m_" & lgfField.FieldName)
            outfile.WriteLine(" = (" & GetCSType(lgfField.FieldType) & ")dtrRow[""" & lgfField.FieldName & """];")
            ' Example: with primary key ID, a row with ID 5 sets m_ID and raises m_IsUpdate. A row
            ' whose ID is DBNull skips both, leaving the flag as the caller set it.
            If PrimaryKey = lgfField.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = true;")
            End If
            outfile.WriteLine(vbTab & vbTab & vbTab & "}")
            outfile.WriteLine(vbTab & vbTab & "} catch (Exception) {")
            ' Only the key column's catch clears m_IsUpdate, so a failed cast on any other column
            ' leaves the flag alone.
            If PrimaryKey = lgfField.FieldName Then
                outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "m_IsUpdate = false;")
            End If
            ' Write comments
            If Not m_SuppressComments Then
                outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You might want to add code here to trap any")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// errors that might occur")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// Usually the only way an error would occur at this particular")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// spot is if a field was removed from the database and this file was not")
                outfile.WriteLine(vbTab & vbTab & vbTab & "// updated by LayerGen MMX or you changed the data type for a field")
            End If
            outfile.WriteLine(vbTab & vbTab & "}")
        Next

        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes nothing for a table without a primary key, matching the key constructor, which is
    ''' also skipped then.
    ''' </summary>
    Public Sub DataWriteGetSub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteGetSub
        If Not HasPrimaryKey(TableName) Then Return

        outfile.WriteLine("#region ""Get SubRoutine""")
        ' Writes a line holding only a tab before the comment block.
        If Not m_SuppressComments Then outfile.WriteLine(vbTab)
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & "// The Get Subroutine retreives a single record based on the")
            outfile.WriteLine(vbTab & "// primary key passed to it. It then fills the member variables")
            outfile.WriteLine(vbTab & "// with the data retrieved")
        End If

        'Write the declaration
        outfile.WriteLine(vbTab & "private void Get(" & GetCSType(GetPrimaryKeyType(TableName)) & " primID)")
        outfile.WriteLine(vbTab & "{")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & "// This variable holds the name of the stored procedure that")
            outfile.WriteLine(vbTab & vbTab & "// is called to retrieve the record")
        End If

        'Determine what the stored procedure name should be
        outfile.Write(vbTab & vbTab & "string storedProcedure = """ & GetStoredProcedureName(TableName, SQLServerPlugin.ProcedureTypes.Select))
        outfile.WriteLine(""";")

        outfile.WriteLine(vbTab & vbTab & "System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This dataset will hold the results of the stored procedure")
        outfile.WriteLine(vbTab & vbTab & "DataSet ds;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This holds our connection string to the database")
        ' Reads the instance value, so SetConnectString must already have run; both constructors
        ' that reach Get call it first.
        outfile.WriteLine(vbTab & vbTab & "string ConnectionString = GetConnectString();")
        outfile.WriteLine(vbTab & vbTab & "System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
        outfile.WriteLine(vbTab & vbTab & "System.Data.SqlClient.SqlDataAdapter da;")
        outfile.WriteLine("")

        outfile.WriteLine(vbTab & vbTab & "conn.ConnectionString = ConnectionString;")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine(vbTab & vbTab & "cmd.Connection = conn;")
        outfile.WriteLine(vbTab & vbTab & "cmd.CommandText = storedProcedure;")
        If Not m_SuppressComments Then outfile.WriteLine(vbTab & vbTab & "// This sets up the SQL stored procedure parameter")
        ' GetPrimaryKey is called three times here; each call must return the same name for the
        ' parameter to be added and then filled. Example: key CustomerID gives parameter
        ' @CustomerID with a SqlDbType taken from GetSQLType.
        outfile.Write(vbTab & vbTab & "cmd.Parameters.Add(""@" & GetPrimaryKey(TableName))
        outfile.WriteLine(""", SqlDbType." & GetSQLType(TableName, GetPrimaryKey(TableName)) & ");")
        outfile.WriteLine(vbTab & vbTab & "cmd.Parameters[""@" & GetPrimaryKey(TableName) & """].Value = primID;")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & "try {")
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Open();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da = new System.Data.SqlClient.SqlDataAdapter();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.SelectCommand = cmd;")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & vbTab & vbTab & "ds = new DataSet();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "da.Fill(ds);")
        outfile.WriteLine("")
        ' Cleared before filling, so if no row comes back the object stays marked as not loaded;
        ' Fill raises it again when the key column arrives.
        outfile.WriteLine(vbTab & vbTab & vbTab & "m_IsUpdate = false;")
        ' A result with no tables, or no rows, leaves every member as it was.
        outfile.WriteLine(vbTab & vbTab & vbTab & "if (ds.Tables.Count > 0) {")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "if (ds.Tables[0].Rows.Count > 0) {")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "Fill(ds.Tables[0].Rows[0]);")
        outfile.WriteLine(vbTab & vbTab & vbTab & vbTab & "}")
        outfile.WriteLine(vbTab & vbTab & vbTab & "}")
        ' The emitted catch closes the connection, then rethrows the exception to the caller.
        outfile.WriteLine(vbTab & vbTab & " } catch (Exception ex) {")
        If Not m_SuppressComments Then
            outfile.WriteLine(vbTab & vbTab & vbTab & "// TODO: You may want to add code here to handle any kind")
            outfile.WriteLine(vbTab & vbTab & vbTab & "// error that could occur. If the stored procedures were NOT")
            outfile.WriteLine(vbTab & vbTab & vbTab & "// modified, then only one of two things usually can throw an error here.")
            outfile.WriteLine(vbTab & vbTab & vbTab & "// Possibility number one: The SQL Server is down or cannot be accessed for some reason")
            outfile.WriteLine(vbTab & vbTab & vbTab & "// or possibility number two: The stored procedure can not be found")
        End If
        outfile.WriteLine(vbTab & vbTab & vbTab & "conn.Close();")
        outfile.WriteLine(vbTab & vbTab & vbTab & "throw ex;")
        outfile.WriteLine(vbTab & vbTab & "}")
        outfile.WriteLine(vbTab & vbTab & "conn.Close();")
        outfile.WriteLine(vbTab & "}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

#End Region

#End Region

End Class
