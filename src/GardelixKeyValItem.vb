''' <summary>
''' Holds one key/value string pair. Both fields start as empty strings, and ClearData resets them
''' through the same InitVals routine the constructors use, so a cleared item matches a new one.
''' </summary>
Public Class GardelixKeyValItem
    Private sKey As String
    Private sVal As String
    Public Sub New()
        InitVals()
    End Sub
    Public Sub New(ByVal KeyVal As String, ByVal ValueVal As String)
        InitVals()
        sKey = KeyVal
        sVal = ValueVal
    End Sub
    Private Sub InitVals()
        sKey = ""
        sVal = ""
    End Sub
    Public Sub ClearData()
        InitVals()
    End Sub
    Public Property Key() As String
        Get
            Return sKey
        End Get
        Set(ByVal value As String)
            sKey = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return sVal
        End Get
        Set(ByVal Value As String)
            sVal = Value
        End Set
    End Property
End Class
