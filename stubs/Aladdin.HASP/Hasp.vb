' Stand-in for the Sentinel LDK .NET API (namespace Aladdin.HASP). This machine has no licence
' host, so it holds no licence data and refuses every call: logins, queries, updates, decryption
' and file access answer HaspNotFound, and IsLoggedIn stays False. A real host replaces this
' project with the Sentinel .NET API assembly.
Namespace Aladdin.HASP

    Public Enum HaspStatus
        StatusOk = 0
        ''' <summary>No key was found: the answer to every call here.</summary>
        HaspNotFound
    End Enum

    Public Enum HaspFileId
        ReadWrite
    End Enum

    Public Class HaspFeature
        Public Shared Function FromFeature(ByVal Feature As Integer) As HaspFeature
            Return New HaspFeature()
        End Function

        Public Shared ReadOnly Property [Default]() As HaspFeature
            Get
                Return New HaspFeature()
            End Get
        End Property
    End Class

    Public Class HaspFile
        Public Property FilePos() As Integer

        Public ReadOnly Property IsLoggedIn() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function FileSize(ByRef Size As Integer) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Read(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Write(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function
    End Class

    Public Class Hasp
        Implements IDisposable

        Public Sub New()
        End Sub

        Public Sub New(ByVal Feature As HaspFeature)
        End Sub

        ''' <summary>The C2V format that asks for update info.</summary>
        Public Shared ReadOnly Property UpdateInfo() As String
            Get
                Return "<haspformat root=""updateinfo""/>"
            End Get
        End Property

        Public ReadOnly Property IsLoggedIn() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function Login(ByVal VendorCode As String) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Login(ByVal VendorCode As String, ByVal Scope As String) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Logout() As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function Decrypt(ByVal Data() As Byte) As HaspStatus
            Return HaspStatus.HaspNotFound
        End Function

        Public Function GetFile(ByVal FileId As HaspFileId) As HaspFile
            Return New HaspFile()
        End Function

        Public Shared Function GetInfo(ByVal Scope As String, ByVal Format As String, ByVal VendorCode As String, ByRef Info As String) As HaspStatus
            Info = ""
            Return HaspStatus.HaspNotFound
        End Function

        Public Shared Function Update(ByVal UpdateXml As String, ByRef Ack As String) As HaspStatus
            Ack = ""
            Return HaspStatus.HaspNotFound
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
