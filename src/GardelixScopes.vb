''' <summary>
''' Builds the XML scope strings passed to a Hasp login. It offers a scope for the license manager
''' on localhost, an empty default scope, and a localhost scope narrowed to one product id, which
''' GardelixLoginItem uses when it logs in.
''' </summary>
Public Class GardelixScopes

    Private Const slocalScope As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspscope>" & _
"    <license_manager hostname =""localhost"" />" & _
" </haspscope>"

    Private Const sdefaultScope As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspscope/>"

    Public Shared ReadOnly Property LocalScope() As String
        Get
            Return slocalScope
        End Get
    End Property

    Public Shared ReadOnly Property DefaultScope() As String
        Get
            Return sdefaultScope
        End Get
    End Property

    Public Shared Function LocalScopeWithProductId(ByVal sProductId As String) As String
        On Error Resume Next
        Return "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
" <haspscope>" & _
"    <license_manager hostname =""localhost"" /> " & _
" <product id=""" & sProductId & """/>" & _
" </haspscope>"
    End Function

End Class
