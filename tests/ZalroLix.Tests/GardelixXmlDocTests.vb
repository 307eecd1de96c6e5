''' <summary>
''' Checks how GardelixXmlDoc loads XML from a string or a file and reads values from it. It looks
''' up a value in the named attribute, falling back to the element's text, and turns answers shaped
''' by the query formats into key/value groups. A failed load drops the earlier document entirely.
''' The fill methods append to the list they are given.
''' </summary>
Public Class GardelixXmlDocTests

    ''' <summary>
    ''' Builds the group name followed by " key=value" for each item, giving for example "Feature
    ''' id=1 license=perpetual".
    ''' </summary>
    Private Shared Function GroupText(ByVal oList As GardelixKeyValGroupList, ByVal iIndex As Integer) As String
        Dim oGroup As New GardelixKeyValGroup
        Dim oItem As New GardelixKeyValItem
        oList.GetKeyValGroup(iIndex, oGroup)
        Dim sText As String = oGroup.GroupItemName
        For iX As Integer = 0 To oGroup.KeyValItemCount - 1
            oGroup.GetKeyValItem(iX, oItem)
            sText &= " " & oItem.Key & "=" & oItem.Value
        Next
        Return sText
    End Function

    <Fact>
    Public Sub ValuesComeFromTheAttributeOrElseTheElement()
        Dim oDoc As New GardelixXmlDoc
        oDoc.LoadXmlDataFromString("<root><key id=""7"">x</key></root>")
        Assert.True(oDoc.IsDataLoaded)
        ' The "id" attribute exists, so its value "7" is used and the text "x" is ignored.
        Assert.Equal("7", oDoc.GetElementValue("key", "id"))

        Dim sFile As String = TempPath("data.xml")
        IO.File.WriteAllText(sFile, "<root><group><key>42</key></group></root>")
        oDoc.LoadXmlDataFromFile(sFile)
        Assert.True(oDoc.IsDataLoaded)
        ' Without the attribute, the element's text "42" is used, even though the element is
        ' nested inside another element.
        Assert.Equal("42", oDoc.GetElementValue("key", "id"))
    End Sub

    <Fact>
    Public Sub AFailedLoadDropsTheDocumentLoadedBeforeIt()
        Dim oDoc As New GardelixXmlDoc
        ' Both a whitespace-only string and unclosed XML fail to load. After either one, the
        ' earlier good document is gone and lookups give "".
        For Each sBad As String In {"  ", "<root><key>42</key>"}
            oDoc.LoadXmlDataFromString("<root><key>42</key></root>")
            oDoc.LoadXmlDataFromString(sBad)
            Assert.False(oDoc.IsDataLoaded)
            Assert.Equal("", oDoc.GetElementValue("key", ""))
        Next
        oDoc.LoadXmlDataFromString("<root><key>42</key></root>")
        oDoc.LoadXmlDataFromFile(TempPath("missing.xml"))
        Assert.False(oDoc.IsDataLoaded)
        Assert.Equal("", oDoc.GetElementValue("key", ""))
    End Sub

    <Fact>
    Public Sub FillFeatureListAddsAGroupForEachLicenceType()
        Dim oDoc As New GardelixXmlDoc
        oDoc.LoadXmlDataFromString("<hasp_info>" &
            "<feature id=""1""><license><license_type>perpetual</license_type></license>" &
            "<license><license_type>trial</license_type></license></feature>" &
            "<feature id=""2""><license><license_type>executions</license_type></license></feature>" &
            "</hasp_info>")
        Dim oList As New GardelixKeyValGroupList
        oDoc.FillFeatureList(oList)
        ' Feature 1 has two licences, so it gives two groups. That makes three groups for two
        ' features.
        Assert.Equal(3, oList.Count)
        Assert.Equal("Feature id=1 license=perpetual", GroupText(oList, 0))
        Assert.Equal("Feature id=1 license=trial", GroupText(oList, 1))
        Assert.Equal("Feature id=2 license=executions", GroupText(oList, 2))
        oDoc.FillFeatureList(oList)
        ' A second fill appends another three groups instead of replacing the first three.
        Assert.Equal(6, oList.Count)
        Assert.Equal("Feature id=1 license=perpetual", GroupText(oList, 3))
    End Sub

    <Fact>
    Public Sub FillProductListPairsEachIdWithTheNameAfterIt()
        Dim oDoc As New GardelixXmlDoc
        ' Each id is paired with the first name after it. "Early" comes before any id and is
        ' dropped, and "Again" comes after the name already paired, so it is ignored.
        oDoc.LoadXmlDataFromString("<hasp_info>" &
            "<product><name>Early</name><id>1</id><name>One</name><name>Again</name></product>" &
            "<product><id>2</id><name>Two</name></product>" &
            "</hasp_info>")
        Dim oList As New GardelixKeyValGroupList
        oDoc.FillProductList(oList)
        Assert.Equal(2, oList.Count)
        Assert.Equal("Product id=1 Name=One", GroupText(oList, 0))
        Assert.Equal("Product id=2 Name=Two", GroupText(oList, 1))
    End Sub

    <Fact>
    Public Sub FillProducthaspIdGivesTheFirstKeyId()
        Dim oDoc As New GardelixXmlDoc
        ' The "kept" value shows that the ByRef argument is set only when a hasp id is found. With
        ' two keys, the first id, 111, is taken.
        Dim sId As String = "kept"
        oDoc.LoadXmlDataFromString("<hasp_info><hasp><id>111</id></hasp><hasp><id>222</id></hasp></hasp_info>")
        oDoc.FillProducthaspId(sId)
        Assert.Equal("111", sId)

        sId = "kept"
        oDoc.LoadXmlDataFromString("<hasp_info><product><id>4</id></product></hasp_info>")
        oDoc.FillProducthaspId(sId)
        Assert.Equal("kept", sId)
    End Sub

End Class
