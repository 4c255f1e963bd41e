''' <summary>
''' Describes one table or view by its name, its typed field list and a separate untyped Collection
''' of foreign tables.
''' </summary>
Public Class LGTable
	Private m_TableName As String
	Private m_Fields As LGFieldCollection
	Private m_ForeignTables As Collection
	Private m_IsView As Boolean

	Public Property IsView() As Boolean
		Get
			Return m_IsView
		End Get
		Set(ByVal Value As Boolean)
			m_IsView = Value
		End Set
	End Property

	Public Property TableName() As String
		Get
			Return m_TableName
		End Get
		Set(ByVal Value As String)
			m_TableName = Value
		End Set
	End Property

	Public ReadOnly Property Fields() As LGFieldCollection
		Get
			Return m_Fields
		End Get
	End Property

	''' <summary>
	''' This is read-only like Fields, so callers fill the instance created in New rather than
	''' replacing it.
	''' </summary>
	Public ReadOnly Property ForeignTables() As Collection
		Get
			Return m_ForeignTables
		End Get
	End Property

	Public Sub New()
		' Both collections are created here, so neither is Nothing on a new table.
		m_ForeignTables = New Collection

		m_Fields = New LGFieldCollection
		m_TableName = ""
		m_IsView = False
	End Sub

End Class
