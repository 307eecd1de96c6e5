#Region "Class  GardelixProductFeatureItem"
''' <summary>
''' One licensed feature of a product. Every value, including the feature id and the licence times,
''' is kept as text; nothing is parsed or checked.
''' </summary>
Public Class GardelixProductFeatureItem
    ''' <summary>
    ''' ProductKey and ProductHaspId both read and write sProductKey, so a value set through either
    ''' shows in the other, and the later write wins.
    ''' </summary>
    Dim sProductId As String = ""
    Dim sProductKey As String = ""
    Dim sProductName As String = ""
    Dim sFeatureId As String = ""
    Dim sFeatureLicense As String = ""

    ''' <summary>
    ''' These four fields are filled only by the nine-argument constructor or by their own
    ''' properties. The key id type is exposed only as ProductHaspIdType.
    ''' </summary>
    Dim sProductKeyIdType As String = ""
    Dim sFeatureName As String = ""
    Dim sFeatureLicenseTimeStart As String = ""
    Dim sFeatureLicenseTotalTime As String = ""

    ''' <summary>
    ''' ClearData and every constructor start here, so fields not given start empty.
    ''' </summary>
    Private Sub InitVals()
        ' Any error during the reset is skipped, so the reset does not raise an error to its
        ' caller.
        On Error Resume Next
        sProductId = ""
        sProductKey = ""
        sProductName = ""
        sFeatureId = ""
        sFeatureLicense = ""
        sProductKeyIdType = ""
        sFeatureName = ""
        sFeatureLicenseTimeStart = ""
        sFeatureLicenseTotalTime = ""
    End Sub

    Public Sub New()
        On Error Resume Next
        Call InitVals()
    End Sub

    ''' <summary>
    ''' Leaves the key id type, feature name and licence times empty.
    ''' </summary>
    Public Sub New(ByVal ProductId As String, ByVal ProductKey As String, ByVal ProductName As String, ByVal FeatureId As String, ByVal FeatureLicense As String)
        On Error Resume Next
        Call InitVals()
        ' Arguments are assigned after the reset, so they override it. For example, New("P1",
        ' "K1", "Widget", "F7", "Full") leaves FeatureName, ProductHaspIdType and both licence
        ' times as empty strings.
        sProductId = ProductId
        sProductKey = ProductKey
        sProductName = ProductName
        sFeatureId = FeatureId
        sFeatureLicense = FeatureLicense
    End Sub

    ''' <summary>
    ''' Resets all nine fields, including those that only the nine-argument constructor or their own
    ''' properties set.
    ''' </summary>
    Public Sub ClearData()
        On Error Resume Next
        Call InitVals()
    End Sub

    Public Property ProductId() As String
        Get
            Return sProductId
        End Get
        Set(ByVal Value As String)
            sProductId = Value
        End Set
    End Property

    Public Property ProductKey() As String
        Get
            Return sProductKey
        End Get
        Set(ByVal Value As String)
            sProductKey = Value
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

    Public Property FeatureId() As String
        Get
            Return sFeatureId
        End Get
        Set(ByVal Value As String)
            sFeatureId = Value
        End Set
    End Property

    Public Property FeatureLicense() As String
        Get
            Return sFeatureLicense
        End Get
        Set(ByVal Value As String)
            sFeatureLicense = Value
        End Set
    End Property
    ''' <summary>
    ''' Same field as ProductKey.
    ''' </summary>
    Public Property ProductHaspId() As String
        Get
            Return sProductKey
        End Get
        Set(ByVal Value As String)
            sProductKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The argument order differs from the five-argument form: the key id type comes after
    ''' ProductKey and the feature name after FeatureId.
    ''' </summary>
    Public Sub New(ByVal ProductId As String, _
                    ByVal ProductKey As String, _
                    ByVal ProductKeyIdType As String, _
                    ByVal ProductName As String, _
                    ByVal FeatureId As String, _
                    ByVal FeatureName As String, _
                    ByVal FeatureLicense As String, _
                    ByVal FeatureLicenseTimeStart As String, _
                    ByVal FeatureLicenseTotalTime As String)
        On Error Resume Next
        Call InitVals()
        ' Assignments run in field order rather than parameter order, but each argument goes to
        ' its own field. For example, New("P1", "K1", "USB", "Widget", "F7", "Print", "Full", "S",
        ' "T") gives ProductHaspIdType "USB", ProductName "Widget", FeatureName "Print" and
        ' FeatureLicense "Full".
        sProductId = ProductId
        sProductKey = ProductKey
        sProductName = ProductName
        sFeatureId = FeatureId
        sFeatureLicense = FeatureLicense
        sProductKeyIdType = ProductKeyIdType
        sFeatureName = FeatureName
        sFeatureLicenseTimeStart = FeatureLicenseTimeStart
        sFeatureLicenseTotalTime = FeatureLicenseTotalTime
    End Sub

    ''' <summary>
    ''' This is the only accessor for sProductKeyIdType, since this class has no ProductKeyIdType
    ''' property.
    ''' </summary>
    Public Property ProductHaspIdType() As String
        Get
            Return sProductKeyIdType
        End Get
        Set(ByVal Value As String)
            sProductKeyIdType = Value
        End Set
    End Property

    Public Property FeatureName() As String
        Get
            Return sFeatureName
        End Get
        Set(ByVal Value As String)
            sFeatureName = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as given, with no check that the start and total times agree with each
    ''' other or with FeatureLicense.
    ''' </summary>
    Public Property FeatureLicenseTimeStart() As String
        Get
            Return sFeatureLicenseTimeStart
        End Get
        Set(ByVal Value As String)
            sFeatureLicenseTimeStart = Value
        End Set
    End Property

    ''' <summary>
    ''' As with the start time, an empty string here is just the reset value from InitVals, which
    ''' the five-argument constructor, the parameterless constructor and ClearData all leave in
    ''' place.
    ''' </summary>
    Public Property FeatureLicenseTotalTime() As String
        Get
            Return sFeatureLicenseTotalTime
        End Get
        Set(ByVal Value As String)
            sFeatureLicenseTotalTime = Value
        End Set
    End Property

End Class
#End Region
