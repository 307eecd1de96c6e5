''' <summary>
''' Checks how GardelixLicMain reports each call through LastError and LastInfo. The Hasp class here
''' answers every call with HaspNotFound, so each key query returns an empty result and leaves
''' either that status name (Refusal) or the method's own message in LastError. The file writers and
''' the V2C checks work without a key: the tests confirm that they write or refuse, and the order in
''' which the checks run.
''' </summary>
Public Class GardelixLicMainTests

    <Fact>
    Public Sub HostFingerPrintIsRefusedWithoutALicenceHost()
        Dim oLic As New GardelixLicMain
        Assert.Equal("", oLic.GetHostFingerPrintInfoC2V())
        ' Refusal is the name of HaspStatus.HaspNotFound, so LastError holds the status name
        ' itself rather than a message of the library's own.
        Assert.Equal(Refusal, oLic.LastError)
    End Sub

    <Fact>
    Public Sub WriteHostFingerPrintInfoToFileC2V_ReplacesTheFileAndRefusesBlanks()
        Dim oLic As New GardelixLicMain
        Dim sFile As String = TempPath("host.c2v")
        ' The old text is longer than "<c2v/>", so any tail left behind by writing over the file
        ' in place would show up in the read below.
        IO.File.WriteAllText(sFile, "an older and longer fingerprint")
        oLic.WriteHostFingerPrintInfoToFileC2V("<c2v/>", sFile)
        Assert.Equal("", oLic.LastError)
        Assert.Equal("<c2v/>", IO.File.ReadAllText(sFile))

        ' The file is deleted first, so the Exists check below proves that a blank fingerprint
        ' creates no file.
        IO.File.Delete(sFile)
        ' Text made only of spaces counts as blank, just as an empty string does.
        oLic.WriteHostFingerPrintInfoToFileC2V("  ", sFile)
        Assert.Equal("FingerPrintInfo Blank", oLic.LastError)
        Assert.False(IO.File.Exists(sFile))
        oLic.WriteHostFingerPrintInfoToFileC2V("<c2v/>", " ")
        Assert.Equal("FingerPrintFile Blank", oLic.LastError)
        Assert.False(IO.File.Exists(" "))
    End Sub

    <Fact>
    Public Sub UpdateInfoC2VIsRefusedWithoutALicenceHost()
        Dim oLic As New GardelixLicMain
        Assert.Equal("", oLic.GetCustomerToVendorUpdateInfoC2V())
        Assert.Equal(Refusal, oLic.LastError)
        ' The overload that takes a product id is refused in the same way.
        Assert.Equal("", oLic.GetCustomerToVendorUpdateInfoC2V("123"))
        Assert.Equal(Refusal, oLic.LastError)
    End Sub

    <Fact>
    Public Sub WriteCustomerToVendorUpdateInfoC2VToFileC2V_WritesTheTextAndRefusesBlanks()
        Dim oLic As New GardelixLicMain
        Dim sFile As String = TempPath("update.c2v")
        oLic.WriteCustomerToVendorUpdateInfoC2VToFileC2V("<c2v>update</c2v>", sFile)
        Assert.Equal("", oLic.LastError)
        Assert.Equal("<c2v>update</c2v>", IO.File.ReadAllText(sFile))
        oLic.WriteCustomerToVendorUpdateInfoC2VToFileC2V(" ", sFile)
        Assert.Equal("C2VInfo Blank", oLic.LastError)
        oLic.WriteCustomerToVendorUpdateInfoC2VToFileC2V("<c2v/>", "")
        Assert.Equal("C2VFile Blank", oLic.LastError)
        ' Neither blank call touched the file written first.
        Assert.Equal("<c2v>update</c2v>", IO.File.ReadAllText(sFile))
    End Sub

    <Fact>
    Public Sub ApplyingAV2CFileChecksTheFileBeforeTheUpdate()
        Dim oLic As New GardelixLicMain
        Dim sMissing As String = TempPath("missing.v2c")
        ' The checks run in order: existence, then extension, then content. A missing file is
        ' reported before its ".v2c" extension is even looked at.
        oLic.Impliment_V2C_file(sMissing)
        Assert.Equal("V2C File not found", oLic.LastError)

        Dim sText As String = TempPath("licence.txt")
        IO.File.WriteAllText(sText, "<v2c/>")
        oLic.Impliment_V2C_file(sText)
        Assert.Equal("Invalid V2C File extension", oLic.LastError)

        Dim sEmpty As String = TempPath("empty.v2c")
        IO.File.WriteAllText(sEmpty, "")
        oLic.Impliment_V2C_file(sEmpty)
        ' An empty V2C file ends the call quietly: both LastError and LastInfo stay empty, and no
        ' refusal is recorded.
        Assert.Equal("", oLic.LastError)
        Assert.Equal("", oLic.LastInfo)

        ' The upper-case ".V2C" extension passes the extension check, so that check ignores case,
        ' and the text then reaches the update, which is refused.
        Dim sV2C As String = TempPath("update.V2C")
        IO.File.WriteAllText(sV2C, "<v2c/>")
        oLic.Impliment_V2C_file(sV2C)
        Assert.Equal(Refusal, oLic.LastError)
        Assert.Equal("", oLic.LastInfo)
    End Sub

    <Fact>
    Public Sub FeatureCheckIsRefusedWithoutALicenceHost()
        Dim oLic As New GardelixLicMain
        Assert.False(oLic.IsFeatureExists(5))
        Assert.Equal(Refusal, oLic.LastError)
    End Sub

    <Fact>
    Public Sub KeyMemoryIsNotReachedWithoutALogin()
        Dim oLic As New GardelixLicMain
        Assert.Equal("", oLic.GetMemoryInfo())
        ' The memory calls report "Login failed" instead of the status name, and both overloads
        ' behave the same way.
        Assert.Equal("Login failed", oLic.LastError)
        Assert.Equal("", oLic.GetMemoryInfo("123"))
        Assert.Equal("Login failed", oLic.LastError)
        oLic.WriteMemoryInfo("abc")
        Assert.Equal("Login failed", oLic.LastError)
        ' No write is reported as successful when the login fails.
        Assert.NotEqual("Memory Write Success", oLic.LastInfo)
        oLic.WriteMemoryInfo("abc", "123")
        Assert.Equal("Login failed", oLic.LastError)
        Assert.NotEqual("Memory Write Success", oLic.LastInfo)
    End Sub

    <Fact>
    Public Sub InfoQueriesGiveTheirOwnMessagesWhenRefused()
        Dim oLic As New GardelixLicMain
        ' Each query reports its own message, and both licence-status queries share one message.
        Assert.Equal("", oLic.GetProductXmlString(GardelixScopes.LocalScope))
        Assert.Equal("Unable to get product info", oLic.LastError)
        Assert.Equal("", oLic.GetFeatureXmlString(GardelixScopes.LocalScope))
        Assert.Equal("Unable to get feature info", oLic.LastError)
        Assert.Equal("", oLic.GetLicenseStatusInfoXml(GardelixScopes.LocalScope))
        Assert.Equal("Unable to get License Status info", oLic.LastError)
        Assert.Equal("", oLic.GetLicenseStatusInfoXmlV2(GardelixScopes.LocalScope))
        Assert.Equal("Unable to get License Status info", oLic.LastError)
    End Sub

    <Fact>
    Public Sub KeyIdOfAProductIsRefusedWithoutALicenceHost()
        Dim oLic As New GardelixLicMain
        Assert.Equal("", oLic.GetProductHaspIDFromProductID("4"))
        Assert.Equal("Unable to get hasp Id info", oLic.LastError)
    End Sub

    <Fact>
    Public Sub ListsFromTheLicencesAreEmptiedWhenTheQueryIsRefused()
        Dim oLic As New GardelixLicMain
        Dim oProducts As New GardelixProductList
        ' The list is filled first, so the zero count below proves that a refused query empties
        ' the list instead of leaving the old entries in it.
        oProducts.AddProduct(New GardelixProduct("4", "111", "Four"))
        oLic.FillProductList(oProducts)
        Assert.Equal(0, oProducts.ListCount)
        ' Both fills report the licence-status message, not a product or feature message.
        Assert.Equal("Unable to get License Status info", oLic.LastError)

        Dim oFeatures As New GardelixProductFeatureList
        oFeatures.AddListItem(New GardelixProductFeatureItem("4", "111", "Four", "5", "Perpetual"))
        oLic.FillProductFeatureList(oFeatures)
        Assert.Equal(0, oFeatures.ListCount)
        Assert.Equal("Unable to get License Status info", oLic.LastError)

        ' With no licence data, the lookups by product id and by key id are both False.
        Assert.False(oLic.IsProductIdExists("4"))
        Assert.False(oLic.IsProductHaspIDExists("111"))
    End Sub

End Class
