' Emits C# source text for a generated data layer and business layer. Each method writes one
' fragment to a StreamWriter the caller supplies, such as a class header, constructors, a typed
' collection class, footers, a connection-string helper, an encryption helper or an interface. The
' braces and regions that one method opens are closed by another, so the caller has to call them
' in a balanced order. For example, BusinessWriteHeader opens a namespace, a region and a class,
' BusinessWriteFooter closes only the class and region, and BusinessWriteCollectionFooter closes a
' class, a region and the namespace. Shared fields steer the output: m_dotNetVersion picks partial
' classes, generic enumerators and configuration APIs, m_EncryptedConnectionString picks embedded
' ciphertext over plain text, and m_SuppressComments drops emitted explanatory comments. Table
' metadata comes from GetFields, IsView, GetForeignKeys, GetPrimaryKeyType and GetSQLType.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports LGInterfaces

Partial Public Class SQLServerPlugin
    Implements ILGSQLPlugin
    Implements ILGCSPlugin
    Implements ILGVBPlugin

#Region "Data Layer Routines"
#Region "Writing CS Routines"
    '''<summary>Writes the Custom query sub into the class</summary>
    Public Sub DataWriteCustomQuerySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.DataWriteCustomQuerySub
        'Custom queries
        If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20) And (Me.NewFileOnPartial) Then
            ' The partial class header is written only for .NET 2.0 or later with NewFileOnPartial
            ' set, so the custom query region starts its own part of the class. Otherwise the
            ' region lands inside whatever class the caller already has open.
            WritePartialClassHeaderCS(outfile, TableName)
        End If
        ' The whole sample is emitted as C# comment lines, so the generated class compiles
        ' unchanged. Only TableName is substituted, into the stored procedure name.
        outfile.WriteLine("#region ""Custom Query Methods""")
        outfile.WriteLine("	// TODO: Add your own customer queries here. To do this, simply")
        outfile.WriteLine("	// create a stored procedure in your database. Then use the")
        outfile.WriteLine("	// sample code below as a guide to calling your stored")
        outfile.WriteLine("	// procedure. Also, make sure you make the appropriate changes")
        outfile.WriteLine("	// in your Business Layer to call this function.")
        outfile.WriteLine("	//")
        outfile.WriteLine("	// public static DataTable GetByFirstName(string FirstName)")
        outfile.WriteLine("	// {")
        ' Doubled quotes in the VB literal become one quote in the output. For a table named
        ' Customer this line reads: // string storedProcedure = "spCustomerCustom";
        outfile.WriteLine("		// string storedProcedure = ""sp" & TableName & "Custom"";")
        outfile.WriteLine("		// System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand();")
        outfile.WriteLine("		// string ConnectionString = GetConnectionString();")
        outfile.WriteLine("		// System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection();")
        outfile.WriteLine("		//")
        outfile.WriteLine("		// conn.ConnectionString = ConnectionString;")
        outfile.WriteLine("		// cmd.CommandType = CommandType.StoredProcedure;")
        outfile.WriteLine("		// cmd.Connection = conn;")
        outfile.WriteLine("		// cmd.CommandText = storedProcedure;")
        outfile.WriteLine("		// cmd.Parameters.Add(""@fname"", SqlDbType.VarChar);")
        outfile.WriteLine("		// cmd.Parameters[""@fname""].Value = FirstName;")
        outfile.WriteLine("		//")
        outfile.WriteLine("		// try {")
        outfile.WriteLine("			// DataSet ds;")
        outfile.WriteLine("			// System.Data.SqlClient.SqlDataAdapter da;")
        outfile.WriteLine("			// DataTable Table = null;")
        outfile.WriteLine("			//")
        outfile.WriteLine("			// conn.Open();")
        outfile.WriteLine("			// da = new System.Data.SqlClient.SqlDataAdapter();")
        outfile.WriteLine("			// da.SelectCommand = cmd;")
        outfile.WriteLine("			//")
        outfile.WriteLine("			// ds = new DataSet();")
        outfile.WriteLine("			// da.Fill(ds);")
        outfile.WriteLine("			//")
        ' The emitted sample returns null when the procedure yields no table or no rows, because
        ' Table is only assigned when both counts are above zero.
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

    '''<summary> Writes the Data Layer Footer </summary>
    Public Sub DataWriteFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.DataWriteFooter
        ' Closes the data class, then the region, then the namespace, mirroring the order in which
        ' the data-layer header opened them.
        outfile.WriteLine("}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("}") 'end the namespace
    End Sub

    '''<summary> Universal FUnctions</summary>
    Public Sub DataCreateUniversalFile(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.DataCreateUniversalFile
        ' myEnc is only created in the encrypted branch below and is not used otherwise.
        Dim myEnc As Encryption64
        ' Writes a standalone DataLayer.Universal class whose static GetConnectionString is the
        ' single place generated code obtains its connection string.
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
        ' In the encrypted branch the connection string is encrypted now, at generation time, with
        ' the same key string the emitted Decrypt call passes. The generated source then holds
        ' only ciphertext and depends on the Encryption64 class written by CreateEncryptFile to
        ' decrypt it at run time.
        If (m_EncryptedConnectionString) Then
            myEnc = New Encryption64
            outfile.WriteLine("			Encryption64 enc = new Encryption64();")
            ' FixCSQuotes is applied to the ciphertext so the value fits inside a C# string
            ' literal.
            outfile.WriteLine("			return enc.Decrypt(""" & FixCSQuotes(myEnc.Encrypt(Me.GetConnectionString, "SecretKeyPlaceholder")) & """,""SecretKeyPlaceholder"");")
        Else
            ' The plain branch embeds the connection string directly as a C# literal, again passed
            ' through FixCSQuotes.
            outfile.WriteLine("			return """ & FixCSQuotes(Me.GetConnectionString) & """;")
        End If
        outfile.WriteLine("			// If this is an ASP.NET application, comment the line above and uncomment")
        outfile.WriteLine("			// the line below. The line below will pull the connection string from the web.config file")
        ' The commented-out alternative depends on the target version. For .NET 2.0 and later it
        ' reads ConfigurationManager.ConnectionStrings; for earlier versions it reads
        ' ConfigurationSettings.AppSettings. Both look up the "SQLServer" entry, and the encrypted
        ' variants wrap the lookup in enc.Decrypt.
        If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20) Then
            If (m_EncryptedConnectionString) Then
                outfile.WriteLine("			// return enc.Decrypt(System.Configuration.ConfigurationManager.ConnectionStrings[""SQLServer""].ConnectionString,""SecretKeyPlaceholder"";")
            Else
                outfile.WriteLine("			// return System.Configuration.ConfigurationManager.ConnectionStrings[""SQLServer""].ConnectionString;")
            End If
        Else
            If (m_EncryptedConnectionString) Then
                outfile.WriteLine("			// return enc.Decrypt(ConfigurationSettings.AppSettings[""SQLServer""],""SecretKeyPlaceholder"";")
            Else
                outfile.WriteLine("			// return ConfigurationSettings.AppSettings[""SQLServer""];")
            End If
        End If
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("}")
    End Sub
#End Region
#End Region
#Region "Business Layer Routines"
#Region "Writing CS Routines"
    '''<summary> Writes the Business Layer Header </summary>
    Public Sub BusinessWriteHeader(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteHeader
        ' Starts a business-layer file by writing the using lines, opening the BusinessLayer
        ' namespace, a region named after the table and the class declaration.
        outfile.WriteLine("using System;")
        outfile.WriteLine("using System.Data;")
        outfile.WriteLine("using System.Collections;")
        outfile.WriteLine("")
        outfile.WriteLine("namespace BusinessLayer")
        outfile.WriteLine("{")
        outfile.WriteLine("")
        outfile.WriteLine("#region """ & TableName & " Class""")
        outfile.WriteLine("[Serializable()]")
        ' The business class inherits the DataLayer class of the same safe name and implements
        ' IBusiness. For a table whose safe name is Customer the output is "public class Customer
        ' : DataLayer.Customer, BusinessLayer.IBusiness". The region label above uses the raw
        ' TableName instead.
        outfile.WriteLine("public class " & SafeCSName(TableName) & " : DataLayer." & SafeCSName(TableName) & ", BusinessLayer.IBusiness")
        outfile.WriteLine("{")
        outfile.WriteLine("")
    End Sub

    '''<summary> Writes the Business Layer Constructors for a table </summary>
    Public Sub BusinessWriteConstructors(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteConstructors
        ' Each emitted constructor only forwards to a base constructor with the same signature, so
        ' the DataLayer class has to provide matching ones.
        outfile.WriteLine("#region ""Constructors""")
        outfile.WriteLine("	public " & SafeCSName(TableName) & "() : base()")
        outfile.WriteLine("	{")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        ' Views get no primary-key constructor. For tables, the key parameter's type is the
        ' primary key's SQL type mapped to C# by GetCSType.
        If Not (IsView(TableName)) Then
            outfile.WriteLine("	public " & SafeCSName(TableName) & "(" & GetCSType(GetPrimaryKeyType(TableName)) & " pkPrimaryKey) : base(pkPrimaryKey)")
            outfile.WriteLine("	{")
            outfile.WriteLine("	}")
            outfile.WriteLine("")
        End If
        ' The DataRow constructor is the one the collection's Load method calls for each row.
        outfile.WriteLine("	public " & SafeCSName(TableName) & "(DataRow dtrRow) : base(dtrRow)")
        outfile.WriteLine("	{")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    '''<summary> Writes the Business Layer Implementation </summary>
    Public Sub BusinessWriteImplementation(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteImplementation
        outfile.WriteLine("#region ""Interface Implementation""")
        outfile.WriteLine("	public void Rollback()")
        outfile.WriteLine("	{")
        IsView(TableName)
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("	public void Validate()")
        outfile.WriteLine("	{")
        outfile.WriteLine("		// TODO: Write your own validation code")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    '''<summary> Writes the Business Layer Footer </summary>
    Public Sub BusinessWriteFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteFooter
        ' Closes the business class and its region but not the BusinessLayer namespace opened by
        ' BusinessWriteHeader.
        outfile.WriteLine("}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    '''<summary> Xrites the Collection Class for Business Layer </summary>
    Public Sub BusinessWriteCollectionClass(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteCollectionClass
        ' Builds the typed collection class for one table: sort enums, comparer classes, Sort
        ' methods, constructors, loading, Save, Rollback and one query method for each foreign
        ' key.
        Dim MyCol As DataTable
        Dim MyRow As DataRow
        Dim MyFldCol As LGInterfaces.LGFieldCollection
        Dim i As Integer
        Dim MyFld As LGInterfaces.LGField
        ' The field collection is fetched once and walked three times: for the enum, the comparers
        ' and the Sort branches. Each walk filters with IsFieldSortable, so enum members, comparer
        ' classes and Sort branches stay in step.
        MyFldCol = Me.GetFields(TableName)
        ' The collection name is the table name with "s" appended, passed through SafeCSName after
        ' appending, so Customer gives Customers.
        outfile.WriteLine("#region """ & TableName & "s Class""")
        outfile.WriteLine("[Serializable()]")
        ' .NET 4.0 and later also implement the generic IEnumerable for LINQ. .NET 2.0 to 3.x get
        ' a partial CollectionBase class. Earlier targets get a non-partial class, because partial
        ' classes are unavailable there.
        If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20) Then
            If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet40) Then
                outfile.WriteLine("public partial class " & SafeCSName(TableName & "s") & " : CollectionBase, System.Collections.Generic.IEnumerable<BusinessLayer." & TableName & ">")
            Else
                outfile.WriteLine("public partial class " & SafeCSName(TableName & "s") & " : CollectionBase")
            End If
        Else
            outfile.WriteLine("public class " & SafeCSName(TableName & "s") & " : CollectionBase")
        End If
        outfile.WriteLine("{")
        outfile.WriteLine("")
        ' The generic GetEnumerator is declared "new" to hide CollectionBase's non-generic one.
        ' Its iterator casts each item of List to the table type, so foreach and LINQ see typed
        ' elements.
        If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet40) Then
            'Add IEnumerable interface support
            outfile.WriteLine("#region ""LINQ implementation""")
            outfile.WriteLine("    public new System.Collections.Generic.IEnumerator<BusinessLayer." & TableName & "> GetEnumerator()")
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

        ' An index loop is used instead of For Each so the entry at the last index can be written
        ' without a trailing comma. With sortable fields A, B and C the lines are "Sort_A,",
        ' "Sort_B," and "Sort_C".
        For i = 0 To MyFldCol.Count - 1
            MyFld = MyFldCol.LGField(i)
            If IsFieldSortable(MyFld) Then
                If i = MyFldCol.Count - 1 Then
                    outfile.WriteLine("		Sort_" & MyFld.FieldName)
                Else
                    outfile.WriteLine("		Sort_" & MyFld.FieldName & ",")
                End If
            End If
        Next
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("	public enum SortType")
        outfile.WriteLine("	{")
        ' Explicit values 1 and 2 are given so that no member of SortType equals the default zero.
        outfile.WriteLine("		Ascending = 1,")
        outfile.WriteLine("		Descending = 2")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
        outfile.WriteLine("#region ""Sort Comparers""")
        ' Each sortable field gets an ascending comparer Comp_<Field> and a descending comparer
        ' Comp_<Field>_D. Both call CompareTo on the field's property.
        For Each MyFld In MyFldCol
            If (IsFieldSortable(MyFld)) Then
                outfile.WriteLine("      private class Comp_" & MyFld.FieldName & " : IComparer")
                outfile.WriteLine("      {")
                outfile.WriteLine("        public int Compare(object x, object y)")
                outfile.WriteLine("        {")
                outfile.WriteLine("            BusinessLayer." & TableName & " " & TableName & "1 = (BusinessLayer." & TableName & ")x;")
                outfile.WriteLine("            BusinessLayer." & TableName & " " & TableName & "2 = (BusinessLayer." & TableName & ")y;")
                outfile.WriteLine("")
                outfile.WriteLine("            try {")
                outfile.WriteLine("                return " & TableName & "1." & SafeCSName(MyFld.FieldName) & ".CompareTo(" & TableName & "2." & SafeCSName(MyFld.FieldName) & ");")
                ' An exception from CompareTo makes the two items compare equal, since the
                ' comparer returns 0 instead of throwing out of InnerList.Sort.
                outfile.WriteLine("            } catch (Exception) {")
                outfile.WriteLine("                return 0;")
                outfile.WriteLine("            }")
                outfile.WriteLine("        }")
                outfile.WriteLine("    }")
                outfile.WriteLine("")
                outfile.WriteLine("    private class Comp_" & MyFld.FieldName & "_D : IComparer")
                outfile.WriteLine("    {")
                outfile.WriteLine("")
                outfile.WriteLine("        public int Compare(object x, object y)")
                outfile.WriteLine("        {")
                outfile.WriteLine("            BusinessLayer." & TableName & " " & TableName & "1 = (BusinessLayer." & TableName & ")x;")
                outfile.WriteLine("            BusinessLayer." & TableName & " " & TableName & "2 = (BusinessLayer." & TableName & ")y;")
                ' j starts at 0, so the equal case and the catch path both fall through to "return
                ' j" and yield 0.
                outfile.WriteLine("            int j = 0;")
                outfile.WriteLine("")
                outfile.WriteLine("            try {")
                outfile.WriteLine("                j = " & TableName & "1." & SafeCSName(MyFld.FieldName) & ".CompareTo(" & TableName & "2." & SafeCSName(MyFld.FieldName) & ");")
                ' A positive result becomes -1 and a negative one 1. Only 0 is returned unchanged.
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
        outfile.WriteLine("#region ""Sort Functions""")
        ' The emitted Sort tests the enum value against one if-block per sortable field and sorts
        ' InnerList in place with that field's comparer. Any SortMethod other than Ascending uses
        ' the descending comparer.
        outfile.WriteLine("    public void Sort(SortFields SortField, SortType SortMethod)")
        outfile.WriteLine("    {")
        For Each MyFld In MyFldCol
            If (IsFieldSortable(MyFld)) Then
                outfile.WriteLine("        if (SortField == SortFields.Sort_" & MyFld.FieldName & ") {")
                outfile.WriteLine("            if (SortMethod == SortType.Ascending) {")
                outfile.WriteLine("                this.InnerList.Sort(new Comp_" & MyFld.FieldName & "());")
                outfile.WriteLine("            } else {")
                outfile.WriteLine("                this.InnerList.Sort(new Comp_" & MyFld.FieldName & "_D());")
                outfile.WriteLine("            }")
                outfile.WriteLine("        }")
                outfile.WriteLine("")
            End If
        Next
        outfile.WriteLine("    }")
        outfile.WriteLine("")
        ' The one-argument overload sorts ascending by delegating to the two-argument Sort.
        outfile.WriteLine("    public void Sort(SortFields SortField)")
        outfile.WriteLine("    {")
        outfile.WriteLine("        Sort(SortField, SortType.Ascending);")
        outfile.WriteLine("    }")
        outfile.WriteLine("")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
        outfile.WriteLine("	#region ""Constructors""")
        outfile.WriteLine("		public " & SafeCSName(TableName & "s") & "()")
        outfile.WriteLine("		{")
        outfile.WriteLine("			")
        outfile.WriteLine("		}")
        outfile.WriteLine("")
        ' The DataRowCollection constructor chains to the parameterless one first and then loads
        ' the rows.
        outfile.WriteLine("		public " & SafeCSName(TableName & "s") & "(DataRowCollection datarows) : this()")
        outfile.WriteLine("		{")
        outfile.WriteLine("			this.Load(datarows);")
        outfile.WriteLine("		}")
        outfile.WriteLine("	#endregion")
        outfile.WriteLine("")
        outfile.WriteLine("#region ""Member Functions""")
        ' The emitted Load wraps each DataRow in the table's DataRow constructor and appends it.
        ' It does not clear existing items, so calling GetAll and then a GetBy method leaves both
        ' result sets in the collection.
        outfile.WriteLine("	protected void Load(DataRowCollection dataRows)")
        outfile.WriteLine("	{")
        outfile.WriteLine("		foreach (DataRow dr in dataRows) {")
        outfile.WriteLine("			this.Add(new " & TableName & "(dr));")
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        ' The typed indexer and Add read and write InnerList directly, casting on read to the
        ' table type.
        outfile.WriteLine("	public " & TableName & " this[int index] {")
        outfile.WriteLine("		get { return (" & TableName & ")base.InnerList[index]; }")
        outfile.WriteLine("		set { base.InnerList[index] = value; }")
        outfile.WriteLine("	}")
        outfile.WriteLine("")
        outfile.WriteLine("	public int Add(" & TableName & " val)")
        outfile.WriteLine("	{")
        outfile.WriteLine("		return base.InnerList.Add(val);")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")

        ' Save is only emitted for tables, not views; it calls each item's Save in list order.
        ' Rollback below is emitted for both.
        If Not (IsView(TableName)) Then
            outfile.WriteLine("#region ""Save Function""")
            outfile.WriteLine("	public void Save()")
            outfile.WriteLine("	{")
            outfile.WriteLine("		foreach (" & TableName & " a in this.InnerList) {")
            outfile.WriteLine("			a.Save();")
            outfile.WriteLine("		}")
            outfile.WriteLine("	}")
            outfile.WriteLine("#endregion")
            outfile.WriteLine("")
        End If
        outfile.WriteLine("#region ""Rollback Sub""")
        outfile.WriteLine("	public void Rollback()")
        outfile.WriteLine("	{")
        outfile.WriteLine("		foreach (" & TableName & " a in this.InnerList) {")
        outfile.WriteLine("			a.Rollback();")
        outfile.WriteLine("		}")
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
        ' GetBySQLStatement hands the SQL text to the DataLayer class's static method of the same
        ' name. A null result leaves the collection unchanged.
        outfile.WriteLine("         public void GetBySQLStatement(string SQLText)")
        outfile.WriteLine("         {")
        outfile.WriteLine("             DataTable dt = DataLayer." & TableName & ".GetBySQLStatement(SQLText);")
        outfile.WriteLine("             if (dt != null) {")
        outfile.WriteLine("                 this.Load(dt.Rows);")
        outfile.WriteLine("             }")
        outfile.WriteLine("         }")
        outfile.WriteLine("")
        outfile.WriteLine("#region ""GetAll Subroutine""")
        ' m_SuppressComments only controls the explanatory comment lines; the emitted code is the
        ' same either way.
        If Not (m_SuppressComments) Then
            outfile.WriteLine("// Loads all records from the table into the collection")
        End If
        outfile.WriteLine("         public void GetAll()")
        outfile.WriteLine("         {")
        outfile.WriteLine("             DataTable dt = DataLayer." & TableName & ".GetAll();")
        outfile.WriteLine("             if (dt != null) {")
        outfile.WriteLine("                 this.Load(dt.Rows);")
        outfile.WriteLine("             }")
        outfile.WriteLine("         }")
        outfile.WriteLine("        ")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
        ' Each foreign-key row yields a GetBy<FKCOLUMN_NAME> method whose parameter is named after
        ' the column. The parameter's type is the referenced PKTABLE_NAME.PKCOLUMN_NAME column's
        ' SQL type mapped to C#. If column CustomerID references a key that GetCSType maps to int,
        ' the output is "public void GetByCustomerID(int CustomerID)".
        MyCol = GetForeignKeys(TableName)
        For i = 0 To MyCol.Rows.Count - 1
            MyRow = MyCol.Rows(i)
            If Not (m_SuppressComments) Then
                outfile.WriteLine("// Get all records which match the passed value of " + MyRow("FKCOLUMN_NAME"))
            End If
            outfile.WriteLine("        public void GetBy" + MyRow("FKCOLUMN_NAME") + "(" + GetCSType(GetSQLType(MyRow("PKTABLE_NAME"), MyRow("PKCOLUMN_NAME"))) + " " + MyRow("FKCOLUMN_NAME") + ")")
            outfile.WriteLine("        {")
            ' The generated method calls a static DataLayer method of the same GetBy name, so the
            ' data layer has to emit one for each foreign key too.
            outfile.WriteLine("            DataTable dt = DataLayer." & TableName & ".GetBy" + MyRow("FKCOLUMN_NAME") + "(" + MyRow("FKCOLUMN_NAME") + ");")
            outfile.WriteLine("            if (dt!= null) {")
            outfile.WriteLine("                this.Load(dt.Rows);")
            outfile.WriteLine("            }")
            outfile.WriteLine("        }")
            outfile.WriteLine("")
        Next
    End Sub

    '''<summary> Writes the Collection Header </summary>
    Public Sub BusinessWriteCollectionHeader(ByVal OutFile As StreamWriter, ByVal TableName As String, ByVal Serialize As Boolean) Implements ILGCSPlugin.BusinessWriteCollectionHeader
        ' Opens a collection file: using lines, the BusinessLayer namespace, a region and the
        ' class declaration with its opening brace. The Serialize flag only adds the Serializable
        ' attribute. The class is partial for .NET 2.0 and later and plain for earlier targets.
        If Not (m_SuppressComments) Then
            OutFile.WriteLine("// This file was automatically created by LayerGen MMX")
        End If
        OutFile.WriteLine("using System;")
        OutFile.WriteLine("using System.Data;")
        OutFile.WriteLine("using System.Collections;")
        OutFile.WriteLine("")
        OutFile.WriteLine("namespace BusinessLayer")
        OutFile.WriteLine("{")
        OutFile.WriteLine("")

        OutFile.WriteLine("#region """ & TableName & "s Class""")
        If Not (m_SuppressComments) Then
            OutFile.WriteLine("// Create the table and make it Serializable()")
        End If
        If (m_dotNetVersion >= LGInterfaces.DotNetVersions.dotNet20) Then
            If Serialize Then
                OutFile.WriteLine("[Serializable()]")
                OutFile.WriteLine("public partial class " & SafeCSName(TableName & "s"))
            Else
                OutFile.WriteLine("public partial class " & SafeCSName(TableName & "s"))
            End If
        Else
            If Serialize Then
                OutFile.WriteLine("[Serializable()]")
                OutFile.WriteLine("public class " & SafeCSName(TableName & "s"))
            Else
                OutFile.WriteLine("public class " & SafeCSName(TableName & "s"))
            End If
        End If
        OutFile.WriteLine("{")
        OutFile.WriteLine("")

    End Sub

    '''<summary> Writes the Collection Footer </summary>
    Public Sub BusinessWriteCollectionFooter(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteCollectionFooter
        ' Closes the collection class, its region and the BusinessLayer namespace. The indented
        ' brace closes the class opened by the collection header or collection class.
        outfile.WriteLine("	}")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("}")
    End Sub

    '''<summary> Implements custom routines </summary>
    Public Sub BusinessWriteCustomQuerySub(ByVal outfile As StreamWriter, ByVal TableName As String) Implements ILGCSPlugin.BusinessWriteCustomQuerySub
        ' The business-side sample is emitted entirely as comments. It calls
        ' DataLayer.<Table>.GetByFirstName, the data-layer method sketched by
        ' DataWriteCustomQuerySub, and feeds the rows to Load.
        outfile.WriteLine("#region ""Custom Query Methods""")
        outfile.WriteLine("        // TODO: Add your own custom Query Methods")
        outfile.WriteLine("        // I have provided an example to show you how easy")
        outfile.WriteLine("        // it is to add your own custom query. Don't forget")
        outfile.WriteLine("        // to add your query method to the Data layer too")
        outfile.WriteLine("        //")
        outfile.WriteLine("        // public void GetByFirstName(string FirstName)")
        outfile.WriteLine("        // {")
        outfile.WriteLine("        //     DataTable dt = DataLayer." + TableName + ".GetByFirstName(FirstName);")
        outfile.WriteLine("        //     if (!(dt == null)) {")
        outfile.WriteLine("        //         this.Load(dt.Rows);")
        outfile.WriteLine("        //     }")
        outfile.WriteLine("        // }")
        outfile.WriteLine("        //")
        outfile.WriteLine("#endregion")
        outfile.WriteLine("")
    End Sub

    '''<summary> Writes the Business Layer Interface </summary>
    Public Sub BusinessWriteInterfaceFile(ByVal outfile As StreamWriter) Implements ILGCSPlugin.BusinessWriteInterfaceFile
        ' Writes the IBusiness interface named in the class declaration from BusinessWriteHeader.
        ' The Rollback and Validate methods emitted by BusinessWriteImplementation satisfy it.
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

    '''<summary> Writes the Encryption File </summary>
    Public Sub CreateEncryptFile(ByVal OutputFile As StreamWriter) Implements ILGCSPlugin.CreateEncryptFile
        ' Writes the C# Encryption64 class that the code from DataCreateUniversalFile instantiates
        ' to decrypt the embedded connection string. Encrypt and Decrypt share one IV field and
        ' build a DES key from the UTF-8 bytes of the first eight characters of the key string.
        ' Encrypt returns Base64 text and Decrypt reverses it.
        OutputFile.WriteLine("using System;")
        OutputFile.WriteLine("using System.IO;")
        OutputFile.WriteLine("using System.Xml;")
        OutputFile.WriteLine("using System.Text;")
        OutputFile.WriteLine("using System.Security.Cryptography;")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("public class Encryption64")
        OutputFile.WriteLine("{")
        OutputFile.WriteLine("	private byte[] key = {};")
        OutputFile.WriteLine("	private byte[] IV = {18, 52, 86, 120, 144, 171, 205, 239};")
        OutputFile.WriteLine("")
        OutputFile.WriteLine("	public string Decrypt(string stringToDecrypt, string sEncryptionKey)")
        OutputFile.WriteLine("	{")
        OutputFile.WriteLine("		byte[] inputByteArray = new byte[stringToDecrypt.Length + 1]; ")
        OutputFile.WriteLine("		try {")
        ' Substring(0,8) runs inside the try block, so a key string shorter than eight characters
        ' ends in the catch, which returns the exception message.
        OutputFile.WriteLine("			key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0,8));")
        OutputFile.WriteLine("			DESCryptoServiceProvider des = new DESCryptoServiceProvider();")
        OutputFile.WriteLine("			inputByteArray = Convert.FromBase64String(stringToDecrypt);")
        OutputFile.WriteLine("			MemoryStream ms = new MemoryStream();")
        OutputFile.WriteLine("			CryptoStream cs = new CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write);")
        OutputFile.WriteLine("			cs.Write(inputByteArray, 0, inputByteArray.Length);")
        ' FlushFinalBlock writes the final padded block into the MemoryStream before ToArray reads
        ' it. Without it, the last block of plaintext would be missing.
        OutputFile.WriteLine("			cs.FlushFinalBlock();")
        OutputFile.WriteLine("			System.Text.Encoding encoding = System.Text.Encoding.UTF8;")
        OutputFile.WriteLine("			return encoding.GetString(ms.ToArray()); ")
        OutputFile.WriteLine("		}")
        ' On any failure Decrypt returns the exception's message as its result instead of
        ' throwing, so callers receive a string either way.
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
        OutputFile.WriteLine("			byte[] inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);")
        OutputFile.WriteLine("			MemoryStream ms = new MemoryStream();")
        OutputFile.WriteLine("			CryptoStream cs = new CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write);")
        OutputFile.WriteLine("			cs.Write(inputByteArray, 0, inputByteArray.Length);")
        ' As in Decrypt, FlushFinalBlock has to run before ms.ToArray so the padded last block is
        ' part of the ciphertext that gets Base64-encoded.
        OutputFile.WriteLine("			cs.FlushFinalBlock();")
        OutputFile.WriteLine("			return Convert.ToBase64String(ms.ToArray());")
        OutputFile.WriteLine("		}")
        ' Encrypt likewise returns the exception message instead of throwing when key handling or
        ' encryption fails.
        OutputFile.WriteLine("		catch (Exception e) { ")
        OutputFile.WriteLine("			return e.Message; ")
        OutputFile.WriteLine("		}")
        OutputFile.WriteLine("	}")
        OutputFile.WriteLine("}")
    End Sub
#End Region
#End Region

End Class
