Imports System
Imports System.Data
Imports System.IO
Imports System.Environment
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Security.Cryptography
Imports LGInterfaces
Imports EnhancedGlassButton

Imports VB = Microsoft.VisualBasic

Partial Public Class MSAccessPlugin
    Implements ILGCSPlugin
    Implements ILGSQLPlugin
    Implements ILGVBPlugin

    ''' <summary>
    ''' Writes a sample stored-procedure query into the data-layer class. Every line of the sample
    ''' is emitted as a C# comment, so none of it compiles until the user uncomments and edits it.
    ''' </summary>
    Public Sub DataWriteCustomQuerySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteCustomQuerySub

        ' A partial class header for the table is written first only with .NET 2.0 or later and
        ' NewFileOnPartial set. Otherwise nothing precedes the region, so the stream must already
        ' be inside the class body when this runs.
        If m_dotNetVersion >= DotNetVersions.dotNet20 And NewFileOnPartial Then
            WritePartialClassHeaderCS(outfile, TableName)
        End If

        outfile.WriteLine("#region ""Custom Query Methods""")
        outfile.WriteLine("	// TODO: Add your own customer queries here. To do this, simply")
        outfile.WriteLine("	// create a stored procedure in your database. Then use the")
        outfile.WriteLine("	// sample code below as a guide to calling your stored")
        outfile.WriteLine("	// procedure. Also, make sure you make the appropriate changes")
        outfile.WriteLine("	// in your Business Layer to call this function.")
        outfile.WriteLine("	//")
        outfile.WriteLine("	// public static DataTable GetByFirstName(string FirstName)")
        outfile.WriteLine("	// {")
        ' Doubled quotes in the VB literal put one quote in the output. The procedure name is
        ' built from the table, so TableName "Customer" gives the sample line "string
        ' storedProcedure = "spCustomerCustom";".
        outfile.WriteLine("		// string storedProcedure = ""sp" & TableName & "Custom"";")
        outfile.WriteLine("		// System.Data.OleDb.OleDbCommand cmd = new System.Data.OleDb.OleDbCommand();")
        outfile.WriteLine("		// string ConnectionString = GetConnectionString();")
        outfile.WriteLine("		// System.Data.OleDb.OleDbConnection conn = new System.Data.OleDb.OleDbConnection();")
        outfile.WriteLine("		//")
        outfile.WriteLine("		// conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("		// cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("		// cmd.Connection = conn;")
        outfile.WriteLine("		// cmd.CommandText = storedProcedure;")
        outfile.WriteLine("		// cmd.Parameters.Add(""fname"", System.Data.OleDb.OleDbType.VarChar);")
        outfile.WriteLine("		// cmd.Parameters[""fname""].Value = FirstName;")
        outfile.WriteLine("		//")
        outfile.WriteLine("		// try {")
        outfile.WriteLine("			// DataSet ds;")
        outfile.WriteLine("			// System.Data.OleDb.OleDbDataAdapter da;")
        outfile.WriteLine("			// DataTable Table = null;")
        outfile.WriteLine("			//")
        outfile.WriteLine("			// conn.Open();")
        outfile.WriteLine("			// da = new System.Data.OleDb.OleDbDataAdapter();")
        outfile.WriteLine("			// da.SelectCommand = cmd;")
        outfile.WriteLine("			//")
        outfile.WriteLine("			// ds = new DataSet();")
        outfile.WriteLine("			// da.Fill(ds);")
        outfile.WriteLine("			//")
        outfile.WriteLine("			// if (ds.Tables.Count > 0) {")
        outfile.WriteLine("				// if (ds.Tables[0].Rows.Count > 0) {")
        outfile.WriteLine("					// Table = ds.Tables[0];")
        outfile.WriteLine("				// }")
        outfile.WriteLine("			// }")
        outfile.WriteLine("			// conn.Close();")
        outfile.WriteLine("			// return Table;")
        outfile.WriteLine("		// } catch (Exception ex) {")
        outfile.WriteLine("			// throw ex;")
        outfile.WriteLine("		// }")
        outfile.WriteLine("		// conn.Close();")
        outfile.WriteLine("	// }")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Closes the class body, then a region, then the namespace. Whatever wrote the start of the
    ''' data file must have opened them in the opposite order: namespace, then #region, then class.
    ''' </summary>
    Public Sub DataWriteFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataWriteFooter

        outfile.WriteLine("}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("}")

    End Sub

    ''' <summary>
    ''' Writes DataLayer.Universal, whose static GetConnectionString returns the connection string
    ''' as it stands at generation time. The string goes into the output either as a plain literal
    ''' or, when m_EncryptedConnectionString is set, as encrypted text that the emitted class
    ''' decrypts at run time.
    ''' </summary>
    Public Sub DataCreateUniversalFile(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.DataCreateUniversalFile

        outfile.WriteLine("namespace DataLayer")
        outfile.WriteLine("{")
        outfile.WriteLine("	public class Universal")
        outfile.WriteLine("	{")
        outfile.WriteLine("		public static string GetConnectionString()")
        outfile.WriteLine("		{")
        outfile.WriteLine("			// TODO: Need to decide on some kind of connection string method")
        outfile.WriteLine("			// It may not be the best idea to have your connection string exposed right here unencrypted")
        outfile.WriteLine("			// If this is going to be an ASP.NET application, your connection string should")
        outfile.WriteLine("			// be in your web config file")

        ' The string is encrypted here, while writing. The same key literal is passed to Encrypt
        ' and written into the emitted Decrypt call, so both sides use one key. The emitted code
        ' declares its own enc, because the local here exists only in this process.
        If m_EncryptedConnectionString Then
            Dim enc As New Encryption64()
            outfile.WriteLine("			Encryption64 enc = new Encryption64();")
            outfile.WriteLine("			return enc.Decrypt(""" & FixCSQuotes(enc.Encrypt(GetConnectionString, "YOUR_ENCRYPTION_KEY")) & """,""YOUR_ENCRYPTION_KEY"");")
        Else
            ' The plain string goes through FixCSQuotes because it is placed between C# quotes in
            ' the output.
            outfile.WriteLine("			return """ & FixCSQuotes(GetConnectionString()) & """;")
        End If

        outfile.WriteLine("			// If this is an ASP.NET application, comment the line above and uncomment")
        outfile.WriteLine("			// the line below. The line below will pull the connection string from the web.config file")

        ' The web.config alternative is always emitted commented out. .NET 2.0 and later read the
        ' ConnectionStrings section through ConfigurationManager, and earlier versions use
        ' ConfigurationSettings.AppSettings. Both expect an entry named "MSAccessServer", and the
        ' encrypted forms rely on the enc variable emitted just above.
        If m_dotNetVersion >= DotNetVersions.dotNet20 Then
            If m_EncryptedConnectionString Then
                outfile.WriteLine("			// return enc.Decrypt(System.Configuration.ConfigurationManager.ConnectionStrings[""MSAccessServer""].ConnectionString,""YOUR_ENCRYPTION_KEY"");")
            Else
                outfile.WriteLine("			// return System.Configuration.ConfigurationManager.ConnectionStrings[""MSAccessServer""].ConnectionString;")
            End If
        Else
            If m_EncryptedConnectionString = True Then
                outfile.WriteLine("			// return enc.Decrypt(ConfigurationSettings.AppSettings[""MSAccessServer""],""YOUR_ENCRYPTION_KEY"");")
            Else
                outfile.WriteLine("			// return ConfigurationSettings.AppSettings[""MSAccessServer""];")
            End If
        End If

        ' Closes the method, class and namespace opened at the start of this method, so the
        ' universal file is complete on its own.
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("}")

    End Sub

    ''' <summary>
    ''' Opens the business file with its usings, namespace BusinessLayer, a region and the class.
    ''' Nothing is closed here: BusinessWriteFooter closes the class and region.
    ''' </summary>
    Public Sub BusinessWriteHeader(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteHeader

        outfile.WriteLine("using System;")
        outfile.WriteLine("using System.Data;")
        outfile.WriteLine("using System.Collections;")
        outfile.WriteLine("")
        outfile.WriteLine("namespace BusinessLayer")
        outfile.WriteLine("{")
        outfile.WriteLine("")
        outfile.WriteLine("#region ""{0} Class""", TableName)
        outfile.WriteLine("[Serializable()]")
        ' The business class inherits the data-layer class of the same name and implements
        ' IBusiness. For TableName "Customer" this writes "public class Customer :
        ' DataLayer.Customer, BusinessLayer.IBusiness", so DataLayer.Customer and the interface
        ' from BusinessWriteInterfaceFile must both exist in the output.
        outfile.WriteLine("public class {0} : {1}.{2}, BusinessLayer.IBusiness", SafeVBName(TableName), "DataLayer", SafeCSName(TableName))
        outfile.WriteLine("{")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Each emitted constructor only forwards its argument to the data-layer base, so the business
    ''' class adds no state of its own.
    ''' </summary>
    Public Sub BusinessWriteConstructors(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteConstructors

        outfile.WriteLine("#region ""Constructors""")
        outfile.WriteLine("	public " & SafeCSName(TableName) & "() : base()")
        outfile.WriteLine("	{")
        outfile.WriteLine("	}")
        outfile.WriteLine("")

        ' Views get no primary-key constructor. For tables, the parameter type is the table's
        ' primary-key type mapped to a C# type by GetCSType.
        If Not IsView(TableName) Then
            outfile.WriteLine("	public " & SafeCSName(TableName) & "(" & GetCSType(GetPrimaryKeyType(TableName)) & " pkPrimaryKey) : base(pkPrimaryKey)")
            outfile.WriteLine("	{")
            outfile.WriteLine("	}")
            outfile.WriteLine("")
        End If

        outfile.WriteLine("	public " & SafeCSName(TableName) & "(DataRow dtrRow) : base(dtrRow)")
        outfile.WriteLine("	{")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    Public Sub BusinessWriteImplementation(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteImplementation

        outfile.WriteLine("#region ""Interface Implementation""")
        outfile.WriteLine("	public void Rollback()")
        outfile.WriteLine("	{")
        If Not IsView(TableName) And IsIdentityField(TableName, GetPrimaryKey(TableName)) Then
        End If
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("	public void Validate()")
        outfile.WriteLine("	{")
        outfile.WriteLine("		// TODO: Write your own validation code")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Closes only the class and its region, not the namespace opened by BusinessWriteHeader. The
    ''' namespace's closing brace has to come from a later writer, such as
    ''' BusinessWriteCollectionFooter, whose last line is a bare closing brace.
    ''' </summary>
    Public Sub BusinessWriteFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteFooter

        outfile.WriteLine("}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Writes the typed collection over CollectionBase: a sort enum, comparers, Sort, Load, an
    ''' indexer, Add, Save for tables, Rollback, GetAll, GetBySQLStatement and one GetBy method per
    ''' foreign key. IsFieldSortable filters fields the same way in the enum, the comparers and
    ''' Sort, so their names line up. The class brace is left open for
    ''' BusinessWriteCollectionFooter.
    ''' </summary>
    Public Sub BusinessWriteCollectionClass(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteCollectionClass

        Dim fields As LGFieldCollection = GetFields(TableName)
        Dim rowForeignKey As DataRow
        Dim dtbForeignKeys As DataTable
        Dim i As Integer
        Dim icnt As Integer

        ' The collection name is the table name plus "s", passed through SafeCSName as a whole, so
        ' "Customer" gives "Customers".
        outfile.WriteLine("#region ""{0}s Class""", TableName)
        outfile.WriteLine("[Serializable()]")
        ' .NET 4.0 and later also implement IEnumerable of the business type so LINQ can query the
        ' collection. From 2.0 the class is partial, and before 2.0 it is a plain class, since C#
        ' partial classes start with 2.0.
        If m_dotNetVersion >= DotNetVersions.dotNet20 Then
            If m_dotNetVersion >= DotNetVersions.dotNet40 Then
                outfile.WriteLine("public partial class " & SafeCSName(TableName & "s") & " : CollectionBase, System.Collections.Generic.IEnumerable<BusinessLayer." & TableName & ">")
            Else
                outfile.WriteLine("public partial class " & SafeCSName(TableName & "s") & " : CollectionBase")
            End If
        Else
            outfile.WriteLine("public class " & SafeCSName(TableName & "s") & " : CollectionBase")
        End If
        outfile.WriteLine("{")
        outfile.WriteLine("")

        If m_dotNetVersion >= DotNetVersions.dotNet40 Then
            outfile.WriteLine("#region ""LINQ implementation""")
            ' CollectionBase already has a non-generic GetEnumerator, so "new" hides it, and this
            ' method also satisfies the generic interface. The foreach casts each item in List to
            ' the table type, so an item of another type throws during enumeration.
            outfile.WriteLine("    public new System.Collections.Generic.IEnumerator<" & "BusinessLayer." & TableName & "> GetEnumerator()")
            outfile.WriteLine("    {")
            outfile.WriteLine("        foreach (BusinessLayer." & TableName & " " & TableName & "Obj in this.List)")
            outfile.WriteLine("        {")
            outfile.WriteLine("            yield return " & TableName & "Obj;")
            outfile.WriteLine("        }")
            outfile.WriteLine("    }")
            outfile.WriteLine("#endregion")
            outfile.WriteLine("")
        End If

        outfile.WriteLine("#region ""Enumerated Sort Fields""")
        outfile.WriteLine("	public enum SortFields")
        outfile.WriteLine("	{")

        ' One member "Sort_" plus the field name is written per sortable field. The comma is
        ' dropped only when the last field of the table is sortable. If the last field is not
        ' sortable, the final written member keeps its comma, which C# enum syntax accepts.
        For i = 0 To fields.Count - 1
            If IsFieldSortable(fields.LGField(i)) Then
                If i = fields.Count - 1 Then
                    outfile.WriteLine(vbTab & vbTab & SafeCSName("Sort_" & fields.LGField(i).FieldName))
                Else
                    outfile.WriteLine(vbTab & vbTab & SafeCSName("Sort_" & fields.LGField(i).FieldName) & ",")
                End If
            End If
        Next
        outfile.WriteLine("	}")
        outfile.WriteLine("")

        ' The explicit values are 1 and 2. The emitted Sort treats anything other than Ascending
        ' as descending.
        outfile.WriteLine("	public enum SortType")
        outfile.WriteLine("	{")
        outfile.WriteLine("		Ascending = 1,")
        outfile.WriteLine("		Descending = 2")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        outfile.WriteLine("#region ""Sort Comparers""")
        ' Each sortable field gets two IComparer classes, "Comp_" plus the field for ascending
        ' order and the same name with "_D" for descending. Both cast x and y to the table type
        ' and call CompareTo on the property. Any exception, such as a failed cast or a null
        ' property value, makes the pair compare as equal.
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                outfile.WriteLine("      private class {0} : IComparer", SafeCSName("Comp_" & field.FieldName))
                outfile.WriteLine("      {")
                outfile.WriteLine("        public int Compare(object x, object y)")
                outfile.WriteLine("        {")
                outfile.WriteLine("            BusinessLayer.{0} {0}1 = (BusinessLayer.{0})x;", TableName)
                outfile.WriteLine("            BusinessLayer.{0} {0}2 = (BusinessLayer.{0})y;", TableName)
                outfile.WriteLine("")
                outfile.WriteLine("            try {")
                ' {0} names the two locals after the table, and {2} is the property name after
                ' SafeCSName. Table "Customer" with field "Name" gives "return
                ' Customer1.Name.CompareTo(Customer2.Name);", and a field named "class" gives
                ' "Customer1.@class".
                outfile.WriteLine("                return {0}1.{2}.CompareTo({0}2.{2});", _
                                  TableName, field.FieldName, SafeCSName(field.FieldName))
                outfile.WriteLine("            } catch (Exception) {")
                outfile.WriteLine("                return 0;")
                outfile.WriteLine("            }")
                outfile.WriteLine("        }")
                outfile.WriteLine("    }")
                outfile.WriteLine("")
                outfile.WriteLine("    private class {0} : IComparer", SafeCSName("Comp_" & field.FieldName & "_D"))
                outfile.WriteLine("    {")
                outfile.WriteLine("")
                outfile.WriteLine("        public int Compare(object x, object y)")
                outfile.WriteLine("        {")
                outfile.WriteLine("            BusinessLayer.{0} {0}1 = (BusinessLayer.{0})x;", TableName)
                outfile.WriteLine("            BusinessLayer.{0} {0}2 = (BusinessLayer.{0})y;", TableName)
                outfile.WriteLine("            int j = 0;")
                outfile.WriteLine("")
                outfile.WriteLine("            try {")
                outfile.WriteLine("                j = {0}1.{2}.CompareTo({0}2.{2});", _
                                  TableName, field.FieldName, SafeCSName(field.FieldName))
                ' The descending comparer maps the ascending result to exactly minus or plus one
                ' instead of negating it: j of 5 returns -1, j of -3 returns 1, and 0 falls
                ' through to return 0. This holds for any CompareTo result, including
                ' int.MinValue, whose negation overflows.
                outfile.WriteLine("                if (j>0) return -1;")
                outfile.WriteLine("                if (j<0) return 1;")
                outfile.WriteLine("            } catch (Exception) {")
                outfile.WriteLine("                j = 0;")
                outfile.WriteLine("            }")
                outfile.WriteLine("            return j;")
                outfile.WriteLine("        }")
                outfile.WriteLine("    }")
                outfile.WriteLine("")
            End If
        Next
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' Sort is a chain of ifs, one per sortable field, each sorting InnerList in place with a
        ' new comparer. A SortFields value that matches no branch leaves the order unchanged.
        outfile.WriteLine("#region ""Sort Functions""")
        outfile.WriteLine("    public void Sort(SortFields SortField, SortType SortMethod)")
        outfile.WriteLine("    {")
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                ' The raw field name is used here, while the enum and comparer classes were named
                ' through SafeCSName. No C# keyword starts with "Sort_" or "Comp_", so SafeCSName
                ' returns those names unchanged and the references match.
                outfile.WriteLine("        if (SortField == SortFields.Sort_{0}) {{", field.FieldName)
                outfile.WriteLine("            if (SortMethod == SortType.Ascending) {")
                outfile.WriteLine("                this.InnerList.Sort(new Comp_{0}());", field.FieldName)
                outfile.WriteLine("            } else {")
                outfile.WriteLine("                this.InnerList.Sort(new Comp_{0}_D());", field.FieldName)
                outfile.WriteLine("            }")
                outfile.WriteLine("        }")
                outfile.WriteLine("")
            End If
        Next

        outfile.WriteLine("    }")
        outfile.WriteLine("")

        ' The one-argument overload is ascending by default.
        outfile.WriteLine("    public void Sort(SortFields SortField)")
        outfile.WriteLine("    {")
        outfile.WriteLine("        Sort(SortField, SortType.Ascending);")
        outfile.WriteLine("    }")
        outfile.WriteLine("")

        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' The DataRowCollection constructor chains to the empty one before loading, so any setup
        ' added to the empty constructor runs first.
        outfile.WriteLine("	#region ""Constructors""")
        outfile.WriteLine("		public " & SafeCSName(TableName & "s") & "()")
        outfile.WriteLine("		{")
        outfile.WriteLine("			")
        outfile.WriteLine("		}")
        outfile.WriteLine("")
        outfile.WriteLine("		public " & SafeCSName(TableName & "s") & "(DataRowCollection datarows) : this()")
        outfile.WriteLine("		{")
        outfile.WriteLine("			this.Load(datarows);")
        outfile.WriteLine("		}")
        outfile.WriteLine("	#endregion")
        outfile.WriteLine("")

        outfile.WriteLine("#region ""Member Functions""")
        ' Load appends one business object per row, built through the DataRow constructor written
        ' by BusinessWriteConstructors. It never clears the list, so calling it again on a filled
        ' collection adds to what is there.
        outfile.WriteLine("	protected void Load(DataRowCollection dataRows)")
        outfile.WriteLine("	{")
        outfile.WriteLine("		foreach (DataRow dr in dataRows) {")
        outfile.WriteLine("			this.Add(new {0}(dr));", TableName)
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("")

        ' The indexer reads and writes InnerList directly. With CollectionBase, InnerList skips
        ' the OnSet and OnValidate hooks that List would call, and the getter's cast throws for an
        ' item of another type.
        outfile.WriteLine("	public {0} this[int index] {{", TableName)
        outfile.WriteLine("		get {{ return ({0})base.InnerList[index]; }}", TableName)
        outfile.WriteLine("		set { base.InnerList[index] = value; }")
        outfile.WriteLine("	}")
        outfile.WriteLine("")

        ' Add returns the index that the underlying ArrayList gives the new item.
        outfile.WriteLine("	public int Add({0} val)", TableName)
        outfile.WriteLine("	{")
        outfile.WriteLine("		return base.InnerList.Add(val);")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' Save is emitted only for tables and calls each item's Save in list order. An exception
        ' stops the loop, leaving the remaining items unsaved.
        If Not IsView(TableName) Then
            outfile.WriteLine("#region ""Save Function""")
            outfile.WriteLine("	public void Save()")
            outfile.WriteLine("	{")
            outfile.WriteLine("		foreach ({0} a in this.InnerList) {{", TableName)
            outfile.WriteLine("			a.Save();")
            outfile.WriteLine("		}")
            outfile.WriteLine("	}")
            outfile.WriteLine("#endregion")
            outfile.WriteLine("")
        End If

        ' Rollback is emitted for views too, since every item implements IBusiness and so has
        ' Rollback.
        outfile.WriteLine("#region ""Rollback Sub""")
        outfile.WriteLine("	public void Rollback()")
        outfile.WriteLine("	{")
        outfile.WriteLine("		foreach ({0} a in this.InnerList) {{", TableName)
        outfile.WriteLine("			a.Rollback();")
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' A null table from the data layer leaves the collection as it was. Otherwise the rows are
        ' appended through Load.
        outfile.WriteLine("#region ""GetAll Subroutine""")
        If Not m_SuppressComments Then
            outfile.WriteLine("// Loads all records from the table into the collection")
        End If

        outfile.WriteLine("         public void GetAll()")
        outfile.WriteLine("         {")
        outfile.WriteLine("             DataTable dt = DataLayer.{0}.GetAll();", TableName)
        outfile.WriteLine("             if (dt != null) {")
        outfile.WriteLine("                 this.Load(dt.Rows);")
        outfile.WriteLine("             }")
        outfile.WriteLine("         }")
        outfile.WriteLine("        ")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' Hands SQLText to the data-layer method of the same name and loads the result in the same
        ' way as GetAll.
        outfile.WriteLine("         public void GetBySQLStatement(string SQLText)")
        outfile.WriteLine("         {")
        outfile.WriteLine("             DataTable dt = DataLayer.{0}.GetBySQLStatement(SQLText);", TableName)
        outfile.WriteLine("             if (dt != null) {")
        outfile.WriteLine("                 this.Load(dt.Rows);")
        outfile.WriteLine("             }")
        outfile.WriteLine("         }")
        outfile.WriteLine("        ")
        outfile.WriteLine("")

        ' Each row from GetForeignKeys yields a GetBy method named after the foreign-key column.
        ' Its parameter type is that of the referenced primary-key column, looked up with
        ' GetSQLType and mapped with GetCSType. For example, column "CustomerID" referencing
        ' Customers gives GetByCustomerID taking the C# type of the referenced key. A table with
        ' no foreign keys gets none of these methods.
        dtbForeignKeys = GetForeignKeys(TableName)
        icnt = 0

        If Not dtbForeignKeys.Rows.Count = 0 Then
            For Each rowForeignKey In dtbForeignKeys.Rows
                If Not m_SuppressComments Then
                    outfile.WriteLine("// Get all records which match the passed value of " & rowForeignKey("FKCOLUMN_NAME"))
                End If
                ' The column name is used as it stands for the method suffix, the parameter name
                ' and the data-layer call. Each GetBy method therefore relies on a matching
                ' DataLayer method of the same name.
                outfile.WriteLine("        public void GetBy" & rowForeignKey("FKCOLUMN_NAME") & "(" & GetCSType(GetSQLType(rowForeignKey("PKTABLE_NAME"), rowForeignKey("PKCOLUMN_NAME"))) & " " & rowForeignKey("FKCOLUMN_NAME") & ")")
                outfile.WriteLine("        {")
                outfile.WriteLine("            DataTable dt = DataLayer." & TableName & ".GetBy" & rowForeignKey("FKCOLUMN_NAME") & "(" & rowForeignKey("FKCOLUMN_NAME") & ");")
                outfile.WriteLine("            if (dt!= null) {")
                outfile.WriteLine("                this.Load(dt.Rows);")
                outfile.WriteLine("            }")
                outfile.WriteLine("        }")
                outfile.WriteLine("")
                icnt += 1
            Next
        End If

    End Sub
    ''' <summary>
    ''' Opens the namespace and the collection class on its own, for a file without
    ''' BusinessWriteHeader. Serialize adds only the [Serializable()] attribute, because both of its
    ''' branches write the same class line, and .NET 2.0 or later makes the class partial.
    ''' </summary>
    Public Sub BusinessWriteCollectionHeader(ByVal OutFile As StreamWriter, ByVal TableName As String, ByVal Serialize As Boolean) Implements LGInterfaces.ILGCSPlugin.BusinessWriteCollectionHeader

        If Not m_SuppressComments Then
            OutFile.WriteLine("// This file was automatically created by LayerGen MMX")
        End If

        OutFile.WriteLine("using System;")
        OutFile.WriteLine("using System.Data;")
        OutFile.WriteLine("using System.Collections;")
        OutFile.WriteLine("")
        OutFile.WriteLine("namespace BusinessLayer")
        OutFile.WriteLine("{")
        OutFile.WriteLine("")
        OutFile.WriteLine("#region ""{0}s Class""", TableName)
        If Not m_SuppressComments Then
            OutFile.WriteLine("// Create the table and make it Serializable()")
        End If

        If m_dotNetVersion >= DotNetVersions.dotNet20 Then
            If Serialize Then
                OutFile.WriteLine("[Serializable()]")
                OutFile.WriteLine("public partial class " + SafeCSName(TableName + "s"))
            Else
                OutFile.WriteLine("public partial class " + SafeCSName(TableName + "s"))
            End If
        Else
            If Serialize Then
                OutFile.WriteLine("[Serializable()]")
                OutFile.WriteLine("public class " + SafeCSName(TableName + "s"))
            Else
                OutFile.WriteLine("public class " + SafeCSName(TableName + "s"))
            End If
        End If
        OutFile.WriteLine("{")
        OutFile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Closes the class, its region and the namespace, so it pairs with either
    ''' BusinessWriteCollectionClass after a business header or BusinessWriteCollectionHeader.
    ''' </summary>
    Public Sub BusinessWriteCollectionFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteCollectionFooter

        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("}")

    End Sub

    ''' <summary>
    ''' A commented-out sample like the data-layer one. It calls DataLayer's GetByFirstName for the
    ''' table, so using it needs a matching method added to the data class as well.
    ''' </summary>
    Public Sub BusinessWriteCustomQuerySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements LGInterfaces.ILGCSPlugin.BusinessWriteCustomQuerySub

        outfile.WriteLine("#region ""Custom Query Methods""")
        outfile.WriteLine("        // TODO: Add your own custom Query Methods")
        outfile.WriteLine("        // I have provided an example to show you how easy")
        outfile.WriteLine("        // it is to add your own custom query. Don't forget")
        outfile.WriteLine("        // to add your query method to the Data layer too")
        outfile.WriteLine("        //")
        outfile.WriteLine("        // public void GetByFirstName(string FirstName)")
        outfile.WriteLine("        // {")
        outfile.WriteLine("        //     DataTable dt = DataLayer." & TableName & ".GetByFirstName(FirstName);")
        outfile.WriteLine("        //     if (!(dt == null)) {")
        outfile.WriteLine("        //         this.Load(dt.Rows);")
        outfile.WriteLine("        //     }")
        outfile.WriteLine("        // }")
        outfile.WriteLine("        //")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Declares the IBusiness interface that every emitted business class implements. Its two
    ''' members must match what BusinessWriteImplementation writes, or the business classes stop
    ''' compiling.
    ''' </summary>
    Public Sub BusinessWriteInterfaceFile(ByVal outfile As StreamWriter) Implements LGInterfaces.ILGCSPlugin.BusinessWriteInterfaceFile

        outfile.WriteLine("namespace BusinessLayer")
        outfile.WriteLine("{")
        outfile.WriteLine("")
        outfile.WriteLine("	public interface IBusiness")
        outfile.WriteLine("	{")
        outfile.WriteLine("		void Validate();")
        outfile.WriteLine("		void Rollback();")
        outfile.WriteLine("	}")
        outfile.WriteLine("}")

    End Sub

    ''' <summary>
    ''' Emits Encryption64, a DES helper that turns text into Base64 and back. Both methods catch
    ''' any exception and return its message in place of a result, so the return value alone does
    ''' not show whether the call failed. A key shorter than eight characters makes Substring throw,
    ''' and that message is what gets returned.
    ''' </summary>
    Public Sub CreateEncryptFile(ByVal OutputFile As StreamWriter) Implements LGInterfaces.ILGCSPlugin.CreateEncryptFile

        OutputFile.WriteLine("using System;")
        OutputFile.WriteLine("using System.IO;")
        OutputFile.WriteLine("using System.Xml;")
        OutputFile.WriteLine("using System.Text;")
        OutputFile.WriteLine("using System.Security.Cryptography;")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("public class Encryption64")
        OutputFile.WriteLine("{")
        OutputFile.WriteLine("	private byte[] key = {};")
        ' The IV is one fixed field shared by Encrypt and Decrypt, so text encrypted with a key
        ' decrypts with the same key.
        OutputFile.WriteLine("	private byte[] IV = {18, 52, 86, 120, 144, 171, 205, 239};")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("	public string Decrypt(string stringToDecrypt, string sEncryptionKey)")
        OutputFile.WriteLine("	{")
        OutputFile.WriteLine("		byte[] inputByteArray = new byte[stringToDecrypt.Length + 1]; ")
        OutputFile.WriteLine("		try {")
        ' Only the first eight characters of the key are used. For ASCII text that is eight bytes,
        ' the key size DES takes, while characters outside ASCII produce more bytes.
        OutputFile.WriteLine("			key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0,8));")
        OutputFile.WriteLine("			DESCryptoServiceProvider des = new DESCryptoServiceProvider();")
        ' Decrypt reverses Encrypt step by step: it decodes the Base64, decrypts through the
        ' CryptoStream into memory, lets FlushFinalBlock remove the padding, then decodes the
        ' bytes as UTF-8.
        OutputFile.WriteLine("			inputByteArray = Convert.FromBase64String(stringToDecrypt);")
        OutputFile.WriteLine("			MemoryStream ms = new MemoryStream();")
        OutputFile.WriteLine("			CryptoStream cs = new CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write);")
        OutputFile.WriteLine("			cs.Write(inputByteArray, 0, inputByteArray.Length);")
        OutputFile.WriteLine("			cs.FlushFinalBlock();")
        OutputFile.WriteLine("			System.Text.Encoding encoding = System.Text.Encoding.UTF8;")
        OutputFile.WriteLine("			return encoding.GetString(ms.ToArray()); ")
        OutputFile.WriteLine("		}")
        OutputFile.WriteLine("		catch (Exception e) {")
        OutputFile.WriteLine("			return e.Message;")
        OutputFile.WriteLine("		}")
        OutputFile.WriteLine("	}")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("	public string Encrypt(string stringToEncrypt, string sEncryptionKey)")
        OutputFile.WriteLine("	{")
        OutputFile.WriteLine("		try {")
        OutputFile.WriteLine("			key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0,8));")
        OutputFile.WriteLine("			DESCryptoServiceProvider des = new DESCryptoServiceProvider();")
        ' The text is UTF-8 encoded and encrypted. FlushFinalBlock writes the last padded block,
        ' which would otherwise be missing from the stream. The bytes come back as Base64, plain
        ' characters that fit inside a string literal.
        OutputFile.WriteLine("			byte[] inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);")
        OutputFile.WriteLine("			MemoryStream ms = new MemoryStream();")
        OutputFile.WriteLine("			CryptoStream cs = new CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write);")
        OutputFile.WriteLine("			cs.Write(inputByteArray, 0, inputByteArray.Length);")
        OutputFile.WriteLine("			cs.FlushFinalBlock();")
        OutputFile.WriteLine("			return Convert.ToBase64String(ms.ToArray());")
        OutputFile.WriteLine("		}")
        OutputFile.WriteLine("		catch (Exception e) { ")
        OutputFile.WriteLine("			return e.Message; ")
        OutputFile.WriteLine("		}")
        OutputFile.WriteLine("	}")
        OutputFile.WriteLine("}")

    End Sub

End Class
