Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The SQL Server plugin as the program joins it: loaded by MainForm from Plugins, its panel filled,
''' and Create Layers! run against the stand-in with the tests' own schema.
''' </summary>
Public Class SQLServerPluginTests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' xUnit builds one StandIn for the whole class and hands it to each test's constructor, so all
    ''' tests share one server process and its printed lines.
    ''' </summary>
    Private ReadOnly m_Server As StandIn
    ''' <summary>
    ''' xUnit creates a new instance of this class for each test, so each test writes into its own
    ''' empty folder. The "N" format leaves only hex digits in the name.
    ''' </summary>
    Private ReadOnly m_Out As String = Path.Combine(Path.GetTempPath(), "lg" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal server As StandIn)
        m_Server = server
        Directory.CreateDirectory(m_Out)
    End Sub

    Private Shared Function Box(ByVal f As LayerGenMMX.MainForm, ByVal name As String) As Control
        ' Plugin controls are found by name in the panel the plugin fills. An unknown name gives
        ' Nothing, and the caller's next member access then throws.
        Return f.pnlPluginControls.Controls(name)
    End Function

    ''' <summary>The main window with the SQL Server plugin chosen and its panel filled in.</summary>
    Private Function StartWithPlugin(ByVal language As String, Optional ByVal version As String = ".NET 2.0") As LayerGenMMX.MainForm
        ' The options are set explicitly because MainForm restores whatever an earlier test saved.
        ' Overwrite is chosen so that a test which runs twice replaces its files rather than
        ' doubling them.
        Dim f As New LayerGenMMX.MainForm()
        f.Show()
        Application.DoEvents()
        ' Choosing the plugin fills pnlPluginControls, so this must come before the Box lookups.
        ' The server field takes the host,port form with the fixture's port.
        f.cmbDatabaseType.SelectedItem = "SQL Server Plugin"
        Box(f, "SQLServerPluginTextBox1").Text = "127.0.0.1," & m_Server.Port
        Box(f, "SQLServerPluginTextBox2").Text = "tester"
        Box(f, "SQLServerPluginTextBox3").Text = "secret"
        Box(f, "SQLServerPluginTextBox4").Text = "shop"
        CType(Box(f, "SQLServerPluginRadioButton1"), RadioButton).Checked = True
        f.cmbLanguage.SelectedItem = language
        f.cmbDotNetVersion.SelectedItem = version
        f.chkSupressComments.Checked = False
        f.chkEncryptTextFields.Checked = False
        f.chkEncryptConnString.Checked = False
        f.chkFalseErase.Checked = False
        f.chkAutoInsert.Checked = False
        f.rbOverwrite.Checked = True
        f.txtOutputDirectory.Text = m_Out
        Return f
    End Function

    ''' <summary>Clicks Create Layers!, ticks the given tables, answers any overwrite box; returns the message boxes' texts.</summary>
    Private Shared Function CreateLayers(ByVal f As LayerGenMMX.MainForm, ByVal tables() As String, Optional ByVal overwriteAnswer As String = "Overwrite", Optional ByVal listed As List(Of String) = Nothing) As List(Of String)
        Return RunModal(Sub() f.btnCreateLayers.PerformClick(),
                        Sub(box)
                            Dim ts = TryCast(box, LayerGenMMX.TableSelector)
                            If ts Is Nothing Then
                                ' Any box other than the TableSelector is answered by clicking the
                                ' button whose text is overwriteAnswer.
                                ButtonOf(box, overwriteAnswer).PerformClick()
                                Return
                            End If
                            If listed IsNot Nothing Then listed.AddRange(ts.cblTables.Items.Cast(Of String)())
                            ' Every item's tick is set, not only the wanted ones, so tables ticked
                            ' by default but absent from the list are cleared. Names must match
                            ' exactly.
                            For i As Integer = 0 To ts.cblTables.Items.Count - 1
                                ts.cblTables.SetItemChecked(i, tables.Contains(CStr(ts.cblTables.Items(i))))
                            Next
                            ts.btnCreateLayers.PerformClick()
                        End Sub)
    End Function

    Private Function Written() As String()
        ' The names are sorted so the expected arrays can be written alphabetically, whatever
        ' order the file system returns them in.
        Return Directory.GetFiles(m_Out).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n).ToArray()
    End Function

    Private Function Read(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(m_Out, name))
    End Function

    <Fact>
    Public Sub PanelSettingsAreSavedByARunAndFilledInAgainAfterARestart()
        ' A new database name for each run means the value seen after the restart below can only
        ' come from this run's save.
        Dim database As String = "shop" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        Box(f, "SQLServerPluginTextBox4").Text = database
        ' The panel must hold six text boxes and radio buttons in all.
        Assert.Equal(6, f.pnlPluginControls.Controls.OfType(Of TextBox).Count() + f.pnlPluginControls.Controls.OfType(Of RadioButton).Count())
        CreateLayers(f, {"Codes"})
        f.Close()
        ' The password stored under the plugin's key in the current user's registry must differ
        ' from the text typed in.
        Assert.NotEqual("secret", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Brass Technologies\LayerGen MMX\SQL Server Plugin\").GetValue("Password"))

        f = New LayerGenMMX.MainForm()
        f.Show()
        Try
            ' Selecting the plugin on the new form must refill all four fields and the radio
            ' choice from what was stored.
            f.cmbDatabaseType.SelectedItem = "SQL Server Plugin"
            Assert.Equal({"127.0.0.1," & m_Server.Port, "tester", "secret", database}, Enumerable.Range(1, 4).Select(Function(i) Box(f, "SQLServerPluginTextBox" & i).Text))
            Assert.True(CType(Box(f, "SQLServerPluginRadioButton1"), RadioButton).Checked)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CSharpRunWritesBothLayersAndProceduresForKeyedTablesAndSkipsTheRest()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        f.rbAppend.Checked = True
        Dim listed As New List(Of String)
        Dim messages As List(Of String) = CreateLayers(f, {"Customers", "Orders", "Notes"}, listed:=listed)
        f.Close()
        ' The selector lists every table of the schema alphabetically, including Notes, which has
        ' no primary key.
        Assert.Equal({"Codes", "CustomerNames", "Customers", "Event", "Notes", "Orders"}, listed)
        ' Notes is skipped with its own message while the keyed tables are still written, and the
        ' run ends with one success message.
        Assert.Equal({"Table Notes has no primary key. Skipping", "Layers created!"}, messages)
        ' Each keyed table yields four files: data, business, and a custom partial of each.
        ' Interfaces, Universal and Procedures.SQL are written once per run.
        Assert.Equal({"CustomersBusiness.CS", "CustomersBusinessCustom.CS", "CustomersData.CS", "CustomersDataCustom.CS", "Interfaces.CS",
                      "OrdersBusiness.CS", "OrdersBusinessCustom.CS", "OrdersData.CS", "OrdersDataCustom.CS", "Procedures.SQL", "Universal.CS"}, Written())
        Dim data As String = Read("OrdersData.CS")
        Assert.Contains("public partial class Orders", data)
        Assert.Contains("protected Decimal m_Total;", data)
        Assert.Contains("public static DataTable GetByCustomerID(", data)
        Assert.Contains("public void GetByCustomerID(int CustomerID)", Read("OrdersBusiness.CS"))
        Assert.Contains("public partial class Orders", Read("OrdersDataCustom.CS"))
        ' Each shared file must hold exactly one namespace even though two tables were generated.
        Assert.Equal({1, 1}, {"Interfaces.CS", "Universal.CS"}.Select(Function(n) Text.RegularExpressions.Regex.Matches(Read(n), "namespace").Count))
        ' The data layer must not rethrow with "throw ex". The regex allows any whitespace between
        ' the catch header and the throw.
        Assert.DoesNotMatch("catch \(Exception ex\) \{\s*throw ex;", data)
        Assert.Contains("this.m_CustomerID = value.CustomerID; this.m_IsDirty = true;", data)
        Dim procedures As String = Read("Procedures.SQL")
        For Each name As String In {"spCustomersSelect", "spCustomersInsert", "spOrdersUpdate", "spOrdersDelete", "spOrdersGetAll", "spOrdersGetByCustomerID"}
            Assert.Contains("CREATE PROCEDURE " & name, procedures)
        Next
        ' No procedure is generated for the skipped table.
        Assert.DoesNotContain("spNotes", procedures)
    End Sub

    <Fact>
    Public Sub VBRunWritesVBFilesWithTheProgressWindow()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("VB.NET")
        CreateLayers(f, {"Customers"})
        ' ProgressWindow is a non-public field, read by reflection before Close so that it can be
        ' checked as disposed once the main form has closed.
        Dim progress = CType(GetType(LayerGenMMX.MainForm).GetField("ProgressWindow", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), Form)
        f.Close()
        Assert.True(progress.IsDisposed)
        Assert.Equal({"CustomersBusiness.VB", "CustomersBusinessCustom.VB", "CustomersData.VB", "CustomersDataCustom.VB", "Interfaces.VB", "Procedures.SQL", "Universal.VB"}, Written())
        Dim data As String = Read("CustomersData.VB")
        Assert.Contains("<Serializable()> Partial Public Class Customers", data)
        Assert.Contains("' The customer name", data)
        Dim business As String = Read("CustomersBusiness.VB")
        Assert.Contains("Inherits DataLayer.Customers", business)
        ' The collection class name is the table name with "s" appended, so Customers gives
        ' Customerss.
        Assert.Contains("Partial Public Class Customerss : Inherits CollectionBase", business)
        Assert.Contains("Partial Public Class Customerss", Read("CustomersBusinessCustom.VB"))
        Assert.Contains("Public Interface IBusiness", Read("Interfaces.VB"))
        Assert.Contains("Return ""server=""""127.0.0.1," & m_Server.Port & """""", Read("Universal.VB"))
    End Sub

    <Fact>
    Public Sub DotNet11WritesOneDataAndOneBusinessFilePerTable()
        ' .NET 1.1 has no partial classes, so each table gets one data file and one business file,
        ' and the custom query section lives inside the data file.
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#", ".NET 1.1")
        CreateLayers(f, {"Codes"})
        f.Close()
        Assert.Equal({"CodesBusiness.CS", "CodesData.CS", "Interfaces.CS", "Procedures.SQL", "Universal.CS"}, Written())
        Assert.DoesNotContain("partial", Read("CodesData.CS") & Read("CodesBusiness.CS"))
        Assert.Contains("Custom Query Methods", Read("CodesData.CS"))
    End Sub

    <Fact>
    Public Sub CommentEncryptionAndFalseEraseOptionsShapeTheOutput()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        ' Suppressing comments removes the header line. The encryption options add a key member,
        ' an Encryption64 file and an encrypted connection string, so the user name no longer
        ' appears in plain text in Universal.CS.
        f.chkSupressComments.Checked = True
        f.chkEncryptTextFields.Checked = True
        f.chkEncryptConnString.Checked = True
        f.chkFalseErase.Checked = True
        ' FalseErase with the field "deleted" adds a Delete overload taking TrueDelete, and the
        ' procedures filter rows on [deleted]=0.
        f.txtEraseField.Text = "deleted"
        CreateLayers(f, {"Customers"})
        f.Close()
        Dim data As String = Read("CustomersData.CS")
        Assert.DoesNotContain("// This file was automatically created", data)
        Assert.Contains("m_EncryptKey", data)
        Assert.Contains("public void Delete(bool TrueDelete)", data)
        Assert.Contains("public class Encryption64", Read("Encrypt64.CS"))
        Assert.Contains("enc.Decrypt(""", Read("Universal.CS"))
        Assert.DoesNotContain("tester", Read("Universal.CS"))
        Assert.Contains("WHERE [deleted]=0", Read("Procedures.SQL"))
    End Sub

    <Fact>
    Public Sub ExistingFilesAreOverwrittenAppendedOrAskedAbout()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        Try
            ' On one file: the first run writes it once and Append doubles it. Overwrite brings it
            ' back to one copy, Ask Me answered with Append doubles it again, and Ask Me answered
            ' with Cancel shows no message and leaves it as it is.
            CreateLayers(f, {"Codes"})
            Dim first As String = Read("CodesData.CS")
            f.rbAppend.Checked = True
            CreateLayers(f, {"Codes"})
            Assert.Equal(first & first, Read("CodesData.CS"))
            f.rbOverwrite.Checked = True
            CreateLayers(f, {"Codes"})
            Assert.Equal(first, Read("CodesData.CS"))
            f.rbAskMe.Checked = True
            CreateLayers(f, {"Codes"}, "Append")
            Assert.Equal(first & first, Read("CodesData.CS"))
            Assert.Equal(New String() {}, CreateLayers(f, {"Codes"}, "Cancel"))
            Assert.Equal(first & first, Read("CodesData.CS"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AutoInsertDropsAndCreatesEachProcedureOnTheServer()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        f.chkAutoInsert.Checked = True
        ' Notes alone is skipped, so that run sends nothing to the server.
        Assert.Equal({"Table Notes has no primary key. Skipping", "Layers created!"}, CreateLayers(f, {"Notes"}))
        ' Orders runs twice so that its procedures already exist when the second run drops and
        ' recreates them. Printed holds every line the server printed.
        CreateLayers(f, {"Orders"})
        CreateLayers(f, {"Orders"})
        f.Close()
        Dim printed As String = m_Server.Printed()
        For Each name As String In {"spOrdersSelect", "spOrdersInsert", "spOrdersUpdate", "spOrdersDelete", "spOrdersGetAll", "spOrdersGetByCustomerID"}
            Assert.Contains("CREATE PROCEDURE " & name, printed)
            Assert.Contains("DROP PROCEDURE " & name, printed)
        Next
    End Sub

    <Fact>
    Public Sub TypesIdentityKeysAndKeywordNamesFollowTheSchema()
        Dim f As LayerGenMMX.MainForm = StartWithPlugin("C#")
        CreateLayers(f, {"Customers", "Orders", "Codes", "Event"})
        Dim orders As String = Read("OrdersData.CS")
        ' Column types map to C# field types, with the binary Photo column becoming byte[].
        For Each member As String In {"int m_OrderID", "Decimal m_Total", "DateTime m_Placed", "byte[] m_Photo"}
            Assert.Contains("protected " & member & ";", orders)
        Next
        Dim collection As String = Read("OrdersBusiness.CS")
        Assert.Contains("Sort_Total", collection)
        ' The binary Photo column gets no sort helper, while Total does.
        Assert.DoesNotContain("Sort_Photo", collection)
        Dim procedures As String = Read("Procedures.SQL")
        Assert.Contains("@CustomerID Int OUTPUT", procedures)
        ' Only the identity key OrderID is read back with SCOPE_IDENTITY. Code is a Char(3) key
        ' and gets no such line.
        Assert.Contains("SET @OrderID=SCOPE_IDENTITY()", procedures)
        Assert.DoesNotContain("SET @Code=SCOPE_IDENTITY()", procedures)
        Assert.Contains("@Code Char(3)", procedures)
        ' NText carries no length in the parameter list, and Tax yields no parameter at all.
        Assert.DoesNotContain("NText(", procedures)
        Assert.DoesNotContain("@Tax", procedures)
        ' Names that are C# keywords get an @ prefix, and in VB they get square brackets, as the
        ' rerun below checks.
        Assert.Contains("public string @Class", Read("CustomersData.CS"))
        Assert.Contains("public class @Event : DataLayer.@Event", Read("EventBusiness.CS"))
        f.cmbLanguage.SelectedItem = "VB.NET"
        CreateLayers(f, {"Customers"})
        f.Close()
        Assert.Contains("Public Property [Class]", Read("CustomersData.VB"))
    End Sub

End Class
