Imports LGInterfaces
Imports Xunit

''' <summary>The interface library's collections and framework versions, as the plugins use them.</summary>
Public Class LGInterfacesTests

    ''' <summary>
    ''' Checks that each interface collection's Add returns the new item's zero-based index, and
    ''' that the DotNetVersions enum orders Unknown first and names members as declared.
    ''' </summary>
    <Fact>
    Public Sub CollectionsReturnTheNewIndexAndAnUnknownVersionIsBelowEveryRelease()
        Dim fields As New LGFieldCollection()
        Dim tables As New LGTableCollection()
        Assert.Equal({0, 1}, {fields.Add(New LGField()), fields.Add(New LGField())})
        Assert.Equal({0, 1}, {tables.Add(New LGTable()), tables.Add(New LGTable())})
        ' The comparison uses the enum's underlying values, so Unknown must be declared with a
        ' lower value than dotNet11.
        Assert.True(DotNetVersions.Unknown < DotNetVersions.dotNet11)
        Assert.Equal("dotNet11", DotNetVersions.dotNet11.ToString())
    End Sub

End Class
