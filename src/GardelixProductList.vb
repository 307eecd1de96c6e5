' Keeps a list of products and answers lookups by product id, key id or name, matched without
' regard to case after trimming. Products are copied in when added and copied into the caller's
' object when read through AssignProductDetail, so the list keeps its own objects. One private
' search, GetIndex, serves every lookup and returns the first matching position or -1.
Imports System.Collections

#Region "Class  GardelixProductList"
Public Class GardelixProductList
    Dim AL_PRDLIST As ArrayList
    Public Sub New()
        On Error Resume Next
        AL_PRDLIST = New ArrayList
    End Sub

    Public Sub ClearData()
        On Error Resume Next
        AL_PRDLIST.Clear()
    End Sub

    Public ReadOnly Property ListCount() As Integer
        Get
            Dim iC As Integer = 0
            On Error Resume Next
            If AL_PRDLIST.Count <= 0 Then GoTo done
            iC = AL_PRDLIST.Count
done:
            Return iC
        End Get
    End Property

    ''' <summary>
    ''' Adds a new product built from the argument's id, key id, HASP id type and name. Nothing is
    ''' added when GetIndex with PRDID finds an entry whose ProductId matches the argument's
    ''' ProductHaspId.
    ''' </summary>
    Public Sub AddProduct(ByVal oGardelixProduct As GardelixProduct)
        On Error Resume Next
        Dim iIndex As Integer = -1
        iIndex = GetIndex(oGardelixProduct.ProductHaspId, "PRDID")
        If iIndex <> -1 Then
            GoTo ok
        Else
            AL_PRDLIST.Add(New GardelixProduct(oGardelixProduct.ProductId, _
                                        oGardelixProduct.ProductKeyId, _
                                        oGardelixProduct.ProductHaspIdType, _
                                        oGardelixProduct.ProductName))
        End If
ok:
    End Sub

    ''' <summary>
    ''' Reads by position. The caller's object is cleared first and stays cleared for an empty list
    ''' or for an index outside 0 to ListCount-1.
    ''' </summary>
    Public Sub GetProduct(ByVal Index As Integer, ByRef oGardelixProduct As GardelixProduct)
        Dim iC As Integer = 0
        On Error Resume Next
        oGardelixProduct.ClearData()
        iC = ListCount
        If iC <= 0 Then Exit Sub
        If Index >= 0 And Index < iC Then
            Dim oSRCprd As New GardelixProduct
            oSRCprd = DirectCast(AL_PRDLIST(Index), GardelixProduct)
            Call AssignProductDetail(oSRCprd, oGardelixProduct)
        End If
    End Sub

    ''' <summary>
    ''' Clears the destination, then copies the id, key id, name and HASP id type from the stored
    ''' product.
    ''' </summary>
    Private Sub AssignProductDetail(ByRef oSRCprd As GardelixProduct, ByRef oDSTprd As GardelixProduct)
        On Error Resume Next
        oDSTprd.ClearData()
        oDSTprd.ProductId = oSRCprd.ProductId
        oDSTprd.ProductKeyId = oSRCprd.ProductKeyId
        oDSTprd.ProductName = oSRCprd.ProductName
        oDSTprd.ProductHaspIdType = oSRCprd.ProductHaspIdType
    End Sub

    Public Function IsProductIdExists(ByVal ProductId As String) As Boolean
        Dim bExists As Boolean = False
        On Error Resume Next
        If GetIndex(ProductId, "PRDID") <> -1 Then bExists = True
        Return bExists
    End Function

    Public Function IsProductKeyIdExists(ByVal ProductKeyId As String) As Boolean
        Dim bExists As Boolean = False
        On Error Resume Next
        If GetIndex(ProductKeyId, "PRDKEY") <> -1 Then bExists = True
        Return bExists
    End Function

    Public Function IsProductNameExists(ByVal ProductName As String) As Boolean
        Dim bExists As Boolean = False
        On Error Resume Next
        If GetIndex(ProductName, "PRDNAME") <> -1 Then bExists = True
        Return bExists
    End Function

    ''' <summary>
    ''' sFindCode picks the field: PRDNAME searches names, PRDKEY searches key ids, and any other
    ''' code, PRDID included, searches product ids. The code is trimmed and compared in upper case,
    ''' so " prdkey" selects key ids. Values are trimmed and lower-cased on both sides, so "  ABC "
    ''' finds "abc". The first match is returned, and -1 otherwise.
    ''' </summary>
    Private Function GetIndex(ByVal sFindPart As String, ByVal sFindCode As String) As Integer
        Dim iIndex As Integer = -1
        Dim iI As Integer = 0
        Dim iC As Integer = 0
        On Error Resume Next
        If AL_PRDLIST.Count <= 0 Then GoTo done
        Dim oGardelixProduct As New GardelixProduct
        iC = AL_PRDLIST.Count - 1
        For iI = 0 To iC
            oGardelixProduct = DirectCast(AL_PRDLIST(iI), GardelixProduct)
            If sFindCode.Trim.ToUpper = "PRDNAME" Then
                If sFindPart.Trim.ToLower = oGardelixProduct.ProductName.Trim.ToLower Then
                    iIndex = iI
                    Exit For
                End If
            ElseIf sFindCode.Trim.ToUpper = "PRDKEY" Then
                If sFindPart.Trim.ToLower = oGardelixProduct.ProductKeyId.Trim.ToLower Then
                    iIndex = iI
                    Exit For
                End If
            Else
                If sFindPart.Trim.ToLower = oGardelixProduct.ProductId.Trim.ToLower Then
                    iIndex = iI
                    Exit For
                End If
            End If
        Next iI
done:
        Return iIndex
    End Function

    ''' <summary>
    ''' Returns the key id of the first product with that id, or an empty string when none matches.
    ''' </summary>
    Private Function GetProductKeyId(ByVal ProductId As String) As String
        Dim sPKID As String = ""
        Dim iIndex As Integer = -1
        On Error Resume Next
        iIndex = GetIndex(ProductId, "PRDID")
        If iIndex <> -1 Then
            Dim oGardelixProduct As New GardelixProduct
            oGardelixProduct = DirectCast(AL_PRDLIST(iIndex), GardelixProduct)
            sPKID = oGardelixProduct.ProductKeyId
        End If
        Return sPKID
    End Function

    ''' <summary>
    ''' Reads by product id using the same trimmed, case-insensitive match. The caller's object is
    ''' cleared first and stays cleared when no product matches.
    ''' </summary>
    Public Sub GetProduct(ByVal ProductId As String, ByRef oGardelixProduct As GardelixProduct)
        Dim iIndex As Integer = -1
        On Error Resume Next
        oGardelixProduct.ClearData()
        iIndex = GetIndex(ProductId, "PRDID")
        If iIndex = -1 Then
            GoTo done
        Else
            Dim oSRCprd As New GardelixProduct
            oSRCprd = DirectCast(AL_PRDLIST(iIndex), GardelixProduct)
            Call AssignProductDetail(oSRCprd, oGardelixProduct)
        End If
done:
    End Sub

End Class
#End Region
