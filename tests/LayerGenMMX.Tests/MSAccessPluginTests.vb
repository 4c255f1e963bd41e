Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The Access plugin as the program joins it. Jet/OleDb does not run under Mono, so only what needs
''' no database is tried here: its panel, Browse, and the path LGDestroy saves and PluginSelected restores.
''' </summary>
Public Class MSAccessPluginTests

    ''' <summary>
    ''' Drives MainForm with the Access plugin chosen. StartWithPlugin shows the form, lets pending
    ''' window messages run, and selects the plugin by its combo text so its controls appear in
    ''' pnlPluginControls. The tests find those controls by name, answer the Browse dialog through
    ''' RunModal, and read the private m_SQLPluginObjects by reflection to call LGDestroy directly.
    ''' A nested subclass reaches the plugin's GetVBType and GetCSType. Each test closes its form in
    ''' Finally.
    ''' </summary>
    Private Shared Function StartWithPlugin() As LayerGenMMX.MainForm
        Dim f As New LayerGenMMX.MainForm()
        f.Show()
        Application.DoEvents()
        f.cmbDatabaseType.SelectedItem = "Microsoft Access Plugin"
        Return f
    End Function

    <Fact>
    Public Sub BrowsePutsTheChosenDatabaseFileIntoThePanel()
        Dim database As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        File.WriteAllText(database, "")
        Dim f As LayerGenMMX.MainForm = StartWithPlugin()
        Try
            RunModal(Sub() CType(f.pnlPluginControls.Controls("BrowseButton"), Button).PerformClick(),
                     Sub(box)
                         ' The modal box here is the open-file dialog. Its first combo box with
                         ' empty text is taken as the file-name field, and the path is typed there
                         ' before Open is clicked.
                         box.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = database
                         ButtonOf(box, "Open").PerformClick()
                     End Sub)
            ' RunModal returns only after the click handler finishes, so the chosen path should
            ' already be in the panel's text box.
            Assert.Equal(database, f.pnlPluginControls.Controls("MSAccessPluginTextBox1").Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheSavedDatabasePathIsFilledInWhenThePluginIsChosenAgain()
        Dim database As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mdb")
        Dim f As LayerGenMMX.MainForm = StartWithPlugin()
        Try
            f.pnlPluginControls.Controls("MSAccessPluginTextBox1").Text = database
            Dim plugins = CType(GetType(LayerGenMMX.MainForm).GetField("m_SQLPluginObjects", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), Collection)
            ' Each stored entry exposes its plugin through a SQLPlugin property, and the Access
            ' plugin is picked out by FriendlyName.
            Dim access = plugins.Cast(Of Object)().Select(Function(p) CType(p.GetType().GetProperty("SQLPlugin").GetValue(p), LGInterfaces.ILGSQLPlugin)).First(Function(p) p.FriendlyName = "Microsoft Access Plugin")
            access.LGDestroy()
            f.cmbDatabaseType.SelectedItem = "SQL Server Plugin"
            ' Switching plugins removes the Access controls from the panel. The value checked next
            ' therefore comes from the path LGDestroy saved, not from a surviving text box.
            Assert.Null(f.pnlPluginControls.Controls("MSAccessPluginTextBox1"))
            f.cmbDatabaseType.SelectedItem = "Microsoft Access Plugin"
            Assert.Equal(database, f.pnlPluginControls.Controls("MSAccessPluginTextBox1").Text)
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>Reaches the plugin's own type mapping, which turns Access's OleDb type names into VB and C# types.</summary>
    Private Class AccessTypes
        Inherits MSAccessPlugin.MSAccessPlugin
        Public Function Map(ByVal typeName As String) As String
            Return GetVBType(typeName) & "/" & GetCSType(typeName)
        End Function
    End Class

    <Fact>
    Public Sub AccessTypeNamesMapToVBAndCSharpTypes()
        Dim types As New AccessTypes()
        ' The names and expected results pair by position, for example "currency" gives
        ' "Decimal/Decimal" and "hyperlink" gives "Object/Object".
        Assert.Equal({"Integer/int", "String/string", "Decimal/Decimal", "Boolean/bool", "DateTime/DateTime", "Byte()/byte[]", "Object/Object"},
                     {"integer", "WChar", "currency", "boolean", "date", "longvarbinary", "hyperlink"}.Select(Function(t) types.Map(t)))
    End Sub

End Class
