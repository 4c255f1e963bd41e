Imports System
Imports System.Data.Odbc
Imports System.Data
Imports LGInterfaces
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


Partial Public Class MSAccessPlugin : Implements ILGCSPlugin : Implements ILGSQLPlugin : Implements ILGVBPlugin


    ''' <summary>
    ''' GetStoredProcedureName tests Delete, Insert, Select and GetAll by name. Update, and any
    ''' other value, falls through to its final Update branch.
    ''' </summary>
    Private Enum ProcedureTypes
        Insert = 1
        Delete = 2
        Update = 3
        [Select] = 4
        GetAll = 5
    End Enum


    ''' <summary>
    ''' Writes End Class before #End Region, in that order, to close the class and then its region.
    ''' The business namespace is not closed here.
    ''' </summary>
    Public Sub BusinessWriteFooterVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteFooter
        outfile.WriteLine("End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub


    ''' <summary>
    ''' GetFields runs the schema queries once for this table. The same list feeds the sort enum,
    ''' the comparers and the Sort branches, so all three are built from the same fields.
    ''' </summary>
    Public Sub BusinessWriteCollectionClassVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCollectionClass
        Dim fields As LGFieldCollection = GetFields(TableName)
        ' The region label uses the raw table name plus "s". The class name below runs TableName +
        ' "s" through SafeVBName, so the two can differ.
        outfile.WriteLine("#Region """ + TableName + "s Class""")
        ' The version enum is compared as an integer. At 2 or above the class is written Partial.
        ' At 4 or above it also implements the generic IEnumerable of the business type.
        If CInt(m_dotNetVersion) >= 2 Then
            If CInt(m_dotNetVersion) >= 4 Then
                outfile.WriteLine("<Serializable()> Partial Public Class " + SafeVBName(TableName + "s") + " : Inherits CollectionBase")
                outfile.WriteLine("    Implements System.Collections.Generic.IEnumerable(Of BusinessLayer." + TableName + ")")
            Else
                outfile.WriteLine("<Serializable()> Partial Public Class " + SafeVBName(TableName + "s") + " : Inherits CollectionBase")
            End If
        Else
            outfile.WriteLine("<Serializable()> Public Class " + SafeVBName(TableName + "s") + " : Inherits CollectionBase")
        End If
        outfile.WriteLine("")
        If CInt(m_dotNetVersion) >= 4 Then
            outfile.WriteLine("#Region ""LINQ Implementation""")
            ' Shadows hides the untyped GetEnumerator that CollectionBase provides. The generated
            ' class then hands out a typed enumerator built by casting each InnerList item to the
            ' business type.
            outfile.WriteLine("    Public Shadows Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of BusinessLayer." + TableName + ") Implements IEnumerable(Of BusinessLayer." + TableName + ").GetEnumerator")
            outfile.WriteLine("        Return InnerList.Cast(Of BusinessLayer." + TableName + ")().GetEnumerator()")
            outfile.WriteLine("    End Function")
            outfile.WriteLine("#End Region")
        End If

        outfile.WriteLine("#Region ""Enumerated Sort Fields""")
        outfile.WriteLine(vbTab & "Public Enum SortFields")
        ' Only fields that IsFieldSortable accepts become members. The members are written without
        ' values, so they count up from 0 in field order.
        For Each field As LGField In fields
            ' This filter must stay identical in all three loops. Every enum member needs a
            ' matching comparer class and a branch in Sort.
            If IsFieldSortable(field) Then
                outfile.WriteLine(vbTab & vbTab & SafeVBName("Sort_" + field.FieldName))
            End If
        Next
        outfile.WriteLine(vbTab & "End Enum")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Enum SortType")
        outfile.WriteLine(vbTab & vbTab & "Ascending = 1")
        outfile.WriteLine(vbTab & vbTab & "Descending = 2")
        outfile.WriteLine(vbTab & "End Enum")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Sort Comparers""")
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                ' The ascending comparer name uses the raw field name. The descending name goes
                ' through SafeVBName. Both must match the names written into the Sort branches
                ' later in this method.
                outfile.WriteLine("    Private Class Comp_" + field.FieldName)
                outfile.WriteLine("        Implements IComparer")
                outfile.WriteLine("")
                outfile.WriteLine("        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare")
                outfile.WriteLine("            Dim " + TableName + "1 As BusinessLayer." + TableName + " = CType(x, BusinessLayer." + TableName + ")")
                outfile.WriteLine("            Dim " + TableName + "2 As BusinessLayer." + TableName + " = CType(y, BusinessLayer." + TableName + ")")
                outfile.WriteLine("")
                outfile.WriteLine("            Try")
                ' Any exception from CompareTo, such as from a property that is Nothing, makes the
                ' comparer return 0. The two items then count as equal.
                outfile.WriteLine("                Return " + TableName + "1." + SafeVBName(field.FieldName) + ".CompareTo(" + TableName + "2." + SafeVBName(field.FieldName) + ")")
                outfile.WriteLine("            Catch ex As Exception")
                outfile.WriteLine("                Return 0")
                outfile.WriteLine("            End Try")
                outfile.WriteLine("        End Function")
                outfile.WriteLine("    End Class")
                outfile.WriteLine("")
                outfile.WriteLine("    Private Class " + SafeVBName("Comp_" + field.FieldName + "_D"))
                outfile.WriteLine("        Implements IComparer")
                outfile.WriteLine("")
                outfile.WriteLine("        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare")
                outfile.WriteLine("            Dim " + TableName + "1 As BusinessLayer." + TableName + " = CType(x, BusinessLayer." + TableName + ")")
                outfile.WriteLine("            Dim " + TableName + "2 As BusinessLayer." + TableName + " = CType(y, BusinessLayer." + TableName + ")")
                outfile.WriteLine("            Dim j As Integer")
                outfile.WriteLine("")
                outfile.WriteLine("            Try")
                ' Reverses the order by flipping the sign. A CompareTo result of 5 returns -1, -2
                ' returns 1, and 0 stays 0.
                outfile.WriteLine("                j = " + TableName + "1." + SafeVBName(field.FieldName) + ".CompareTo(" + TableName + "2." + SafeVBName(field.FieldName) + ")")
                outfile.WriteLine("                If j > 0 Then Return -1")
                outfile.WriteLine("                If j < 0 Then Return 1")
                outfile.WriteLine("            Catch ex As Exception")
                outfile.WriteLine("                j=0")
                outfile.WriteLine("            End Try")
                outfile.WriteLine("")
                outfile.WriteLine("            Return j")
                outfile.WriteLine("        End Function")
                outfile.WriteLine("    End Class")
                outfile.WriteLine("")
            End If
        Next
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Sort Functions""")
        ' Writes one If per sortable field. A SortField that matches no branch leaves InnerList in
        ' its current order.
        outfile.WriteLine("    Public Sub Sort(ByVal SortField As SortFields, ByVal SortMethod As SortType)")
        For Each field As LGField In fields
            If IsFieldSortable(field) Then
                outfile.WriteLine("        If SortField = SortFields.Sort_" + field.FieldName + " Then")
                outfile.WriteLine("            If SortMethod = SortType.Ascending Then")
                ' InnerList is an ArrayList, so Sort uses the IComparer passed here.
                outfile.WriteLine("                Me.InnerList.Sort(New Comp_" + field.FieldName + ")")
                outfile.WriteLine("            Else")
                outfile.WriteLine("                Me.InnerList.Sort(New Comp_" + field.FieldName + "_D)")
                outfile.WriteLine("            End If")
                outfile.WriteLine("        End If")
                outfile.WriteLine("")
            End If
        Next
        outfile.WriteLine("    End Sub")
        outfile.WriteLine("")
        ' This overload always sorts in ascending order.
        outfile.WriteLine("    Public Sub Sort(ByVal SortField As SortFields)")
        outfile.WriteLine("        Sort(SortField, SortType.Ascending)")
        outfile.WriteLine("    End Sub")
        outfile.WriteLine("")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

        outfile.WriteLine(vbTab & "#Region ""Constructors""")
        outfile.WriteLine(vbTab & vbTab & "Public Sub New()")
        outfile.WriteLine(vbTab & vbTab & vbTab)
        outfile.WriteLine(vbTab & vbTab & "End Sub")
        outfile.WriteLine("")
        ' Calls the parameterless constructor first, then Load, so any set-up placed in New() runs
        ' before rows are added.
        outfile.WriteLine(vbTab & vbTab & "Public Sub New(ByVal datarows As DataRowCollection)")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.New()")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Load(datarows)")
        outfile.WriteLine(vbTab & vbTab & "End Sub")
        outfile.WriteLine(vbTab & "#End Region")
        outfile.WriteLine("")
        outfile.WriteLine("#Region ""Member Functions""")
        ' Load only appends. Calling a loader such as GetAll twice therefore holds each row twice.
        outfile.WriteLine(vbTab & "Protected Sub Load(ByVal dataRows As DataRowCollection)")
        outfile.WriteLine(vbTab & vbTab & "For Each dr As DataRow In dataRows")
        ' The generated business class must have a constructor that takes one DataRow.
        outfile.WriteLine(vbTab & vbTab & vbTab & "Me.Add(New " + TableName + "(dr))")
        outfile.WriteLine(vbTab & vbTab & "Next")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("")
        ' The default property is named after the table. An index outside InnerList makes the
        ' ArrayList throw.
        outfile.WriteLine(vbTab & "Default Public Property " + TableName + "(ByVal index As Integer) As " + TableName)
        outfile.WriteLine(vbTab & vbTab & "Get")
        outfile.WriteLine(vbTab & vbTab & vbTab & "Return CType(MyBase.InnerList.Item(index), " + TableName + ")")
        outfile.WriteLine(vbTab & vbTab & "End Get")
        outfile.WriteLine(vbTab & vbTab & "Set(ByVal value As " + TableName + ")")
        outfile.WriteLine(vbTab & vbTab & vbTab & "MyBase.InnerList.Item(index) = value")
        outfile.WriteLine(vbTab & vbTab & "End Set")
        outfile.WriteLine(vbTab & "End Property")
        outfile.WriteLine("")
        outfile.WriteLine(vbTab & "Public Function Add(ByVal val As " + TableName + ") As Integer")
        outfile.WriteLine(vbTab & vbTab & "Return MyBase.InnerList.Add(val)")
        outfile.WriteLine(vbTab & "End Function")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
        ' Save is written only when IsView reports that the name is not a view. Rollback below is
        ' written for every table and view.
        If (Not IsView(TableName)) Then
            outfile.WriteLine("#Region ""Save Function""")
            outfile.WriteLine(vbTab & "Public Sub Save()")
            outfile.WriteLine(vbTab & vbTab & "For Each a As " + TableName + " In Me.InnerList")
            outfile.WriteLine(vbTab & vbTab & vbTab & "a.Save()")
            outfile.WriteLine(vbTab & vbTab & "Next")
            outfile.WriteLine(vbTab & "End Sub")
            outfile.WriteLine("#End Region")
            outfile.WriteLine("")
        End If

        outfile.WriteLine("#Region ""Rollback Sub""")
        outfile.WriteLine(vbTab & "Public Sub Rollback")
        outfile.WriteLine(vbTab & vbTab & "For Each a As " + TableName + " In Me.InnerList")
        outfile.WriteLine(vbTab & vbTab & vbTab & "a.Rollback()")
        outfile.WriteLine(vbTab & vbTab & "Next")
        outfile.WriteLine(vbTab & "End Sub")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

        outfile.WriteLine("#Region ""GetAll Subroutine""")
        If m_SuppressComments = False Then
            outfile.WriteLine("' Loads all records from the table into the collection")
        End If
        ' The Nothing test is needed because the data layer can return Nothing instead of an empty
        ' table, as GetBySQLStatement does when there are no rows.
        outfile.WriteLine("         Public Sub GetAll()")
        outfile.WriteLine("             Dim dt as DataTable = DataLayer." + TableName + ".GetAll()")
        outfile.WriteLine("             If Not (dt Is Nothing) Then")
        outfile.WriteLine("                 Me.Load(dt.Rows)")
        outfile.WriteLine("             End If")
        outfile.WriteLine("         End Sub")
        outfile.WriteLine("        ")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")

        outfile.WriteLine("         Public Sub GetBySQLStatement(SQLText As String)")
        outfile.WriteLine("             Dim dt As DataTable = DataLayer." + TableName + ".GetBySQLStatement(SQLText)")
        outfile.WriteLine("             If Not (dt Is Nothing) Then")
        outfile.WriteLine("                 Me.Load(dt.Rows)")
        outfile.WriteLine("             End If")
        outfile.WriteLine("         End Sub")
        outfile.WriteLine("")

        ' Each foreign-key row adds one loader named GetBy plus the foreign-key column name.
        Dim foreignKeys As DataTable = GetForeignKeys(TableName)
        For index As Integer = 0 To foreignKeys.Rows.Count - 1
            Dim row As DataRow = foreignKeys.Rows(index)
            If (m_SuppressComments = False) Then
                outfile.WriteLine("' Get all records which match the passed value of " + row("FKCOLUMN_NAME"))
            End If
            ' The parameter type comes from the referenced primary-key column. GetOLEDBType gives
            ' the enum name text, or "<unknown>" when the column is not found. GetVBType turns
            ' that text into a VB type name. Each row reloads that table's fields.
            outfile.WriteLine("        Public Sub GetBy" + row("FKCOLUMN_NAME") + "(ByVal " + row("FKCOLUMN_NAME") + " As " + GetVBType(GetOLEDBType(CStr(row("PKTABLE_NAME")), CStr(row("PKCOLUMN_NAME")))) + ")")
            outfile.WriteLine("            Dim dt as DataTable = DataLayer." + TableName + ".GetBy" + row("FKCOLUMN_NAME") + "(" + row("FKCOLUMN_NAME") + ")")
            outfile.WriteLine("            If Not (dt Is Nothing) Then")
            outfile.WriteLine("                Me.Load(dt.Rows)")
            outfile.WriteLine("            End If")
            outfile.WriteLine("        End Sub")
            outfile.WriteLine("")
        Next
    End Sub

    ''' <summary>
    ''' Writes the Option statements before the Imports because VB requires that order. Opens
    ''' Namespace BusinessLayer, which BusinessWriteCollectionFooterVB closes.
    ''' </summary>
    Public Sub BusinessWriteCollectionHeaderVB(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String, ByVal Serialize As Boolean) Implements ILGVBPlugin.BusinessWriteCollectionHeader

        If m_SuppressComments = False Then OutFile.WriteLine("' This file was automatically created by LayerGen MMX")

        OutFile.WriteLine("Option Strict On")
        OutFile.WriteLine("Option Explicit On")
        OutFile.WriteLine("")
        OutFile.WriteLine("Imports Microsoft.VisualBasic")
        OutFile.WriteLine("Imports System")
        OutFile.WriteLine("Imports System.Data")
        OutFile.WriteLine("")
        OutFile.WriteLine("Namespace BusinessLayer")
        OutFile.WriteLine("")

        OutFile.WriteLine("#Region """ + TableName + "s Class""")
        If m_SuppressComments = False Then OutFile.WriteLine("' Create the table and make it Serializable()")

        ' From version 2 up the class is Partial. Serialize only decides whether the Serializable
        ' attribute is written.
        If CInt(m_dotNetVersion) >= 2 Then
            If Serialize Then
                ' The class name here is SafeVBName(TableName) followed by "s". The collection
                ' class writer applies SafeVBName after adding the "s".
                OutFile.WriteLine("<Serializable()> Partial Public Class " + SafeVBName(TableName) + "s")
            Else
                OutFile.WriteLine("Partial Public Class " + SafeVBName(TableName) + "s")
            End If
        Else
            If Serialize Then
                OutFile.WriteLine("<Serializable()> Public Class " + SafeVBName(TableName) + "s")
            Else
                OutFile.WriteLine("Public Class " + SafeVBName(TableName) + "s")
            End If
        End If
        OutFile.WriteLine("")

    End Sub

    ''' <summary>
    ''' Closes the class, its region and the BusinessLayer namespace, in reverse of the order the
    ''' collection header opened them.
    ''' </summary>
    Public Sub BusinessWriteCollectionFooterVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCollectionFooter
        outfile.WriteLine(vbTab & "End Class")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("End Namespace")
    End Sub

    ''' <summary>
    ''' Writes only a region holding a commented-out example, so no callable code is added to the
    ''' output.
    ''' </summary>
    Public Sub BusinessWriteCustomQuerySubVB(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) Implements ILGVBPlugin.BusinessWriteCustomQuerySub
        outfile.WriteLine("#Region ""Custom Query Methods""")
        outfile.WriteLine("        ' TODO: Add your own custom Query Methods")
        outfile.WriteLine("        ' I have provided an example to show you how easy")
        outfile.WriteLine("        ' it is to add your own custom query. Don't forget")
        outfile.WriteLine("        ' to add your query method to the Data layer too")
        outfile.WriteLine("        '")
        outfile.WriteLine("        ' Public Sub GetByFirstName(ByVal FirstName As String)")
        outfile.WriteLine("        '     Dim dt as DataTable = DataLayer." + TableName + ".GetByFirstName(FirstName)")
        outfile.WriteLine("        '     If Not (dt Is Nothing) Then")
        outfile.WriteLine("        '         Me.Load(dt.Rows)")
        outfile.WriteLine("        '     End If")
        outfile.WriteLine("        ' End Sub")
        outfile.WriteLine("        '")
        outfile.WriteLine("#End Region")
        outfile.WriteLine("")
    End Sub

    ''' <summary>
    ''' Writes a standalone file with its own BusinessLayer namespace block, declaring an interface
    ''' of two members, Validate and Rollback.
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
    ''' Writes VB source for the same Encryption64 class defined below. The generated Catch blocks
    ''' return e.Message as the result, while the class below rethrows.
    ''' </summary>
    Public Sub CreateEncryptFileVB(ByVal Outputfile As StreamWriter) Implements ILGVBPlugin.CreateEncryptFile

        Outputfile.WriteLine("Imports System")
        Outputfile.WriteLine("Imports System.IO")
        Outputfile.WriteLine("Imports System.Xml")
        Outputfile.WriteLine("Imports System.Text")
        Outputfile.WriteLine("Imports System.Security.Cryptography")
        Outputfile.WriteLine("")
        Outputfile.WriteLine("Public Class Encryption64")
        Outputfile.WriteLine(vbTab & "Private key() As Byte = {}")
        Outputfile.WriteLine(vbTab & "Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}")
        Outputfile.WriteLine(vbTab & "")
        Outputfile.WriteLine(vbTab & "Public Function Decrypt(ByVal stringToDecrypt As String, _")
        Outputfile.WriteLine(vbTab & "    ByVal sEncryptionKey As String) As String")
        Outputfile.WriteLine(vbTab & vbTab & "Dim inputByteArray(stringToDecrypt.Length) As Byte")
        Outputfile.WriteLine(vbTab & vbTab & "Try")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim des As New DESCryptoServiceProvider")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "inputByteArray = Convert.FromBase64String(stringToDecrypt)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim ms As New MemoryStream")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), _")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "   CryptoStreamMode.Write)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "cs.Write(inputByteArray, 0, inputByteArray.Length)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "cs.FlushFinalBlock()")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Return encoding.GetString(ms.ToArray())")
        Outputfile.WriteLine(vbTab & vbTab & "Catch e As Exception")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Return e.Message")
        Outputfile.WriteLine(vbTab & vbTab & "End Try")
        Outputfile.WriteLine(vbTab & "End Function")
        Outputfile.WriteLine(vbTab & "")
        Outputfile.WriteLine(vbTab & "Public Function Encrypt(ByVal stringToEncrypt As String, _")
        Outputfile.WriteLine(vbTab & "    ByVal SEncryptionKey As String) As String")
        Outputfile.WriteLine(vbTab & vbTab & "Try")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim des As New DESCryptoServiceProvider")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes( _")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "    stringToEncrypt)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim ms As New MemoryStream")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), _")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "    CryptoStreamMode.Write)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "cs.Write(inputByteArray, 0, inputByteArray.Length)")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "cs.FlushFinalBlock()")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Return Convert.ToBase64String(ms.ToArray())")
        Outputfile.WriteLine(vbTab & vbTab & "Catch e As Exception")
        Outputfile.WriteLine(vbTab & vbTab & vbTab & "Return e.Message")
        Outputfile.WriteLine(vbTab & vbTab & "End Try")
        Outputfile.WriteLine(vbTab & "End Function")
        Outputfile.WriteLine("End Class")
    End Sub


