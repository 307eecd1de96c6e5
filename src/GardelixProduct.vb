#Region "Class  GardelixProduct"
''' <summary>
''' A product record. ProductHaspId and ProductKeyId read and write the same field.
''' </summary>
Public Class GardelixProduct
    ''' <summary>
    ''' Each field starts as an empty string, and every constructor resets it again through InitVals
    ''' before copying arguments in, so a field not given an argument reads as empty.
    ''' </summary>
    Dim sProductId As String = ""
    Dim sProductKeyId As String = ""
    Dim sProductName As String = ""
    ''' <summary>
    ''' Reached only through ProductHaspIdType and the four-argument constructor, so the
    ''' three-argument constructor leaves it empty.
    ''' </summary>
    Dim sProductKeyIdType As String = ""
    ''' <summary>
    ''' This is the shared reset called by ClearData and by every constructor, so all four fields
    ''' return to empty strings together.
    ''' </summary>
    Private Sub InitVals()
        sProductId = ""
        sProductKeyId = ""
        sProductName = ""
        sProductKeyIdType = ""
    End Sub

    Public Property ProductId() As String
        Get
            Return sProductId
        End Get
        Set(ByVal Value As String)
            sProductId = Value
        End Set
    End Property

    Public Property ProductKeyId() As String
        Get
            Return sProductKeyId
        End Get
        Set(ByVal Value As String)
            sProductKeyId = Value
        End Set
    End Property

    Public Property ProductName() As String
        Get
            Return sProductName
        End Get
        Set(ByVal Value As String)
            sProductName = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties every field, including the key id type.
    ''' </summary>
    Public Sub ClearData()
        ' Any error raised while resetting is skipped rather than passed to the caller.
        On Error Resume Next
        Call InitVals()
    End Sub

    Public Sub New()
        Call InitVals()
    End Sub

    Public Sub New(ByVal ProductId As String, ByVal ProductKeyId As String, ByVal ProductName As String)
        On Error Resume Next
        Call InitVals()
        ' Arguments are copied after InitVals, so they override the reset values. For example,
        ' New("P1", "K1", "Widget") leaves ProductHaspIdType as an empty string.
        sProductId = ProductId
        sProductKeyId = ProductKeyId
        sProductName = ProductName
    End Sub

    ''' <summary>
    ''' Watch the argument order: the key id type comes before the name, unlike the three-argument
    ''' form.
    ''' </summary>
    Public Sub New(ByVal ProductId As String, ByVal ProductKeyId As String, ByVal ProductKeyIdType As String, ByVal ProductName As String)
        On Error Resume Next
        Call InitVals()
        sProductId = ProductId
        sProductKeyId = ProductKeyId
        sProductName = ProductName
        ' For example, New("P1", "K1", "USB", "Widget") gives ProductName "Widget" and
        ' ProductHaspIdType "USB". Passing the name as the third argument would swap the two
        ' values without any error.
        sProductKeyIdType = ProductKeyIdType
    End Sub

    Public Property ProductHaspId() As String
        Get
            Return sProductKeyId
        End Get
        Set(ByVal Value As String)
            sProductKeyId = Value
        End Set
    End Property

    Public Property ProductHaspIdType() As String
        Get
            Return sProductKeyIdType
        End Get
        Set(ByVal Value As String)
            sProductKeyIdType = Value
        End Set
    End Property

End Class
#End Region
