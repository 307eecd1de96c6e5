' Holds a list of product-feature records and hands them out by position. Records are copied in
' when added and copied out into the caller's object when read, so the caller never shares an item
' object with the list.
Imports System.Collections

#Region "Class  GardelixProductFeatureList"
Public Class GardelixProductFeatureList
    Dim AlProdList As ArrayList
    Public Sub New()
        On Error Resume Next
        AlProdList = New ArrayList
    End Sub

    Public ReadOnly Property ListCount() As Integer
        Get
            On Error Resume Next
            Dim iC As Integer = 0
            If AlProdList.Count <= 0 Then Return 0
            iC = AlProdList.Count
            Return iC
        End Get
    End Property

    ''' <summary>
    ''' The ByRef argument is only read. A new item is built from its nine values, so later changes
    ''' to the caller's object do not alter this entry.
    ''' </summary>
    Public Sub AddListItem(ByRef ProductFeatureItem As GardelixProductFeatureItem)
        On Error Resume Next
        AlProdList.Add(New GardelixProductFeatureItem( _
                ProductFeatureItem.ProductId, _
                ProductFeatureItem.ProductKey, _
                ProductFeatureItem.ProductHaspIdType, _
                ProductFeatureItem.ProductName, _
                ProductFeatureItem.FeatureId, _
                ProductFeatureItem.FeatureName, _
                ProductFeatureItem.FeatureLicense, _
                ProductFeatureItem.FeatureLicenseTimeStart, _
                ProductFeatureItem.FeatureLicenseTotalTime))
    End Sub

    ''' <summary>
    ''' Clears the caller's item first, so an empty list or an index outside 0 to count-1 leaves it
    ''' cleared and not holding old values. For a valid index, the nine stored values are copied
    ''' across.
    ''' </summary>
    Public Sub GetListItem(ByVal iIndex0Base As Integer, ByRef ProductFeatureItem As GardelixProductFeatureItem)
        On Error Resume Next
        Dim oGardelixProductFeatureItem As GardelixProductFeatureItem
        oGardelixProductFeatureItem = New GardelixProductFeatureItem
        ProductFeatureItem.ClearData()
        If AlProdList.Count <= 0 Then Exit Sub
        If iIndex0Base >= 0 And iIndex0Base < AlProdList.Count Then
            oGardelixProductFeatureItem = DirectCast(AlProdList(iIndex0Base), GardelixProductFeatureItem)
            ProductFeatureItem.ProductId = oGardelixProductFeatureItem.ProductId
            ProductFeatureItem.ProductKey = oGardelixProductFeatureItem.ProductKey
            ProductFeatureItem.ProductName = oGardelixProductFeatureItem.ProductName
            ProductFeatureItem.FeatureId = oGardelixProductFeatureItem.FeatureId
            ProductFeatureItem.FeatureLicense = oGardelixProductFeatureItem.FeatureLicense

            ProductFeatureItem.ProductHaspIdType = oGardelixProductFeatureItem.ProductHaspIdType
            ProductFeatureItem.FeatureName = oGardelixProductFeatureItem.FeatureName
            ProductFeatureItem.FeatureLicenseTimeStart = oGardelixProductFeatureItem.FeatureLicenseTimeStart
            ProductFeatureItem.FeatureLicenseTotalTime = oGardelixProductFeatureItem.FeatureLicenseTotalTime

        End If
        oGardelixProductFeatureItem = Nothing
    End Sub

    Public Sub ClearData()
        On Error Resume Next
        AlProdList.Clear()
    End Sub

End Class
#End Region
