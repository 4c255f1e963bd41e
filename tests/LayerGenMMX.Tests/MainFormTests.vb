Imports System.IO
Imports System.Windows.Forms
Imports LGInterfaces
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests drive MainForm through its own controls and buttons. The assembly attribute runs them one
''' at a time because they share the Plugins folder and the options that MainForm saves on close and
''' reads back at start.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' Show followed by one DoEvents pass lets the form's start-up work run before a test reads or
    ''' sets any control. Every test in this class starts its form this way.
    ''' </summary>
    Private Shared Function StartMainForm() As LayerGenMMX.MainForm
        Dim f As New LayerGenMMX.MainForm()
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    <Fact>
    Public Sub StartShowsThreePanelsAndOnePluginEntryPerPluginFound()
        ' A .dll file that is not a .NET assembly is placed in Plugins so that the start-up scan
        ' meets it. The Finally removes it even if the form fails to start.
        Dim native As String = Path.Combine("Plugins", "native.dll")
        File.WriteAllText(native, "not an assembly")
        Dim f As LayerGenMMX.MainForm
        Try
            f = StartMainForm()
        Finally
            File.Delete(native)
        End Try
        Try
            Assert.True(f.pnlLanguageOptions.Visible AndAlso f.pnlDatabaseOptions.Visible AndAlso f.pnlLayergenOptions.Visible)
            ' The combo must list exactly these two plugins, in this order, so the file written
            ' above must have added no entry.
            Assert.Equal({"SQL Server Plugin", "Microsoft Access Plugin"}, f.cmbDatabaseType.Items.Cast(Of String)())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsAreSavedOnCloseAndOnQuitAndReadAgainAtStart()
        ' A new folder name is used so that the value read back at start can only come from this
        ' test's save.
        Dim outDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim f As LayerGenMMX.MainForm = StartMainForm()
        f.cmbLanguage.SelectedItem = "VB.NET"
        f.cmbDotNetVersion.SelectedItem = ".NET 3.5 SP1"
        f.chkSupressComments.Checked = True
        f.chkEncryptTextFields.Checked = True
        f.chkEncryptConnString.Checked = True
        f.chkFalseErase.Checked = True
        f.txtEraseField.Text = "Deleted"
        f.chkAutoInsert.Checked = True
        f.txtOutputDirectory.Text = outDir
        ' Close is the first save path: the second form must show every value set above.
        f.Close()

        f = StartMainForm()
        Assert.Equal("VB.NET", CStr(f.cmbLanguage.SelectedItem))
        Assert.Equal(".NET 3.5 SP1", CStr(f.cmbDotNetVersion.SelectedItem))
        Assert.True(f.chkSupressComments.Checked And f.chkEncryptTextFields.Checked And f.chkEncryptConnString.Checked And f.chkFalseErase.Checked And f.chkAutoInsert.Checked)
        Assert.Equal("Deleted", f.txtEraseField.Text)
        Assert.Equal(outDir, f.txtOutputDirectory.Text)

        f.cmbLanguage.SelectedItem = "C#"
        f.chkFalseErase.Checked = False
        ' Quit is the second save path. Only the language and FalseErase change, and the third
        ' form must show both, with the erase field hidden because FalseErase starts unchecked.
        f.btnQuit.PerformClick()

        f = StartMainForm()
        Try
            Assert.Equal("C#", CStr(f.cmbLanguage.SelectedItem))
            Assert.False(f.chkFalseErase.Checked)
            Assert.False(f.txtEraseField.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FalseEraseShowsAndHidesTheEraseField()
        Dim f As LayerGenMMX.MainForm = StartMainForm()
        Try
            ' The erase field and its label follow the check box both ways, so unchecking must
            ' hide both again.
            f.chkFalseErase.Checked = True
            Assert.True(f.txtEraseField.Visible And f.lblEraseFieldLabel.Visible)
            f.chkFalseErase.Checked = False
            Assert.False(f.txtEraseField.Visible Or f.lblEraseFieldLabel.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BrowsePutsTheChosenFolderIntoOutputDirectory()
        ' GetTempPath ends in a separator, and trimming "/" turns "/tmp/" into "/tmp", so the text
        ' box is expected to hold the path without a trailing slash.
        Dim chosen As String = Path.GetTempPath().TrimEnd("/"c)
        Dim f As LayerGenMMX.MainForm = StartMainForm()
        Try
            f.txtOutputDirectory.Text = ""
            f.fbdOutputSelect.SelectedPath = chosen
            ' OK copies SelectedPath into the text box, while the Cancel run below must leave
            ' "kept" untouched.
            RunModal(Sub() f.btnBrowse.PerformClick(), Sub(box) ButtonOf(box, "OK").PerformClick())
            Assert.Equal(chosen, f.txtOutputDirectory.Text)
            f.txtOutputDirectory.Text = "kept"
            RunModal(Sub() f.btnBrowse.PerformClick(), Sub(box) ButtonOf(box, "Cancel").PerformClick())
            Assert.Equal("kept", f.txtOutputDirectory.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CreateLayersAsksForAPluginAndThenForAnOutputPath()
        Dim f As LayerGenMMX.MainForm = StartMainForm()
        Try
            ' The item is added but not selected, and the output path is not empty, so only the
            ' plugin check can fail here.
            f.cmbDatabaseType.Items.Add("Some Plugin")
            f.txtOutputDirectory.Text = "out"
            Assert.Equal({"You must select a database plugin!"}, RunModal(Sub() f.btnCreateLayers.PerformClick()))
            f.cmbDatabaseType.SelectedItem = "Some Plugin"
            ' A single space counts as no output path, so the check must treat whitespace like
            ' empty text.
            f.txtOutputDirectory.Text = " "
            Assert.Equal({"You must select an output path"}, RunModal(Sub() f.btnCreateLayers.PerformClick()))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TableSelectorHandsOnTheTickedTablesOrCancelsAndLeavesTheMainWindowUsable()
        Dim tables As New LGTableCollection()
        For Each name As String In {"Orders", "Customers", "Products"}
            tables.Add(New LGTable() With {.TableName = name})
        Next
        Dim f As LayerGenMMX.MainForm = StartMainForm()
        Try
            Dim ts As New LayerGenMMX.TableSelector() With {.Tables = tables}
            ' Clearing all ticks before ticking Orders makes the result independent of which items
            ' the dialog ticks by default.
            RunModal(Sub() ts.ShowDialog(), Sub(box)
                                                 ts.btnUnSelectAll.PerformClick()
                                                 ts.cblTables.SetItemChecked(ts.cblTables.Items.IndexOf("Orders"), True)
                                                 ts.btnCreateLayers.PerformClick()
                                             End Sub)
            Assert.Equal(LayerGenMMX.TableSelector.ReturnCodes.Go, ts.ReturnCode)
            ' SelectedTables is a DataTable that carries each name in TABLE_NAME, and only the
            ' ticked table must come back.
            Assert.Equal({"Orders"}, ts.SelectedTables.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TABLE_NAME"))))
            ' After the modal dialog closes, the main window must be enabled again, both after Go
            ' and after Cancel below.
            Assert.True(f.Enabled)

            ' A new TableSelector is built for each run. SelectAll after UnSelectAll must tick all
            ' three tables.
            ts = New LayerGenMMX.TableSelector() With {.Tables = tables}
            RunModal(Sub() ts.ShowDialog(), Sub(box)
                                                 ts.btnUnSelectAll.PerformClick()
                                                 ts.btnSelectAll.PerformClick()
                                                 ts.btnCreateLayers.PerformClick()
                                             End Sub)
            Assert.Equal(3, ts.SelectedTables.Rows.Count)

            ts = New LayerGenMMX.TableSelector() With {.Tables = tables}
            RunModal(Sub() ts.ShowDialog(), Sub(box) ts.btnCancel.PerformClick())
            Assert.Equal(LayerGenMMX.TableSelector.ReturnCodes.Cancel, ts.ReturnCode)
            Assert.True(f.Enabled)
        Finally
            f.Close()
        End Try
    End Sub

End Class
