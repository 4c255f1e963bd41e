''' <summary>
''' Holds one column's name, OleDb type, length, precision and scale as plain settable values with
''' no validation.
''' </summary>
Public Class LGField
	''' <summary>
	''' With no constructor, FieldName stays Nothing, and the type and numeric fields keep their
	''' zero values until they are set.
	''' </summary>
	Private m_FieldName As String
	Private m_FieldType As System.Data.OleDb.OleDbType
	''' <summary>
	''' Because this is UInteger, assigning a negative signed value throws OverflowException under
	''' default checked conversion.
	''' </summary>
	Private m_FieldLength As UInteger

	Private m_FieldPrecision As UInteger
	Private m_FieldScale As UInteger

	Public Property FieldScale() As UInteger
		Get
			Return m_FieldScale
		End Get

		Set(ByVal Value As UInteger)
			m_FieldScale = Value
		End Set
	End Property

	Public Property FieldPrecision() As UInteger
		Get
			Return m_FieldPrecision
		End Get

		Set(ByVal Value As UInteger)
			m_FieldPrecision = Value
		End Set
	End Property

	Public Property FieldName() As String
		Get
			Return m_FieldName
		End Get

		Set(ByVal Value As String)
			m_FieldName = Value
		End Set
	End Property

	Public Property FieldType() As System.Data.OleDb.OleDbType
		Get
			Return m_FieldType
		End Get
		Set(ByVal Value As System.Data.OleDb.OleDbType)
			m_FieldType = Value
		End Set
	End Property

	Public Property FieldLength() As UInteger
		Get
			Return m_FieldLength
		End Get

		Set(ByVal Value As UInteger)
			m_FieldLength = Value
		End Set
	End Property

End Class
