''' <summary>
''' Checks how GardelixLoginMgr keeps its sessions in a list keyed by session key. Adding returns
''' the index of the first item with that key, and duplicate keys are kept. LogIn and LogOut act on
''' that first match. The login itself is refused, so the login count stays at zero. The tests also
''' cover how lookups match keys: spaces are trimmed and case is kept.
''' </summary>
Public Class GardelixLoginMgrTests

    <Fact>
    Public Sub SessionsAreKeptBySessionKeyAndTheirLoginIsRefused()
        Dim oMgr As New GardelixLoginMgr
        Assert.Equal(0, oMgr.AddNewGardelixLoginItem("4", 5, "A", "u1"))
        Assert.Equal(1, oMgr.AddNewGardelixLoginItem("4", 6, "B"))
        ' A second "A" is added as a third item, as the count of 3 shows, but the index returned
        ' is 0, the first item with that key.
        Assert.Equal(0, oMgr.AddNewGardelixLoginItem("7", 1, "A"))

        oMgr.LogIn("A")
        Dim oItem As GardelixLoginItem = oMgr.GetGardelixLoginItem(0)
        Assert.False(oItem.IsLogIn)
        Assert.Equal(Refusal, oItem.LastError)
        Assert.Equal(0, oMgr.LoginCount)
        Assert.Equal(3, oMgr.LoginItemsCount)
        ' The stale row shows that the list is cleared. Only the header row comes back, because no
        ' session is logged in.
        Dim oRows As New ArrayList From {"stale row"}
        oMgr.GetLoginArrayList(oRows)
        Assert.Equal({"LoginUserKey~LoginSessionKey~LoginUserIP~LoginFlag~ProductID~FeatureID"}, oRows.ToArray())

        oMgr.LogOut("A")
        ' LogOut marks the item as logged out and removes it. The next lookup of "A" then finds
        ' the later item, whose product is "7".
        Assert.True(oItem.IsLogOut)
        Assert.Equal(2, oMgr.LoginItemsCount)
        Assert.Equal("7", oMgr.GetGardelixLoginItem("A").ProductId)
        oMgr.RemoveLoginItem("B")
        Assert.Equal(-1, oMgr.LoginItemIndex("B"))
        oMgr.ClearLoginItems()
        Assert.Equal(0, oMgr.LoginItemsCount)
    End Sub

    <Fact>
    Public Sub LookupsTrimBothKeysAndKeepCase()
        Dim oMgr As New GardelixLoginMgr
        oMgr.AddNewGardelixLoginItem("4", 5, "A")
        ' " A " is trimmed and matches "A", but "a" does not, so matching is case-sensitive.
        Assert.Equal(0, oMgr.GetGardelixLoginItemIndex(" A "))
        Assert.Same(oMgr.GetGardelixLoginItem(0), oMgr.GetGardelixLoginItem(" A "))
        Assert.Equal(-1, oMgr.GetGardelixLoginItemIndex("a"))
        Assert.Null(oMgr.GetGardelixLoginItem("a"))
        ' An index past the end, or below zero, gives Nothing rather than an error.
        Assert.Null(oMgr.GetGardelixLoginItem(1))
        Assert.Null(oMgr.GetGardelixLoginItem(-1))
    End Sub

    <Fact>
    Public Sub LoginOfAnItemWithoutAProductIsRefused()
        Dim oItem As New GardelixLoginItem("", 5)
        oItem.Login()
        Assert.False(oItem.IsLogIn)
        ' An empty product id is rejected with its own message, so no key status appears.
        Assert.Equal("Invalid ProductId/FeatureId specification", oItem.LastError)
    End Sub

End Class
