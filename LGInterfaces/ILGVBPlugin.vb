''' <summary>
''' Declares the same writer contract as ILGCSPlugin under a separate type: settings go in through
''' write-only properties, and each generation member writes to a StreamWriter passed in on the
''' call. Most members also take a table name, and the writer is never held by the interface.
''' Because the settings cannot be read back here, an implementation must store them for the write
''' calls that follow.
''' </summary>
Public Interface ILGVBPlugin

	''' <summary>
	''' This is readable, unlike every other property in this interface.
	''' </summary>
	ReadOnly Property NewFileOnPartial() As Boolean

	''' <summary>
	''' The interface gives no way to read these back, and nothing in it forces them to be set
	''' before the write members run.
	''' </summary>
	WriteOnly Property Encryption() As Boolean
	WriteOnly Property EncryptedConnectionString() As Boolean
	WriteOnly Property FalseErase() As Boolean
	WriteOnly Property SuppressComments() As Boolean
	WriteOnly Property FalseEraseField() As String

	''' <summary>
	''' This takes no table name, as BusinessWriteInterfaceFile also does not.
	''' </summary>
	Sub CreateEncryptFile(ByVal OutFile As System.IO.StreamWriter)

	Sub DataWriteGetBySQLStatement(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteHeader(ByVal OutFile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteInstanceVariables(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteConstructors(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteProperties(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteConnectStringRoutines(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteCopySub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteFillSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteGetSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	''' <summary>
	''' This alone returns a value, and the interface leaves the meaning of True or False to the
	''' implementation.
	''' </summary>
	Function DataWriteDeleteSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String) As Boolean
	Sub DataWriteSaveSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteGetAllSub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteGetBySubs(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteCustomQuerySub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub DataWriteFooter(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)

	Sub DataCreateUniversalFile(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)

	Sub BusinessWriteHeader(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteConstructors(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteImplementation(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteFooter(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteCollectionClass(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteCustomQuerySub(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	''' <summary>
	''' Besides the writer and table name, this is the only write member that takes a Boolean
	''' option.
	''' </summary>
	Sub BusinessWriteCollectionHeader(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String, ByVal Serialize As Boolean)
	Sub BusinessWriteCollectionFooter(ByVal outfile As System.IO.StreamWriter, ByVal TableName As String)
	Sub BusinessWriteInterfaceFile(ByVal outfile As System.IO.StreamWriter)
End Interface