End Class

#Region "encryption class"
''' <summary>
''' DES encryption with the IV held in a field. Each call rebuilds the key from the first 8
''' characters of the key string and stores it in the key field, so every call on one instance
''' overwrites that field. Encrypt returns Base64 text, and Decrypt needs the same key string to
''' reverse it.
''' </summary>
Public Class Encryption64
    Private key() As Byte = {}
    Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

    Public Function Decrypt(ByVal stringToDecrypt As String, _
    ByVal sEncryptionKey As String) As String
        ' Whatever the input, this array is replaced by the Base64-decoded bytes inside the Try.
        Dim inputByteArray(stringToDecrypt.Length) As Byte
        Try
            ' DES needs exactly 8 key bytes. "abcdefghij" is cut to "abcdefgh", which gives 8
            ' bytes. "abc" gives 3 bytes, and making the decryptor then throws, which the Catch
            ' rethrows.
            key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider
            ' Text that is not valid Base64 throws a FormatException here.
            inputByteArray = Convert.FromBase64String(stringToDecrypt)
            Dim ms As New MemoryStream
            ' In Write mode the decrypted bytes go into ms. FlushFinalBlock processes the last
            ' block and removes the padding, and a key that does not match usually fails at that
            ' point.
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), _
               CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim textEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Return textEncoding.GetString(ms.ToArray())
        Catch e As Exception
            ' A bare Throw passes the original exception and its stack trace on to the caller.
            Throw
        End Try
    End Function

    Public Function Encrypt(ByVal stringToEncrypt As String, _
    ByVal sEncryptionKey As String) As String
        Try
            ' Only the first 8 characters of the key string are used, so "password1" and
            ' "password2" produce the same ciphertext.
            key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider
            Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes( _
                stringToEncrypt)
            Dim ms As New MemoryStream
            ' Output is written into ms as the CryptoStream encrypts. FlushFinalBlock adds the
            ' final padded block, so it must run before ms is read.
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), _
                CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            ' The provider's default padding always adds at least one byte, up to a whole 8-byte
            ' block. A 5-byte input gives 8 bytes, which is 12 Base64 characters. An 8-byte input
            ' gives 16 bytes, which is 24 characters.
            Return Convert.ToBase64String(ms.ToArray())
        Catch e As Exception
            ' The bare Throw passes bad key sizes and other exceptions to the caller unchanged.
            Throw
        End Try
    End Function
End Class
#End Region
