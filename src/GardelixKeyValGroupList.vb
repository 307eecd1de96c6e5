''' <summary>
''' Holds a named, ordered collection of key/value groups and keeps its own copies of them.
''' AddKeyValGroup rebuilds the incoming group from its name and item list. GetKeyValGroup rebuilds
''' a stored group, item by item, into a group the caller supplies. Count sets the range of valid
''' indexes.
''' </summary>
Public Class GardelixKeyValGroupList

    Private sGrpName As String = ""
    Private AL_KeyValGroup As ArrayList

    Private Sub ClearData()
        sGrpName = ""
        AL_KeyValGroup.Clear()
    End Sub
    Public Sub New()
        On Error Resume Next
        sGrpName = ""
        AL_KeyValGroup = New ArrayList
    End Sub

    Public Property GroupListName() As String
        Get
            Return sGrpName
        End Get
        Set(ByVal Value As String)
            sGrpName = Value
        End Set
    End Property

    ''' <summary>
    ''' Built through the copying constructor, so later edits to the passed group or its items leave
    ''' the stored copy unchanged.
    ''' </summary>
    Public Sub AddKeyValGroup(ByVal KeyValGroup As GardelixKeyValGroup)
        On Error Resume Next
        AL_KeyValGroup.Add(New GardelixKeyValGroup(KeyValGroup.GroupItemName, KeyValGroup.GetKeyValList))
    End Sub
    Public ReadOnly Property Count() As Integer
        Get
            Dim iCount As Integer = 0
            On Error Resume Next
            iCount = AL_KeyValGroup.Count
            Return iCount
        End Get
    End Property
    Public Sub GetKeyValGroup(ByVal Index As Integer, ByRef KeyValGroup As GardelixKeyValGroup)
        On Error Resume Next
        ' Clearing first means an index outside 0 to Count-1 leaves the target with an empty name
        ' and no items.
        KeyValGroup.ClearData()
        If AL_KeyValGroup.Count > 0 Then
            If (Index >= 0) And (Index < AL_KeyValGroup.Count) Then
                Dim oKeyValGroup As New GardelixKeyValGroup
                oKeyValGroup = CType(AL_KeyValGroup.Item(Index), GardelixKeyValGroup)
                KeyValGroup.GroupItemName = oKeyValGroup.GroupItemName
                If oKeyValGroup.KeyValItemCount > 0 Then
                    Dim oKeyValItem As New GardelixKeyValItem
                    Dim iCount As Integer = 0
                    Dim iMax As Integer = 0
                    iCount = 0
                    iMax = oKeyValGroup.KeyValItemCount - 1
                    For iCount = 0 To iMax
                        ' One scratch item is refilled on each pass, and AddKeyValItem copies it
                        ' again, so the target ends up owning separate items.
                        oKeyValGroup.GetKeyValItem(iCount, oKeyValItem)
                        KeyValGroup.AddKeyValItem(New GardelixKeyValItem(oKeyValItem.Key, oKeyValItem.Value))
                    Next
                End If
            End If
        End If
    End Sub
End Class
