''' <summary>
''' Holds a named, ordered list of key/value items and copies items in and out rather than sharing
''' them. The list constructor and AddKeyValItem store fresh GardelixKeyValItem objects, and
''' GetKeyValItem fills an item the caller supplies. Reads by index go through KeyValItemCount and
''' GetKeyValItem, and GetKeyValList hands back the stored list itself.
''' </summary>
Public Class GardelixKeyValGroup

    Private sGrpName As String = ""
    Private AL_KeyValItem As ArrayList
    ''' <summary>
    ''' Empties the name and the items but keeps the same list object, so a list obtained earlier
    ''' from GetKeyValList is emptied as well.
    ''' </summary>
    Public Sub ClearData()
        sGrpName = ""
        AL_KeyValItem.Clear()
    End Sub
    Public Sub New()
        On Error Resume Next
        sGrpName = ""
        AL_KeyValItem = New ArrayList
    End Sub
    Public Sub New(ByVal GrpName As String, ByVal KeyValList As ArrayList)
        On Error Resume Next
        sGrpName = ""
        AL_KeyValItem = New ArrayList
        sGrpName = GrpName
        ' Each source item is copied into a new item, so later edits to the objects in KeyValList
        ' do not reach this group; an empty source list gives a group holding only its name.
        If KeyValList.Count > 0 Then
            Dim oKeyValItem As New GardelixKeyValItem
            Dim iCount As Integer = 0
            Dim iMax As Integer = 0
            iCount = 0
            iMax = KeyValList.Count - 1
            For iCount = 0 To iMax
                oKeyValItem = CType(KeyValList.Item(iCount), GardelixKeyValItem)
                AL_KeyValItem.Add(New GardelixKeyValItem(oKeyValItem.Key, oKeyValItem.Value))
            Next
        End If
    End Sub
    Public Property GroupItemName() As String
        Get
            Return sGrpName
        End Get
        Set(ByVal Value As String)
            sGrpName = Value
        End Set
    End Property
    Public Sub AddKeyValItem(ByVal KeyValItem As GardelixKeyValItem)
        On Error Resume Next
        AL_KeyValItem.Add(New GardelixKeyValItem(KeyValItem.Key, KeyValItem.Value))
    End Sub
    Public ReadOnly Property KeyValItemCount() As Integer
        Get
            Dim iCount As Integer = 0
            On Error Resume Next
            iCount = AL_KeyValItem.Count
            Return iCount
        End Get
    End Property
    ''' <summary>
    ''' Fills the caller's item instead of returning one. It is cleared first, so an index outside 0
    ''' to KeyValItemCount-1 leaves an empty key and value; with 2 items, Index 2 gives an empty
    ''' item.
    ''' </summary>
    Public Sub GetKeyValItem(ByVal Index As Integer, ByRef KeyValItem As GardelixKeyValItem)
        On Error Resume Next
        KeyValItem.ClearData()
        If AL_KeyValItem.Count > 0 Then
            If (Index >= 0) And (Index < AL_KeyValItem.Count) Then
                Dim oKeyValItem As New GardelixKeyValItem
                oKeyValItem = CType(AL_KeyValItem.Item(Index), GardelixKeyValItem)
                KeyValItem.Key = oKeyValItem.Key
                KeyValItem.Value = oKeyValItem.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the stored list, not a copy; GardelixKeyValGroupList passes it straight to the
    ''' copying constructor.
    ''' </summary>
    Public Function GetKeyValList() As ArrayList
        On Error Resume Next
        Return AL_KeyValItem
    End Function
End Class
