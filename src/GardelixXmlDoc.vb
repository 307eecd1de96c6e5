' Wraps one XmlDocument that is loaded from a file path or from an XML string and then queried by
' case-insensitive name matching. Each load first clears the document and flags, then parses;
' parse errors are swallowed, so IsDataLoaded is the only sign that a load worked. GetElementValue
' walks the tree depth-first and returns the raw InnerXml of the first matching element or
' attribute. FillFeatureList, FillProductList and FillProducthaspId each start from the document's
' top-level nodes and pass them to a recursive search over a fixed element layout. Those searches
' append GardelixKeyValGroup entries to the caller's list or write a hasp id into a ByRef string.
' Call a load method before any query; on an empty document the queries return an empty string,
' add nothing, or leave OutVal as it was.
Imports System.Xml

Public Class GardelixXmlDoc

    ''' <summary>
    ''' Set to True when LoadXmlDataFromFile finds the path, and to False by a string load or by
    ''' InitVals.
    ''' </summary>
    Dim bXmlFile As Boolean = False
    ''' <summary>
    ''' Becomes True only when XmlDocument.Load or LoadXml finishes without throwing; InitVals
    ''' clears it at the start of every load, so a failed reload reports False even if an earlier
    ''' load worked.
    ''' </summary>
    Dim bDataLoaded As Boolean = False
    ''' <summary>
    ''' The one document every query reads; it is created once and emptied by InitVals rather than
    ''' replaced, so after a load it holds only that load's content.
    ''' </summary>
    Dim oXmlDoc As XmlDocument = New XmlDocument()

    ''' <summary>
    ''' Resets both flags and removes all child nodes of the document, giving the empty state that
    ''' the query methods treat as nothing found.
    ''' </summary>
    Private Sub InitVals()

        On Error Resume Next
        bXmlFile = False
        bDataLoaded = False
        oXmlDoc.RemoveAll()

    End Sub

    ''' <summary>
    ''' InitVals runs on a new, already empty document, so a fresh instance reports IsDataLoaded
    ''' False until a load succeeds.
    ''' </summary>
    Public Sub New()

        On Error Resume Next

        Call InitVals()

    End Sub


    ''' <summary>
    ''' Loads only when File.Exists is true for the path; for a missing path the document stays
    ''' empty and IsDataLoaded stays False, with no error raised.
    ''' </summary>
    Public Sub LoadXmlDataFromFile(ByVal XmlDocFile As String)

        On Error Resume Next
        ' Resetting before the existence check means a call with a bad path also discards whatever
        ' was loaded before.
        Call InitVals()

        If System.IO.File.Exists(XmlDocFile) Then

            bXmlFile = True
            Call LoadData(XmlDocFile, True)

        End If

    End Sub

    ''' <summary>
    ''' Parses XML text held in memory; a string that is empty or only whitespace leaves the
    ''' document cleared and IsDataLoaded False.
    ''' </summary>
    Public Sub LoadXmlDataFromString(ByVal XmlDataString As String)

        On Error Resume Next
        Call InitVals()
        If XmlDataString.Trim.Length > 0 Then

            bXmlFile = False
            Call LoadData(XmlDataString, False)
        End If

    End Sub

    ''' <summary>
    ''' Shared by both public loaders: bFmFile picks XmlDocument.Load, which takes sFmPart as a path
    ''' or URI, or LoadXml, which takes it as markup. Any exception is caught and dropped, so the
    ''' caller learns of failure only through bDataLoaded staying False.
    ''' </summary>
    Private Sub LoadData(ByVal sFmPart As String, ByVal bFmFile As Boolean)

        If sFmPart.Trim.Length > 0 Then

            If bFmFile Then
                Try
                    oXmlDoc.Load(sFmPart)
                    ' Reached only if Load returned normally; a malformed or unreadable file
                    ' throws above and skips this.
                    bDataLoaded = True
                Catch ex As Exception

                End Try
            Else
                Try
                    oXmlDoc.LoadXml(sFmPart)
                    bDataLoaded = True
                Catch ex As Exception

                End Try
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns the content of the first match for ForElement, searched case-insensitively across
    ''' all top-level nodes in order, or an empty string when ForElement is blank, nothing matches
    ''' or no document is loaded. If ForAttribute names an attribute present on the matching
    ''' element, that attribute's value is returned instead. Example: on &lt;cfg&gt;&lt;port
    ''' proto="tcp"&gt;80&lt;/port&gt;&lt;/cfg&gt;, ("PORT", "proto") gives "tcp" and ("port", "")
    ''' gives "80".
    ''' </summary>
    Public Function GetElementValue(ByVal ForElement As String, ByVal ForAttribute As String) As String

        Dim sValue As String = ""
        Dim oXmlNodes As XmlNodeList
        Dim oXmlNode As XmlNode
        Dim nIndex As Integer = 0
        Dim nCount As Integer = 0
        Dim bFound As Boolean = False
        Dim sTmpVal As String = ""

        If ForElement.Trim.Length > 0 Then

            ' The document's ChildNodes hold the root element and any declaration, comments or
            ' processing instructions beside it; each is searched in document order.
            oXmlNodes = oXmlDoc.ChildNodes()

            If oXmlNodes.Count > 0 Then

                nCount = oXmlNodes.Count - 1

                For nIndex = 0 To nCount
                    oXmlNode = oXmlNodes.Item(nIndex)

                    sTmpVal = GetItemValueFmXml(ForElement, ForAttribute, oXmlNode, bFound)

                    ' bFound is passed ByRef, so the first top-level node whose subtree holds a
                    ' match stops the loop and later top-level nodes are not searched.
                    If bFound Then Exit For

                Next

            End If

            ' sTmpVal is used only when a match was found; otherwise the empty default is
            ' returned.
            If bFound Then
                sValue = sTmpVal
            End If

        End If

        GetElementValue = sValue

    End Function

    ''' <summary>
    ''' Searches oXmlNode and its descendants depth-first in document order, signalling a hit
    ''' through the ByRef bGotValue, which also stops every enclosing loop once set. For each
    ''' element child it tries the attribute of a same-named element, then that child's own
    ''' InnerXml, then recursion into the child's children, all before moving on to the next
    ''' sibling. The returned string is meaningful only when bGotValue is True.
    ''' </summary>
    Private Function GetItemValueFmXml(ByVal sForElement As String, ByVal sForAttribute As String, ByRef oXmlNode As XmlNode, ByRef bGotValue As Boolean) As String

        Dim sValue As String = ""
        Dim sRetVal As String = ""
        On Error Resume Next
        ' Only a top-level node can match here, because child nodes are matched in the loop below
        ' before recursion, and recursion happens only for non-matching children. When a top-level
        ' node matches, its InnerXml is returned and the attribute name is ignored.
        If oXmlNode.Name.ToLower() = sForElement.ToLower Then

            ' InnerXml returns markup, not plain text: for <v>a &amp; b</v> the result is "a &amp;
            ' b", and child elements come back as tags.
            sRetVal = oXmlNode.InnerXml.ToString()

            bGotValue = True

        Else

            If oXmlNode.HasChildNodes Then

                Dim nIndex As Integer = 0
                Dim nCount As Integer = 0

                Dim oXmlChildNodes As XmlNodeList
                Dim oXmlChildNode As XmlNode
                Dim oXmlElem As XmlElement

                Dim oXmlAttribute As XmlAttribute
                Dim oXmlAttributes As XmlAttributeCollection


                oXmlChildNodes = oXmlNode.ChildNodes

                If oXmlChildNodes.Count > 0 Then

                    nCount = oXmlChildNodes.Count - 1

                    For nIndex = 0 To nCount
                        oXmlChildNode = oXmlChildNodes.Item(nIndex)

                        If Not bGotValue Then


                            If sForAttribute.Trim.Length > 0 Then

                                If oXmlChildNode.NodeType = XmlNodeType.Attribute Then


                                    oXmlAttributes = oXmlChildNode.Attributes

                                    If oXmlAttributes.Count > 0 Then

                                        Dim nIndexA As Integer = 0

                                        Dim nCountA As Integer = 0

                                        nIndexA = 0
                                        nCountA = oXmlAttributes.Count - 1

                                        For nIndexA = 0 To nCountA
                                            oXmlAttribute = oXmlAttributes.ItemOf(nIndexA)

                                            If oXmlAttribute.Name.ToLower() = sForAttribute.ToLower Then

                                                sRetVal = oXmlAttribute.InnerXml.ToString()
                                                bGotValue = True

                                            End If

                                            If bGotValue Then
                                                Exit For
                                            End If

                                        Next


                                    End If

                                End If

                            End If

                        End If

                        ' Attribute lookup runs only for element children whose name equals
                        ' sForElement ignoring case; attribute names are never blank, so a blank
                        ' sForAttribute matches nothing here and the next block returns the
                        ' element content instead.
                        If Not bGotValue Then

                            'looking for the element
                            If oXmlChildNode.NodeType = XmlNodeType.Element Then

                                oXmlElem = CType(oXmlChildNode, XmlElement)
                                If oXmlElem.Name.ToLower() = sForElement.ToLower Then

                                    oXmlAttributes = oXmlChildNode.Attributes

                                    If oXmlAttributes.Count > 0 Then

                                        Dim nIndexA As Integer = 0

                                        Dim nCountA As Integer = 0

                                        nIndexA = 0
                                        nCountA = oXmlAttributes.Count - 1

                                        For nIndexA = 0 To nCountA
                                            oXmlAttribute = oXmlAttributes.ItemOf(nIndexA)

                                            ' Both sides are lowercased, so proto, PROTO and Proto
                                            ' all match; Name includes any namespace prefix, so
                                            ' p:proto would need the prefix in sForAttribute.
                                            If oXmlAttribute.Name.ToLower() = sForAttribute.ToLower Then

                                                sRetVal = oXmlAttribute.InnerXml.ToString()
                                                bGotValue = True

                                            End If

                                            If bGotValue Then
                                                Exit For
                                            End If

                                        Next

                                    End If

                                End If

                            End If


                        End If

                        ' Fallback when no attribute matched: a child with the wanted name returns
                        ' its content even if sForAttribute was given, so ("port", "missing") on
                        ' <port>80</port> yields "80" rather than an empty string.
                        If Not bGotValue Then

                            If oXmlChildNode.Name.ToLower() = sForElement.ToLower Then


                                sRetVal = oXmlChildNode.InnerXml.ToString()
                                bGotValue = True
                            Else


                                If oXmlChildNode.HasChildNodes Then

                                    ' The recursive call updates bGotValue through ByRef; when it
                                    ' finds nothing it returns an empty string, which is harmless
                                    ' because sRetVal is used only once bGotValue is True.
                                    sRetVal = GetItemValueFmXml(sForElement, sForAttribute, oXmlChildNode, bGotValue)

                                End If


                            End If

                        End If
                        ' Stops at the first hit; bGotValue may have been set deep inside the
                        ' recursion above.
                        If bGotValue Then Exit For

                    Next

                End If

            End If

        End If

        ' Returns an empty string unless a match was recorded in this call or in a recursion below
        ' it.
        If bGotValue Then
            sValue = sRetVal
        End If

        GetItemValueFmXml = sValue

    End Function

    ''' <summary>
    ''' True only after the most recent load parsed without error; the query methods do not check it
    ''' themselves.
    ''' </summary>
    Public ReadOnly Property IsDataLoaded As Boolean
        Get
            IsDataLoaded = bDataLoaded
        End Get
    End Property

    ''' <summary>
    ''' Appends one "Feature" group to KeyValGrp for each license_type found, scanning every
    ''' top-level node in order; the list is not cleared here.
    ''' </summary>
    Public Sub FillFeatureList(ByRef KeyValGrp As GardelixKeyValGroupList)
        Dim oXmlNodes As XmlNodeList
        Dim oXmlNode As XmlNode
        Dim nIndex As Integer = 0
        Dim nCount As Integer = 0

        oXmlNodes = oXmlDoc.ChildNodes()
        If oXmlNodes.Count > 0 Then

            nCount = oXmlNodes.Count - 1

            For nIndex = 0 To nCount
                oXmlNode = oXmlNodes.Item(nIndex)

                SearchFeature(oXmlNode, KeyValGrp)

            Next

        End If

    End Sub

    Private Sub SearchFeature(ByRef oXmlNode As XmlNode, ByRef KeyValGrp As GardelixKeyValGroupList)

        On Error Resume Next
        Dim sFeatureElem As String
        Dim sLicsenceElem As String
        Dim sLicsenceTypeElem As String
        Dim sIdAttr As String
        Dim sFeatureId As String = ""
        Dim sFeatureLicsence As String = ""
        ' A single group object is created per call and reused: ClearData and new AddKeyValItem
        ' calls refill it before each AddKeyValGroup, so each hand-off carries the current id and
        ' license.
        Dim oLicItem As GardelixKeyValGroup = New GardelixKeyValGroup

        sFeatureElem = "feature"
        sLicsenceElem = "license"
        sLicsenceTypeElem = "license_type"
        sIdAttr = "id"

        If oXmlNode.HasChildNodes Then

            Dim nIndexL1 As Integer = 0
            Dim nCountL1 As Integer = 0

            Dim oXmlChildNodesL1 As XmlNodeList
            Dim oXmlChildNodeL1 As XmlNode
            Dim oXmlElemL1 As XmlElement
            Dim oXmlAttributeL1 As XmlAttribute
            Dim oXmlAttributesL1 As XmlAttributeCollection


            oXmlChildNodesL1 = oXmlNode.ChildNodes

            If oXmlChildNodesL1.Count > 0 Then

                nCountL1 = oXmlChildNodesL1.Count - 1

                For nIndexL1 = 0 To nCountL1

                    oXmlChildNodeL1 = oXmlChildNodesL1.Item(nIndexL1)

                    'looking for the feature
                    If oXmlChildNodeL1.NodeType = XmlNodeType.Element Then

                        oXmlElemL1 = CType(oXmlChildNodeL1, XmlElement)
                        ' Only elements named feature that are direct children of the node passed
                        ' in are read. Other element children are not descended into; only
                        ' non-element children are recursed into, by the Else below. So features
                        ' must sit directly under a top-level node.
                        If oXmlElemL1.Name.ToLower() = sFeatureElem.ToLower Then


                            oXmlAttributesL1 = oXmlChildNodeL1.Attributes

                            If oXmlAttributesL1.Count > 0 Then

                                Dim nIndexA As Integer = 0

                                Dim nCountA As Integer = 0

                                nIndexA = 0
                                nCountA = oXmlAttributesL1.Count - 1

                                For nIndexA = 0 To nCountA
                                    oXmlAttributeL1 = oXmlAttributesL1.ItemOf(nIndexA)

                                    ' The license scan sits inside this match, so the feature's id
                                    ' is known before any group is built; the comparison ignores
                                    ' case, so ID and Id also count.
                                    If oXmlAttributeL1.Name.ToLower() = sIdAttr.ToLower Then

                                        sFeatureId = oXmlAttributeL1.InnerXml.ToString()


                                        Dim oXmlChildNodesL2 As XmlNodeList
                                        Dim oXmlChildNodeL2 As XmlNode
                                        Dim oXmlElemL2 As XmlElement
                                        Dim nIndexL2 As Integer = 0
                                        Dim nCountL2 As Integer = 0

                                        oXmlChildNodesL2 = oXmlChildNodeL1.ChildNodes

                                        If oXmlChildNodesL2.Count > 0 Then

                                            nCountL2 = oXmlChildNodesL2.Count - 1

                                            For nIndexL2 = 0 To nCountL2
                                                oXmlChildNodeL2 = oXmlChildNodesL2.Item(nIndexL2)


                                                If oXmlChildNodeL2.NodeType = XmlNodeType.Element Then

                                                    oXmlElemL2 = CType(oXmlChildNodeL2, XmlElement)
                                                    ' Only license elements that are direct children of
                                                    ' the feature are read; a license_type placed
                                                    ' directly under the feature is ignored.
                                                    If oXmlElemL2.Name.ToLower() = sLicsenceElem.ToLower Then


                                                        If oXmlChildNodeL2.HasChildNodes Then

                                                            Dim oXmlChildNodesL3 As XmlNodeList
                                                            Dim oXmlChildNodeL3 As XmlNode
                                                            Dim oXmlElemL3 As XmlElement
                                                            Dim nIndexL3 As Integer = 0
                                                            Dim nCountL3 As Integer = 0

                                                            oXmlChildNodesL3 = oXmlChildNodeL2.ChildNodes

                                                            If oXmlChildNodesL3.Count > 0 Then

                                                                nCountL3 = oXmlChildNodesL3.Count - 1

                                                                For nIndexL3 = 0 To nCountL3
                                                                    oXmlChildNodeL3 = oXmlChildNodesL3.Item(nIndexL3)


                                                                    If oXmlChildNodeL3.NodeType = XmlNodeType.Element Then

                                                                        oXmlElemL3 = CType(oXmlChildNodeL3, XmlElement)
                                                                        If oXmlElemL3.Name.ToLower() = sLicsenceTypeElem.ToLower Then

                                                                            ' InnerXml keeps markup, so a license_type holding
                                                                            ' child elements or escaped characters is stored as
                                                                            ' raw XML text.
                                                                            sFeatureLicsence = oXmlElemL3.InnerXml.ToString()

                                                                            'this is a licensefeature
                                                                            oLicItem.ClearData()
                                                                            ' Each group holds exactly two items, keyed "id" and
                                                                            ' "license", under the group name "Feature".
                                                                            oLicItem.GroupItemName = "Feature"
                                                                            oLicItem.AddKeyValItem(New GardelixKeyValItem("id", sFeatureId))
                                                                            oLicItem.AddKeyValItem(New GardelixKeyValItem("license", sFeatureLicsence))
                                                                            KeyValGrp.AddKeyValGroup(oLicItem)

                                                                        End If

                                                                    End If

                                                                Next


                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            Next


                                        End If

                                    End If

                                Next

                            End If

                        End If

                    Else

                        ' Non-element children such as text or comments are passed back to
                        ' SearchFeature, which looks only at nodes that have children, so
                        ' childless ones end the recursion at once.
                        SearchFeature(oXmlChildNodeL1, KeyValGrp)

                    End If

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same top-level walk as FillFeatureList, but it collects "Product" groups from product
    ''' elements into KeyValGrp without clearing the list.
    ''' </summary>
    Public Sub FillProductList(ByRef KeyValGrp As GardelixKeyValGroupList)
        Dim oXmlNodes As XmlNodeList
        Dim oXmlNode As XmlNode
        Dim nIndex As Integer = 0
        Dim nCount As Integer = 0

        oXmlNodes = oXmlDoc.ChildNodes()
        If oXmlNodes.Count > 0 Then

            nCount = oXmlNodes.Count - 1

            For nIndex = 0 To nCount
                oXmlNode = oXmlNodes.Item(nIndex)

                SearchProduct(oXmlNode, KeyValGrp)

            Next

        End If
    End Sub


    ''' <summary>
    ''' Reads product elements that are direct children of the given node and pairs each id child
    ''' with the next Name child after it. Both tags compare case-insensitively, so name and NAME
    ''' also work. Other element children are not descended into; only non-element children are
    ''' recursed into.
    ''' </summary>
    Private Sub SearchProduct(ByRef oXmlNode As XmlNode, ByRef KeyValGrp As GardelixKeyValGroupList)

        On Error Resume Next
        Dim sProductElem As String
        Dim sProductIdElem As String
        Dim sProductNameElem As String
        Dim sProdId As String = ""
        Dim sProdName As String = ""
        ' One group object is reused for every product pair, cleared and refilled before each
        ' AddKeyValGroup call.
        Dim oProdItem As GardelixKeyValGroup = New GardelixKeyValGroup

        sProductElem = "product"
        sProductIdElem = "id"
        sProductNameElem = "Name"

        If oXmlNode.HasChildNodes Then

            Dim nIndexL1 As Integer = 0
            Dim nCountL1 As Integer = 0

            Dim oXmlChildNodesL1 As XmlNodeList
            Dim oXmlChildNodeL1 As XmlNode
            Dim oXmlElemL1 As XmlElement

            oXmlChildNodesL1 = oXmlNode.ChildNodes

            If oXmlChildNodesL1.Count > 0 Then

                nCountL1 = oXmlChildNodesL1.Count - 1

                For nIndexL1 = 0 To nCountL1

                    oXmlChildNodeL1 = oXmlChildNodesL1.Item(nIndexL1)

                    'looking for the product
                    If oXmlChildNodeL1.NodeType = XmlNodeType.Element Then

                        oXmlElemL1 = CType(oXmlChildNodeL1, XmlElement)
                        If oXmlElemL1.Name.ToLower() = sProductElem.ToLower Then


                            Dim nSearchIndex As Integer = 0
                            Dim nSearchCount As Integer = 0
                            ' Declared with an initializer inside the product branch, so it is
                            ' reset to False for each product element; an id left over from one
                            ' product cannot pair with a Name in the next.
                            Dim bGotProdDet As Boolean = False
                            Dim oXmlSearchNodes As XmlNodeList
                            Dim oXmlSearchNode As XmlNode
                            Dim oXmlSearchElem As XmlElement


                            oXmlSearchNodes = oXmlChildNodeL1.ChildNodes
                            If oXmlSearchNodes.Count > 0 Then

                                nSearchCount = oXmlSearchNodes.Count - 1
                                For nSearchIndex = 0 To nSearchCount

                                    oXmlSearchNode = oXmlSearchNodes.Item(nSearchIndex)
                                    'looking for the product id 
                                    If oXmlSearchNode.NodeType = XmlNodeType.Element Then
                                        oXmlSearchElem = CType(oXmlSearchNode, XmlElement)

                                        ' A later id overwrites an earlier unpaired one: id 3, id
                                        ' 4, Name X gives the single group (4, X).
                                        If oXmlSearchElem.Name.ToLower() = sProductIdElem.ToLower Then
                                            sProdId = oXmlSearchElem.InnerXml.ToString()
                                            bGotProdDet = True

                                        End If

                                        ' Example:
                                        ' <product><id>3</id><Name>X</Name><id>4</id><name>Y</name></product>
                                        ' adds (3, X) and (4, Y); a Name that comes before any id
                                        ' is skipped.
                                        If bGotProdDet Then
                                            If oXmlSearchElem.Name.ToLower() = sProductNameElem.ToLower Then
                                                sProdName = oXmlSearchElem.InnerXml.ToString()

                                                oProdItem.ClearData()
                                                oProdItem.GroupItemName = "Product"
                                                oProdItem.AddKeyValItem(New GardelixKeyValItem("id", sProdId))
                                                oProdItem.AddKeyValItem(New GardelixKeyValItem("Name", sProdName))
                                                KeyValGrp.AddKeyValGroup(oProdItem)

                                                ' Clearing after each emit means every group needs
                                                ' its own preceding id; a second Name after a single
                                                ' id produces nothing.
                                                bGotProdDet = False
                                                sProdId = ""
                                                sProdName = ""


                                            End If


                                        End If


                                    End If


                                Next

                            End If

                        End If


                    Else

                        ' As in SearchFeature, only non-element children are recursed into;
                        ' element children other than product are not searched.
                        SearchProduct(oXmlChildNodeL1, KeyValGrp)

                    End If

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a hasp id into OutVal by searching each top-level node; OutVal is assigned only on a
    ''' hit, so the caller's prior value survives when no hasp id exists.
    ''' </summary>
    Public Sub FillProducthaspId(ByRef OutVal As String)
        Dim oXmlNodes As XmlNodeList
        Dim oXmlNode As XmlNode
        Dim nIndex As Integer = 0
        Dim nCount As Integer = 0

        oXmlNodes = oXmlDoc.ChildNodes()
        If oXmlNodes.Count > 0 Then

            nCount = oXmlNodes.Count - 1

            For nIndex = 0 To nCount
                oXmlNode = oXmlNodes.Item(nIndex)

                SearchHaspId(oXmlNode, OutVal)

            Next

        End If

    End Sub

    ''' <summary>
    ''' Looks for hasp elements that are direct children of the given node and takes the InnerXml of
    ''' the first id element inside one. Example:
    ''' &lt;root&gt;&lt;hasp&gt;&lt;id&gt;12&lt;/id&gt;&lt;/hasp&gt;&lt;/root&gt; sets OutVal to
    ''' "12". A hasp without an id lets the scan move on to later siblings.
    ''' </summary>
    Private Sub SearchHaspId(ByRef oXmlNode As XmlNode, ByRef OutVal As String)

        On Error Resume Next
        Dim sHaspElem As String
        Dim sHaspIdElem As String
        Dim sHaspId As String = ""
        Dim bFound As Boolean = False

        sHaspElem = "hasp"
        sHaspIdElem = "id"

        If oXmlNode.HasChildNodes Then

            Dim nIndexL1 As Integer = 0
            Dim nCountL1 As Integer = 0

            Dim oXmlChildNodesL1 As XmlNodeList
            Dim oXmlChildNodeL1 As XmlNode
            Dim oXmlElemL1 As XmlElement

            oXmlChildNodesL1 = oXmlNode.ChildNodes

            If oXmlChildNodesL1.Count > 0 Then

                nCountL1 = oXmlChildNodesL1.Count - 1

                For nIndexL1 = 0 To nCountL1

                    oXmlChildNodeL1 = oXmlChildNodesL1.Item(nIndexL1)

                    'looking for the hasp
                    If oXmlChildNodeL1.NodeType = XmlNodeType.Element Then

                        oXmlElemL1 = CType(oXmlChildNodeL1, XmlElement)
                        If oXmlElemL1.Name.ToLower() = sHaspElem.ToLower Then


                            Dim nSearchIndex As Integer = 0
                            Dim nSearchCount As Integer = 0
                            Dim oXmlSearchNodes As XmlNodeList
                            Dim oXmlSearchNode As XmlNode
                            Dim oXmlSearchElem As XmlElement


                            oXmlSearchNodes = oXmlChildNodeL1.ChildNodes
                            If oXmlSearchNodes.Count > 0 Then

                                nSearchCount = oXmlSearchNodes.Count - 1
                                For nSearchIndex = 0 To nSearchCount

                                    oXmlSearchNode = oXmlSearchNodes.Item(nSearchIndex)
                                    'looking for the hasp id 
                                    If oXmlSearchNode.NodeType = XmlNodeType.Element Then
                                        oXmlSearchElem = CType(oXmlSearchNode, XmlElement)

                                        ' The id must be a direct child element of hasp; the
                                        ' comparison ignores case.
                                        If oXmlSearchElem.Name.ToLower() = sHaspIdElem.ToLower Then
                                            sHaspId = oXmlSearchElem.InnerXml.ToString()

                                            OutVal = sHaspId

                                            bFound = True

                                        End If

                                    End If

                                    ' Stops at the first id inside this hasp so a later id in the
                                    ' same hasp cannot overwrite OutVal.
                                    If bFound Then
                                        Exit For
                                    End If

                                Next

                            End If

                        End If


                    Else
                        ' bFound is local to this call, so only a hasp found at this level ends
                        ' the loop; a hit inside the recursion below leaves it False here.
                        If Not bFound Then
                            SearchHaspId(oXmlChildNodeL1, OutVal)
                        End If

                    End If

                    ' A hit at this level ends the sibling scan, so the first hasp at this level
                    ' that carries an id wins.
                    If bFound Then
                        Exit For
                    End If

                Next

            End If

        End If

    End Sub


End Class
