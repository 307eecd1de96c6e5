''' <summary>
''' Format XML passed to Hasp.GetInfo to choose the shape of the answer. Each one asks for the
''' elements and attributes that the code reading that answer looks for.
''' </summary>
Public Class GardelixFormats

    ''' <summary>
    ''' Names only the root, with no child selections and no XML declaration, unlike the other
    ''' formats.
    ''' </summary>
    Private Const shostFingerprint As String = "<haspformat root=""host_fingerprint""/>"

    ''' <summary>
    ''' Features under the root, each with its license type and the id of its key.
    ''' </summary>
    Private Const slicenseQueryFormat As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <feature>" & _
"       <attribute name=""id"" />" & _
"       <license>" & _
"          <element name=""license_type"" />" & _
"       </license>" & _
"       <hasp>" & _
"          <attribute name=""id"" />" & _
"       </hasp>" & _
"    </feature>" & _
" </haspformat>"

    ''' <summary>
    ''' Products with their key, and under each product its features with their licences.
    ''' </summary>
    Private Const slicenseQueryFormatV2 As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <product>" & _
"       <element name=""id"" />" & _
"       <element name=""name"" />" & _
"       <hasp>" & _
"          <attribute name=""id"" />" & _
"          <attribute name=""type"" />" & _
"       </hasp>" & _
"       <feature>" & _
"          <attribute name=""id"" />" & _
"          <attribute name=""name"" />" & _
"          <license>" & _
"             <element name=""license_type"" />" & _
"             <element name=""time_start"" />" & _
"             <element name=""total_time"" />" & _
"          </license>" & _
"       </feature>" & _
"    </product>" & _
" </haspformat>"

    ''' <summary>
    ''' The same feature shape as LicenseQueryFormat but without the hasp part, so each feature
    ''' comes back with its id attribute and licence type and no key id.
    ''' </summary>
    Private Const sfeatureQueryFormat As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <feature>" & _
"       <attribute name=""id"" />" & _
"       <license>" & _
"          <element name=""license_type"" />" & _
"       </license>" & _
"    </feature>" & _
" </haspformat>"

    ''' <summary>
    ''' Product id and name are asked for as elements rather than attributes, so a reader looks for
    ''' child id and name nodes under each product.
    ''' </summary>
    Private Const sproductQueryFormat As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <product>" & _
"       <element name=""id"" />" & _
"       <element name=""name"" />" & _
"    </product>" & _
" </haspformat>"

    ''' <summary>
    ''' Asks only for each key's id, as an element. FillProducthaspId takes the first such id from
    ''' an answer of this shape.
    ''' </summary>
    Private Const sproductHaspIdOnlyFormat As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <hasp>" & _
"       <element name=""id"" />" & _
"    </hasp>" & _
" </haspformat>"

    ''' <summary>
    ''' The id-only format with each key's type added.
    ''' </summary>
    Private Const sproductHaspIdDetailFormat As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspformat root=""hasp_info"">" & _
"    <hasp>" & _
"       <element name=""id"" />" & _
"       <element name=""type"" />" & _
"    </hasp>" & _
" </haspformat>"

    Public Shared ReadOnly Property host_fingerprint() As String
        Get
            Return shostFingerprint
        End Get
    End Property

    Public Shared ReadOnly Property LicenseQueryFormat() As String
        Get
            Return slicenseQueryFormat
        End Get
    End Property

    ''' <summary>
    ''' This version nests features under products, so each feature can be tied to its product and
    ''' key. It also asks for each licence's start and total time, which LicenseQueryFormat does
    ''' not.
    ''' </summary>
    Public Shared ReadOnly Property LicenseQueryFormatV2() As String
        Get
            Return slicenseQueryFormatV2
        End Get
    End Property

    Public Shared ReadOnly Property FeatureQueryFormat() As String
        Get
            Return sfeatureQueryFormat
        End Get
    End Property

    Public Shared ReadOnly Property ProductQueryFormat() As String
        Get
            Return sproductQueryFormat
        End Get
    End Property

    Public Shared ReadOnly Property ProductHaspIdOnlyFormat() As String
        Get
            Return sproductHaspIdOnlyFormat
        End Get
    End Property

    Public Shared ReadOnly Property ProductHaspIdDetailFormat() As String
        Get
            Return sproductHaspIdDetailFormat
        End Get
    End Property

End Class
