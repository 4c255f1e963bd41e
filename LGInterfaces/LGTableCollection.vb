''' <summary>
''' A typed list of LGTable built on CollectionBase, filled by Add and read through the zero-based
''' default indexer.
''' </summary>
Public Class LGTableCollection
    Inherits CollectionBase
    Default Public Property LGTable(ByVal index As Integer) As LGTable
        Get
            Return CType(InnerList.Item(index), LGTable)
        End Get
        Set(ByVal Value As LGTable)
            InnerList.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based index at which the table was stored.
    ''' </summary>
    Public Function Add(ByVal Table As LGTable) As Integer
        Return InnerList.Add(Table)
    End Function

End Class
