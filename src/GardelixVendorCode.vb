''' <summary>
''' Vendor code passed to every Sentinel call. None ships with the library: it is the
''' application-scoped setting VendorCode, which the host application's config file supplies.
''' </summary>
Public Class GardelixVendorCode

    Public Shared ReadOnly Property Code() As String
        Get
            Return My.MySettings.Default.VendorCode
        End Get
    End Property

End Class
