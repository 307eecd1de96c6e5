''' <summary>
''' Checks that the product, product-feature and key/value-group lists store copies: changes made
''' after adding an object do not reach it. It also checks that reading at a bad index, or by an
''' unknown id, resets the output object to empty, and that product lookups trim spaces and ignore
''' case. The scope strings must parse as haspscope XML.
''' </summary>
Public Class ListAndScopeTests

    <Fact>
    Public Sub ProductListStoresCopiesAndFindsProductsTrimmedIgnoringCase()
        Dim oList As New GardelixProductList
        Dim oProduct As New GardelixProduct("4", "111", "Four")
        oList.AddProduct(oProduct)
        ' The rename after AddProduct does not reach the stored product, which still reads "Four"
        ' below.
        oProduct.ProductName = "Changed"

        Dim oOut As New GardelixProduct
        oList.GetProduct(0, oOut)
        Assert.Equal("Four", oOut.ProductName)
        ' Index 1 is past the end, so oOut is reset to empty rather than keeping the values from
        ' index 0.
        oList.GetProduct(1, oOut)
        Assert.Equal("", oOut.ProductId)
        oList.GetProduct("4", oOut)
        Assert.Equal("111", oOut.ProductKeyId)
        oList.GetProduct("9", oOut)
        Assert.Equal("", oOut.ProductKeyId)

        Assert.True(oList.IsProductIdExists(" 4 "))
        Assert.True(oList.IsProductKeyIdExists("111 "))
        ' Product name lookups ignore case and trim spaces, unlike the session-key lookups in
        ' GardelixLoginMgr.
        Assert.True(oList.IsProductNameExists(" FOUR"))
        ' "Changed" was applied only to the caller's copy, so the list does not find it.
        Assert.False(oList.IsProductNameExists("Changed"))
    End Sub

    <Fact>
    Public Sub ProductFeatureListStoresCopies()
        Dim oList As New GardelixProductFeatureList
        Dim oItem As New GardelixProductFeatureItem("4", "111", "Four", "5", "Perpetual")
        oList.AddListItem(oItem)
        oItem.FeatureId = "6"

        Dim oOut As New GardelixProductFeatureItem
        oList.GetListItem(0, oOut)
        Assert.Equal("5", oOut.FeatureId)
        Assert.Equal("Perpetual", oOut.FeatureLicense)
        oList.GetListItem(1, oOut)
        Assert.Equal("", oOut.FeatureId)
    End Sub

    <Fact>
    Public Sub KeyValGroupListStoresCopies()
        Dim oList As New GardelixKeyValGroupList
        Dim oGroup As New GardelixKeyValGroup
        oGroup.GroupItemName = "Feature"
        oGroup.AddKeyValItem(New GardelixKeyValItem("id", "5"))
        oList.AddKeyValGroup(oGroup)
        oGroup.GroupItemName = "Changed"
        ' The renamed group and its added item stay outside the list, so the stored group keeps
        ' one item.
        oGroup.AddKeyValItem(New GardelixKeyValItem("license", "trial"))

        Dim oOut As New GardelixKeyValGroup
        oList.GetKeyValGroup(0, oOut)
        Assert.Equal("Feature", oOut.GroupItemName)
        Assert.Equal(1, oOut.KeyValItemCount)
        oList.GetKeyValGroup(1, oOut)
        Assert.Equal("", oOut.GroupItemName)
        Assert.Equal(0, oOut.KeyValItemCount)
    End Sub

    <Fact>
    Public Sub ScopesAreXml()
        Dim oXml As New XmlDocument
        ' The product id passed in appears as the product's id attribute, next to a localhost
        ' licence manager.
        oXml.LoadXml(GardelixScopes.LocalScopeWithProductId("4"))
        Assert.Equal("4", oXml.SelectSingleNode("/haspscope/product/@id").Value)
        Assert.Equal("localhost", oXml.SelectSingleNode("/haspscope/license_manager/@hostname").Value)
        oXml.LoadXml(GardelixScopes.LocalScope)
        Assert.Equal("localhost", oXml.SelectSingleNode("/haspscope/license_manager/@hostname").Value)
        oXml.LoadXml(GardelixScopes.DefaultScope)
        Assert.Equal("haspscope", oXml.DocumentElement.Name)
    End Sub

End Class
