''' <summary>
''' Declares a plugin that reports its identity, lists a database's tables as an LGTableCollection,
''' supplies a Windows Forms options control and writes procedure text to a StreamWriter the caller
''' passes in.
''' </summary>
Public Interface ILGSQLPlugin
    ReadOnly Property PluginName() As String
    ReadOnly Property FriendlyName() As String
    ReadOnly Property PluginVersion() As String
    ReadOnly Property LGTargetVersion() As String

    ReadOnly Property DatabaseName() As String
    ''' <summary>
    ''' Because this is the Default property, a plugin reference can be indexed directly by table
    ''' name to read this flag.
    ''' </summary>
    Default ReadOnly Property IsPrimaryKeyIdentity(ByVal TableName As String) As Boolean
	ReadOnly Property IsThereAPrimaryKey(ByVal TableName As String) As Boolean

	Property DotNetTargetVersion() As DotNetVersions

	Function GetTables() As LGTableCollection

    Property OptionsControl() As System.Windows.Forms.Control
    Sub LGInitialize()

    Sub LGDestroy()

    Sub PluginSelected()

    Sub CreateLayersButtonPressed()

    Sub CreateStoredProcedures(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String, ByVal AutoInsert As Boolean, ByVal FalseErase As Boolean, ByVal FalseEraseField As String)
    Sub AutoInsertProcedures(ByVal Procedures As String)
End Interface
