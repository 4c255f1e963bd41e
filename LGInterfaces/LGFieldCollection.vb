''' <summary>
''' A typed list of LGField built on CollectionBase; the indexer casts the stored item back to
''' LGField and throws if the index is out of range.
''' </summary>
Public Class LGFieldCollection
    Inherits CollectionBase
    Default Public Property LGField(ByVal index As Integer) As LGField
        Get
            Return CType(InnerList.Item(index), LGField)
        End Get
        Set(ByVal Value As LGField)
            InnerList.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based position of the added field.
    ''' </summary>
    Public Function Add(ByVal Field As LGField) As Integer
        Return InnerList.Add(Field)
    End Function
End Class
