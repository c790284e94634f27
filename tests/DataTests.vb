Imports DotNetNuke.Framework.Providers
Imports ValneLix.Modules.CLinks
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DataTests
    <Fact>
    Public Sub LinksAreAddedReadUpdatedAndDeleted()
        Dim provider As DataProvider = DataProvider.Instance()
        Dim id As Integer = NewModule()
        ' The links are added out of order: second gets ViewOrder 2 and category 1002 (Tools), and
        ' first gets ViewOrder 1 and category 1001 (News), both categories stored by NewModule.
        Dim second As Integer = provider.AddCLink(id, 1002, "5", "Tools B", "http://b.test/", "", 2, "b")
        Dim first As Integer = provider.AddCLink(id, 1001, "5", "News A", "http://a.test/", "a.png", 1, "a")
        Dim links As ArrayList = New CLinkController().GetCLinks(id)
        ' GetCLinks returns first ahead of second although first was added later, so the read
        ' order is not the insertion order.
        Assert.Equal({first, second}, links.Cast(Of CLinkInfo).Select(Function(l) l.ItemID))
        Assert.Equal({"News", "Tools"}, links.Cast(Of CLinkInfo).Select(Function(l) l.CategoryName))

        ' Category 0 names no stored category, so CategoryName is read back as an empty string
        ' rather than DBNull, and CreatedByUser becomes 6.
        provider.UpdateCLink(second, 0, "6", "Tools C", "http://c.test/", "c.png", 3, "c")
        Using reader As IDataReader = provider.GetCLink(second, id)
            Assert.True(reader.Read())
            Assert.Equal({"", "6", "Tools C", "http://c.test/", "c.png", "c"}, {reader("CategoryName"), reader("CreatedByUser"), reader("Title"), reader("Url"), reader("ImageUrl"), reader("Description")})
            Assert.Equal(3, reader("ViewOrder"))
        End Using
        ' GetCLink also matches on the module, so the right item under another module id gives no
        ' row.
        Using reader As IDataReader = provider.GetCLink(second, id + 1)
            Assert.False(reader.Read())
        End Using

        provider.DeleteCLink(first)
        Assert.Equal({second}, New CLinkController().GetCLinks(id).Cast(Of CLinkInfo).Select(Function(l) l.ItemID))
    End Sub

    <Fact>
    Public Sub ProcedureNamesTakeTheOwnerWithADotAndTheQualifierWithAnUnderscore()
        ' These are the cached configuration's own attributes, so a change reaches every new
        ' SqlDataProvider; this relies on the tests not running in parallel, as the assembly
        ' attribute above sets.
        Dim attributes As Specialized.NameValueCollection = CType(ProviderConfiguration.GetProviderConfiguration("data").Providers("SqlDataProvider"), Provider).Attributes
        Assert.Equal({"public.", ""}, {New SqlDataProvider().DatabaseOwner, New SqlDataProvider().ObjectQualifier})
        Try
            attributes("databaseOwner") = "dbo"
            attributes("objectQualifier") = "dnn"
            ' A missing dot is appended to the owner and a missing underscore to the qualifier;
            ' the next case shows that values already ending in them are not doubled.
            Assert.Equal({"dbo.", "dnn_"}, {New SqlDataProvider().DatabaseOwner, New SqlDataProvider().ObjectQualifier})
            attributes("databaseOwner") = "dbo."
            attributes("objectQualifier") = "dnn_"
            Assert.Equal({"dbo.", "dnn_"}, {New SqlDataProvider().DatabaseOwner, New SqlDataProvider().ObjectQualifier})
        Finally
            ' The defaults are put back so that later tests build procedure names with the owner
            ' public. and no qualifier.
            attributes("databaseOwner") = "public"
            attributes("objectQualifier") = ""
        End Try
    End Sub
End Class
