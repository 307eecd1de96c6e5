' Wraps the Aladdin.HASP licensing API for a licensing workflow: it reads the host fingerprint and
' C2V update data and saves them to files, applies V2C files, queries feature, product and license
' XML, decrypts through the key, and reads or writes the key's read/write memory file. The methods
' share two status fields: a call typically clears both through ClearLastStatus, then sets one
' from a HaspStatus name, an exception message or a fixed message, so callers read LastError or
' LastInfo right after the call they care about. Product and feature lists come from fetching
' license XML for the local scope with GetLicenseStatusInfoXmlV2 and walking its hasp_info/product
' nodes; IsProductIdExists and IsProductHaspIDExists rebuild that list on every call. Key sessions
' follow Login, GetFile or Decrypt, Logout and Dispose, and overloads taking a product key id
' narrow the session to that key with a haspscope XML string.
Imports System.Xml

Public Class GardelixLicMain

#Region "Properties"


    ''' <summary>
    ''' Text of the most recent failure: a HaspStatus name such as the result of status.ToString, an
    ''' exception message, or a fixed message like "Login failed". It stays empty when the call
    ''' succeeded.
    ''' </summary>
    Private sLastError As String = ""
    ''' <summary>
    ''' Text of the most recent success: usually the HaspStatus name, a fixed confirmation, or a
    ''' returned value such as the product hasp id. Most methods reset it at entry, so it only
    ''' describes the latest call.
    ''' </summary>
    Private sLastInfo As String = ""

    ''' <summary>
    ''' Starts with both status fields empty; On Error Resume Next keeps construction from raising
    ''' even if clearing fails.
    ''' </summary>
    Public Sub New()
        On Error Resume Next
        ClearLastStatus()
    End Sub

    ''' <summary>
    ''' Callers may also assign this, but the next method that calls ClearLastStatus overwrites it.
    ''' </summary>
    Public Property LastError() As String
        Get
            Return sLastError
        End Get
        Set(ByVal value As String)
            sLastError = value
        End Set
    End Property

    Public Property LastInfo() As String
        Get
            Return sLastInfo
        End Get
        Set(ByVal value As String)
            sLastInfo = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Returns the host fingerprint for the local scope as a string, or "" when GetInfo fails or
    ''' throws; the reason is left in LastError and the success status in LastInfo.
    ''' </summary>
    Public Function GetHostFingerPrintInfoC2V() As String

        ClearLastStatus()
        Dim sReturnData As String = ""
        Dim fingerprint As String
        Dim status As Aladdin.HASP.HaspStatus
        Dim bSuccess As Boolean = False

        sReturnData = ""
        fingerprint = ""
        status = 0

        Try
            ' GetInfo fills the fingerprint ByRef and reports success through the returned status
            ' rather than an exception; the scope, format and vendor code all come from shared
            ' constant holders.
            status = Aladdin.HASP.Hasp.GetInfo(GardelixScopes.LocalScope, GardelixFormats.host_fingerprint, GardelixVendorCode.Code, fingerprint)
            If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                sLastError = status.ToString
            Else
                sLastInfo = status.ToString
                bSuccess = True
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        ' The fingerprint is handed back only on StatusOk, so a caller can treat "" as failure and
        ' check LastError for the reason.
        If bSuccess Then
            sReturnData = fingerprint
        End If

        Return sReturnData

    End Function

    ''' <summary>
    ''' Saves fingerprint text to a file, replacing any existing file. Blank or whitespace-only
    ''' arguments stop with a fixed LastError message before the disk is touched.
    ''' </summary>
    Public Sub WriteHostFingerPrintInfoToFileC2V(ByVal FingerPrintInfo As String, ByVal FingerPrintFile As String)
        ClearLastStatus()
        If FingerPrintInfo.Trim.Length = 0 Then
            sLastError = "FingerPrintInfo Blank"
            Exit Sub
        End If

        If FingerPrintFile.Trim.Length = 0 Then
            sLastError = "FingerPrintFile Blank"
            Exit Sub
        End If

        ' The old file is removed first; if that delete throws, the method returns without
        ' writing, so the old content stays in place and LastError holds the exception message.
        If System.IO.File.Exists(FingerPrintFile) Then
            Try
                System.IO.File.Delete(FingerPrintFile)
            Catch ex As Exception
                sLastError = ex.Message.ToString
                Exit Sub
            End Try
        End If

        Try
            ' Append is False, so the file is created or overwritten; StreamWriter without an
            ' explicit encoding writes UTF-8. Close and Dispose are reached only when the write
            ' succeeds, because an exception jumps to the Catch.
            Dim oStreamWriter As New IO.StreamWriter(FingerPrintFile, False)
            oStreamWriter.Write(FingerPrintInfo.ToCharArray)
            oStreamWriter.Close()
            oStreamWriter.Dispose()
            oStreamWriter = Nothing
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Returns the update (C2V) information for the local scope, or "" on any failure with the
    ''' reason in LastError. Same shape as GetHostFingerPrintInfoC2V but with the UpdateInfo format.
    ''' </summary>
    Public Function GetCustomerToVendorUpdateInfoC2V() As String
        ClearLastStatus()
        Dim sReturnData As String = ""
        Dim sC2VData As String
        Dim status As Aladdin.HASP.HaspStatus
        Dim bSuccess As Boolean = False

        sReturnData = ""
        sC2VData = ""
        status = 0

        sLastError = ""
        Try
            status = Aladdin.HASP.Hasp.GetInfo(GardelixScopes.LocalScope, Aladdin.HASP.Hasp.UpdateInfo, GardelixVendorCode.Code, sC2VData)
            If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                sLastError = status.ToString
            Else
                bSuccess = True
                sLastInfo = status.ToString
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        If bSuccess Then
            sReturnData = sC2VData
        End If

        Return sReturnData
    End Function

    ''' <summary>
    ''' Like the parameterless overload but can target one key: a non-blank ProductKeyId builds a
    ''' haspscope naming that key, while a blank one falls back to the local scope.
    ''' </summary>
    Public Function GetCustomerToVendorUpdateInfoC2V(ByVal ProductKeyId As String) As String
        ClearLastStatus()
        Dim sReturnData As String = ""
        Dim sC2VData As String
        Dim status As Aladdin.HASP.HaspStatus
        Dim bSuccess As Boolean = False
        Dim sScopeXml As String = ""

        sReturnData = ""
        sC2VData = ""
        status = 0

        ' Example: ProductKeyId " 123 " is trimmed and yields <haspscope><hasp
        ' id="123"/></haspscope> with the XML declaration in front. The id is inserted as-is, so
        ' it must not contain quote characters.
        If ProductKeyId.Trim.Length > 0 Then
            sScopeXml = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
                        "<haspscope>" & _
                        "   <hasp id=""" & ProductKeyId.Trim & """/>" & _
                        "</haspscope>"
        End If


        sLastError = ""
        Try
            ' The same trim test as above picks the scope, so sScopeXml is only used when it was
            ' actually built.
            If ProductKeyId.Trim.Length > 0 Then
                status = Aladdin.HASP.Hasp.GetInfo(sScopeXml, Aladdin.HASP.Hasp.UpdateInfo, GardelixVendorCode.Code, sC2VData)
            Else
                status = Aladdin.HASP.Hasp.GetInfo(GardelixScopes.LocalScope, Aladdin.HASP.Hasp.UpdateInfo, GardelixVendorCode.Code, sC2VData)
            End If

            If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                sLastError = status.ToString
            Else
                bSuccess = True
                sLastInfo = status.ToString
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        If bSuccess Then
            sReturnData = sC2VData
        End If

        Return sReturnData
    End Function

    ''' <summary>
    ''' Writes C2V text to a file with the same rules as WriteHostFingerPrintInfoToFileC2V: blank
    ''' inputs stop early, an existing file is deleted first, and a failed delete aborts the write.
    ''' </summary>
    Public Sub WriteCustomerToVendorUpdateInfoC2VToFileC2V(ByVal C2VInfo As String, ByVal C2VFile As String)

        ClearLastStatus()
        If C2VInfo.Trim.Length = 0 Then
            sLastError = "C2VInfo Blank"
            Exit Sub
        End If

        If C2VFile.Trim.Length = 0 Then
            sLastError = "C2VFile Blank"
            Exit Sub
        End If

        'if there is a file of the same name, delete it.
        If System.IO.File.Exists(C2VFile) Then
            Try
                System.IO.File.Delete(C2VFile)
            Catch ex As Exception
                sLastError = ex.Message.ToString
                Exit Sub
            End Try
        End If

        ' Overwrites the file; on a write exception the message goes to LastError and the file may
        ' be left partly written.
        Try
            Dim oStreamWriter As New IO.StreamWriter(C2VFile, False)
            oStreamWriter.Write(C2VInfo.ToCharArray)
            oStreamWriter.Close()
            oStreamWriter.Dispose()
            oStreamWriter = Nothing
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

    End Sub

    ''' <summary>
    ''' Treats a successful login to the given feature id as proof that the feature is licensed:
    ''' StatusOk returns True, and any other status returns False with its name in LastError.
    ''' </summary>
    Public Function IsFeatureExists(ByVal iFeatureId As Integer) As Boolean
        ClearLastStatus()
        Dim bFeatureExists As Boolean = False
        sLastError = ""
        Try
            ' Builds a feature-scoped session object; the login below is what actually checks the
            ' license for that feature.
            Dim feature As Aladdin.HASP.HaspFeature = Aladdin.HASP.HaspFeature.FromFeature(iFeatureId)
            Dim hasp As New Aladdin.HASP.Hasp(feature)
            Dim status As Aladdin.HASP.HaspStatus = hasp.Login(GardelixVendorCode.Code)
            If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                sLastError = status.ToString
            Else
                sLastInfo = status.ToString
                bFeatureExists = True
            End If
            ' The session is released whether or not the login succeeded, but only when no
            ' exception was thrown before this point.
            hasp.Dispose()
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try
        Return bFeatureExists
    End Function
    ''' <summary>
    ''' Resets both status fields; most public methods call this first so the status reflects only
    ''' their own work.
    ''' </summary>
    Private Sub ClearLastStatus()
        On Error Resume Next
        sLastError = ""
        sLastInfo = ""
    End Sub

    ''' <summary>
    ''' Reads the whole read/write memory file of the first key found by login and decodes it with
    ''' the system default ANSI code page. Returns "" on failure, with the reason in LastError.
    ''' </summary>
    Public Function GetMemoryInfo() As String
        Dim sMemoryInfo As String = ""
        Dim iOffset As Integer = 0
        ' The starting value 48 is replaced by FileSize below, so the buffer size always comes
        ' from the key's reported file size.
        Dim iLength As Integer = 48
        Dim status As Aladdin.HASP.HaspStatus
        Dim file As Aladdin.HASP.HaspFile
        Dim dataBuf() As Byte

        ClearLastStatus()

        Dim hasp As Aladdin.HASP.Hasp = New Aladdin.HASP.Hasp()
        Try
            ' The login status is not kept; the IsLoggedIn check on the file object below is what
            ' decides whether the read goes ahead.
            hasp.Login(GardelixVendorCode.Code)
            file = hasp.GetFile(Aladdin.HASP.HaspFileId.ReadWrite)

            If Not file.IsLoggedIn Then
                sLastError = "Login failed"
            Else
                ' FileSize writes the file's byte count into iLength ByRef. For example, a
                ' reported size of 48 gives a 48-byte buffer, indexes 0 to 47.
                status = file.FileSize(iLength)
                If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                    sLastError = status.ToString
                Else
                    ' now read data
                    ReDim dataBuf(iLength - 1)
                    ' Reading starts at offset 0, so the whole file is read in one call.
                    file.FilePos = iOffset
                    status = file.Read(dataBuf, 0, dataBuf.Length)
                    If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                        sLastError = status.ToString
                    Else
                        ' Every byte in the file is decoded, so zero padding left by
                        ' WriteMemoryInfo comes back as trailing null characters in the string.
                        sMemoryInfo = System.Text.Encoding.Default.GetString(dataBuf)
                    End If
                    hasp.Logout()
                End If
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try
        ' Dispose sits in its own Try with an empty Catch so a cleanup failure never replaces the
        ' error from the read.
        Try
            hasp.Dispose()
        Catch ex As Exception
        End Try
        Return sMemoryInfo
    End Function

    ''' <summary>
    ''' Applies a V2C update file to the key: it checks the path, reads the whole file as text, and
    ''' passes it to Hasp.Update. On success LastInfo holds the acknowledgement text or a fixed
    ''' success message; otherwise LastError holds the reason.
    ''' </summary>
    Public Sub Impliment_V2C_file(ByVal V2CFile As String)
        ClearLastStatus()
        If Not System.IO.File.Exists(V2CFile) Then
            sLastError = "V2C File not found"
            Exit Sub
        End If

        ' The test is a case-insensitive substring match, so any path containing ".v2c" anywhere
        ' passes, not just one ending in it.
        If Not V2CFile.ToLower.Contains(".v2c") Then
            sLastError = "Invalid V2C File extension"
            Exit Sub
        End If

        Dim sV2CContent As String = ""

        Try
            Dim oStream As System.IO.Stream
            Dim oStreamReader As System.IO.StreamReader

            ' A zero-length file skips the reader, leaving the content empty, so the method exits
            ' below without setting any status.
            oStream = System.IO.File.OpenRead(V2CFile)
            Dim iLength As Int64 = oStream.Length

            If iLength <= 0 Then
            Else
                oStreamReader = New IO.StreamReader(oStream)
                ' VB array bounds are inclusive, so cData holds iLength + 1 characters. The size
                ' comes from the byte length of the file, which for single-byte text matches the
                ' character count.
                Dim cData(iLength) As Char
                oStreamReader.Read(cData, 0, cData.Length)
                sV2CContent = New String(cData)
                oStreamReader.Close()
                oStream.Close()
            End If

        Catch ex As Exception
            sLastError = ex.Message.ToString.Trim
        End Try


        ' An empty file, or a read that threw, ends the method here; after a throw, LastError
        ' already holds the read exception's message.
        If sV2CContent.Trim.Length = 0 Then
            Exit Sub
        End If


        Dim sInfo As String = ""
        Try
            ' Update sends the whole V2C text to the runtime and returns any acknowledgement XML
            ' in sInfo ByRef.
            Dim status As Aladdin.HASP.HaspStatus = Aladdin.HASP.Hasp.Update(sV2CContent, sInfo)

            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                If String.IsNullOrEmpty(sInfo) Then
                    sLastInfo = "License Successfully Applied."
                Else
                    ' Line feeds are removed so a multi-line acknowledgement fits in one status
                    ' string.
                    sLastInfo = sInfo.Replace(vbLf, "")
                End If
            Else
                sLastError = status.ToString
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Returns feature information as XML for a scope the caller supplies. A non-OK status is
    ''' replaced by a fixed message, so the specific HaspStatus is not kept in LastError.
    ''' </summary>
    Public Function GetFeatureXmlString(ByVal gardelixScope As String) As String
        ClearLastStatus()
        Dim featureXml As String = ""
        Dim info As String = Nothing

        Try
            Dim status As Aladdin.HASP.HaspStatus = Aladdin.HASP.Hasp.GetInfo(gardelixScope, GardelixFormats.FeatureQueryFormat, GardelixVendorCode.Code, info)
            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                featureXml = info
            Else
                sLastError = "Unable to get feature info"
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Return featureXml
    End Function

    ''' <summary>
    ''' Decrypts a string through the key's default feature and returns the plaintext decoded with
    ''' the system default code page, or "" when login, decryption or decoding fails.
    ''' </summary>
    Private Function TryDecrypt(ByVal sInput As String) As String
        Dim sDecryptedData As String = ""

        ClearLastStatus()

        Dim hasp As Aladdin.HASP.Hasp = New Aladdin.HASP.Hasp(Aladdin.HASP.HaspFeature.Default)
        Try
            ' The login status is not tested directly; hasp.IsLoggedIn below decides whether
            ' decryption is attempted.
            Dim status As Aladdin.HASP.HaspStatus = hasp.Login(GardelixVendorCode.Code, GardelixScopes.DefaultScope)

            If hasp.IsLoggedIn Then
                ' The input is converted to bytes with the default code page, and Decrypt changes
                ' this array in place, so the same array is decoded back into the result.
                Dim data As Byte() = System.Text.Encoding.Default.GetBytes(sInput)
                Try
                    status = hasp.Decrypt(data)
                    If status = Aladdin.HASP.HaspStatus.StatusOk Then
                        ' A non-OK Decrypt status leaves the result "" and sets no LastError; only
                        ' exceptions are recorded.
                        sDecryptedData = System.Text.Encoding.Default.GetString(data)
                    End If
                Catch ex As Exception
                    sLastError = ex.Message.ToString
                End Try

                hasp.Logout()
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Try
            hasp.Dispose()
        Catch ex As Exception

        End Try

        Return sDecryptedData
    End Function

    ''' <summary>
    ''' Writes a string into the key's read/write memory file at offset 0, using the first key found
    ''' by login. The buffer is sized from the string and zero-filled, so the bytes after the text
    ''' are written as zeros.
    ''' </summary>
    Public Sub WriteMemoryInfo(ByVal sWriteString As String)
        ClearLastStatus()

        ' Worked example: "ABC" gives iBufferLength 4, and Dim dataBuf(4) has indexes 0 to 4, so 5
        ' bytes go to the key: 65, 66, 67, 0, 0.
        Dim iBufferLength As Integer = sWriteString.Length + 1
        Dim dataBuf(iBufferLength) As Byte

        Dim hasp As New Aladdin.HASP.Hasp
        Dim file As Aladdin.HASP.HaspFile
        Dim iOffsetAddress As Integer = 0
        Dim status As Aladdin.HASP.HaspStatus
        Dim iHaspDataLength As Integer = 0
        Dim iInputDatalength As Integer = 0
        Dim iDatalength As Integer = 0
        Dim bBufferProcessOk As Boolean = False

        Try
            ' Zeroes the buffer, at most its first 2048 bytes, before the input bytes are copied
            ' in.
            InitByteAry(dataBuf)
            Dim byteAry_UserInput() As Byte = System.Text.Encoding.Default.GetBytes(sWriteString)
            iHaspDataLength = dataBuf.Length
            iInputDatalength = byteAry_UserInput.Length
            If iInputDatalength > 0 Then
                iDatalength = 0
                ' Copies byte by byte and skips any index past the buffer end, so an input whose
                ' default-code-page encoding is longer than the buffer is cut off instead of
                ' throwing.
                Do While iDatalength < iInputDatalength
                    If iDatalength < iHaspDataLength Then
                        dataBuf(iDatalength) = byteAry_UserInput(iDatalength)
                    End If
                    iDatalength = iDatalength + 1
                Loop
            End If
            ' The key is touched only if building the buffer raised no exception.
            bBufferProcessOk = True
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        If bBufferProcessOk Then

            Try
                ' The login status is not kept; file.IsLoggedIn below gates the write.
                hasp.Login(GardelixVendorCode.Code)
                file = hasp.GetFile(Aladdin.HASP.HaspFileId.ReadWrite)
                If Not file.IsLoggedIn Then
                    sLastError = "Login failed"
                Else
                    file.FilePos = iOffsetAddress
                    ' The whole buffer is written, including its trailing zeros, so older memory
                    ' content in that range is overwritten.
                    status = file.Write(dataBuf, 0, dataBuf.Length)
                    If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                        sLastError = status.ToString
                    Else
                        sLastInfo = "Memory Write Success"
                    End If
                    hasp.Logout()
                End If

            Catch ex As Exception
                sLastError = ex.Message.ToString
            End Try
        End If
        Try
            hasp.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the array's elements to zero, but at most the first 2048; longer arrays keep whatever
    ''' lies beyond that index. An exception is caught and its message held only locally, so callers
    ''' are not told about it.
    ''' </summary>
    Private Sub InitByteAry(ByRef data() As Byte)

        Dim sError As String = ""
        Dim iMaxLen As Integer = 0
        Dim iUseLen As Integer = 0
        Dim ix As Integer = 0

        Try
            iUseLen = data.Length
            iMaxLen = 2048
            If iUseLen > iMaxLen Then iUseLen = iMaxLen
            Do While ix < iUseLen
                data(ix) = 0
                ix = ix + 1
            Loop
        Catch ex As Exception
            sError = ex.Message.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Returns product information as XML for the caller's scope; on a non-OK status it returns ""
    ''' and a fixed LastError message that does not carry the status name.
    ''' </summary>
    Public Function GetProductXmlString(ByVal gardelixScope As String) As String
        ClearLastStatus()
        Dim productXml As String = ""
        Dim info As String = Nothing
        Try
            Dim status As Aladdin.HASP.HaspStatus = Aladdin.HASP.Hasp.GetInfo(gardelixScope, GardelixFormats.ProductQueryFormat, GardelixVendorCode.Code, info)
            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                productXml = info
            Else
                sLastError = "Unable to get product info"
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Return productXml
    End Function

    ''' <summary>
    ''' Same read as GetMemoryInfo(), but a non-blank key id limits the login to that key through a
    ''' haspscope XML, so the memory of one particular key is read.
    ''' </summary>
    Public Function GetMemoryInfo(ByVal sProductKeyId As String) As String
        Dim sMemoryInfo As String = ""
        Dim iOffset As Integer = 0
        Dim iLength As Integer = 48
        Dim status As Aladdin.HASP.HaspStatus
        Dim file As Aladdin.HASP.HaspFile
        Dim dataBuf() As Byte

        ClearLastStatus()

        Dim sScopeXml As String = ""

        If sProductKeyId.Trim.Length > 0 Then
            sScopeXml = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
                        "<haspscope>" & _
                        "   <hasp id=""" & sProductKeyId.Trim & """/>" & _
                        "</haspscope>"
        End If

        Dim hasp As Aladdin.HASP.Hasp = New Aladdin.HASP.Hasp()
        Try
            ' A blank key id leaves sScopeXml empty, so the plain login picks whatever key the
            ' runtime finds first.
            If sScopeXml.Trim.Length > 0 Then
                hasp.Login(GardelixVendorCode.Code, sScopeXml)
            Else
                hasp.Login(GardelixVendorCode.Code)
            End If

            file = hasp.GetFile(Aladdin.HASP.HaspFileId.ReadWrite)

            If Not file.IsLoggedIn Then
                sLastError = "Login failed"
            Else
                status = file.FileSize(iLength)
                If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                    sLastError = status.ToString
                Else
                    ' now read data
                    ReDim dataBuf(iLength - 1)
                    file.FilePos = iOffset
                    status = file.Read(dataBuf, 0, dataBuf.Length)
                    If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                        sLastError = status.ToString
                    Else
                        sMemoryInfo = System.Text.Encoding.Default.GetString(dataBuf)
                    End If
                    hasp.Logout()
                End If
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try
        Try
            hasp.Dispose()
        Catch ex As Exception
        End Try
        Return sMemoryInfo
    End Function

    ''' <summary>
    ''' Queries the hasp id data for a product id in a product-scoped haspscope. bDetailed selects
    ''' between the detail format and the id-only format, and the raw XML is returned.
    ''' </summary>
    Public Function GetProductHaspIDFromProductIDXml(ByVal sProductId As String, Optional ByVal bDetailed As Boolean = False) As String
        ' <?xml version="1.0" encoding="UTF-8"?>
        '<haspscope>
        '    <product id="4" />
        '</haspscope>

        ClearLastStatus()

        Dim sProductXmlData As String = ""
        Dim sProductHaspXmlData As String = ""

        ' A blank product id leaves the scope string empty, yet it is still passed to GetInfo, so
        ' the runtime's status decides the outcome.
        If sProductId.Trim.Length > 0 Then
            sProductXmlData = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
                                "<haspscope>" & _
                                "   <product id=""" & sProductId.Trim & """/>" & _
                                "</haspscope>"
        End If

        Dim ProductXmlinfo As String = Nothing
        Dim status As Aladdin.HASP.HaspStatus

        Try
            If bDetailed = True Then
                status = Aladdin.HASP.Hasp.GetInfo(sProductXmlData, GardelixFormats.ProductHaspIdDetailFormat, GardelixVendorCode.Code, ProductXmlinfo)
            Else
                status = Aladdin.HASP.Hasp.GetInfo(sProductXmlData, GardelixFormats.ProductHaspIdOnlyFormat, GardelixVendorCode.Code, ProductXmlinfo)
            End If
            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                sProductHaspXmlData = ProductXmlinfo
            Else
                sLastError = "Unable to get hasp Id info"
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Return sProductHaspXmlData
    End Function

    ''' <summary>
    ''' Converts a product id to the id of the key that holds it: it fetches the id-only XML, loads
    ''' it into a GardelixXmlDoc, and extracts the value. Returns "" on any failure and puts the
    ''' found id in LastInfo.
    ''' </summary>
    Public Function GetProductHaspIDFromProductID(ByVal sProductId As String) As String
        ClearLastStatus()

        Dim sHaspStrOnly As String = ""
        Dim sReturnVal As String = ""
        Dim sProductInfoXml As String = ""

        Try
            ' The nested call clears status again, so any LastError it sets is still visible after
            ' this method returns.
            sProductInfoXml = GetProductHaspIDFromProductIDXml(sProductId, False)
            If sProductInfoXml.Trim.Length > 0 Then
                Dim oGardelixXmlDoc As New GardelixXmlDoc
                oGardelixXmlDoc.LoadXmlDataFromString(sProductInfoXml)
                If oGardelixXmlDoc.IsDataLoaded Then
                    ' FillProducthaspId writes its result into sHaspStrOnly ByRef, and it is only
                    ' called once the XML document reports loaded data.
                    oGardelixXmlDoc.FillProducthaspId(sHaspStrOnly)
                End If
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        ' A whitespace-only result counts as not found.
        If sHaspStrOnly.Trim.Length > 0 Then
            sReturnVal = sHaspStrOnly
            sLastInfo = sReturnVal
        End If
        Return sReturnVal
    End Function

    ''' <summary>
    ''' Checks whether a product id appears among the products in the local scope's license XML. It
    ''' calls FillProductList on each use, so every check queries the runtime again.
    ''' </summary>
    Public Function IsProductIdExists(ByVal ProductId As String) As Boolean

        Dim bIsExists As Boolean = False
        ' With On Error Resume Next, any failure while building or scanning the list skips on, and
        ' the method returns False unless a match was already found.
        On Error Resume Next

        Dim oProducts As GardelixProductList
        Dim oProduct As GardelixProduct
        Dim Product_Id As String = ""

        oProducts = New GardelixProductList
        oProduct = New GardelixProduct

        FillProductList(oProducts)

        If oProducts.ListCount > 0 Then
            Dim iX As Integer = 0
            For iX = 0 To oProducts.ListCount - 1
                ' GetProduct copies the entry at index iX into the reused oProduct object.
                oProducts.GetProduct(iX, oProduct)
                If oProduct.ProductId.Trim.Length > 0 Then
                    ' The comparison is exact apart from trimmed spaces, so it is case-sensitive.
                    ' Entries with a blank ProductId are skipped.
                    If ProductId.Trim = oProduct.ProductId.Trim Then
                        bIsExists = True
                        Exit For
                    End If
                End If
            Next
        End If

        Return bIsExists
    End Function

    ''' <summary>
    ''' Scans the same product list as IsProductIdExists, but matches the argument against each
    ''' entry's ProductKeyId, and still skips entries whose ProductId is blank.
    ''' </summary>
    Public Function IsProductHaspIDExists(ByVal ProductHaspId As String) As Boolean

        Dim bReturnVal As Boolean = False
        On Error Resume Next

        Dim oProducts As GardelixProductList
        Dim oProduct As GardelixProduct
        Dim Product_Id As String = ""

        oProducts = New GardelixProductList
        oProduct = New GardelixProduct

        FillProductList(oProducts)

        If oProducts.ListCount > 0 Then
            Dim iX As Integer = 0
            For iX = 0 To oProducts.ListCount - 1
                oProducts.GetProduct(iX, oProduct)
                If oProduct.ProductId.Trim.Length > 0 Then
                    If ProductHaspId.Trim = oProduct.ProductKeyId.Trim Then
                        bReturnVal = True
                        Exit For
                    End If
                End If
            Next
        End If

        Return bReturnVal
    End Function

    ''' <summary>
    ''' Fetches license status XML in LicenseQueryFormat for the caller's scope; a non-OK status
    ''' gives "" and a fixed LastError message.
    ''' </summary>
    Public Function GetLicenseStatusInfoXml(ByVal gardelixScope As String) As String
        ClearLastStatus()
        Dim LicenseInfoXml As String = ""
        Dim licenseInfo As String = Nothing
        Try
            Dim status As Aladdin.HASP.HaspStatus = Aladdin.HASP.Hasp.GetInfo(gardelixScope, GardelixFormats.LicenseQueryFormat, GardelixVendorCode.Code, licenseInfo)
            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                LicenseInfoXml = licenseInfo
            Else
                sLastError = "Unable to get License Status info"
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Return LicenseInfoXml
    End Function


    ''' <summary>
    ''' Flattens feature nodes of a license XML into strings of the form
    ''' haspId~featureId~licenseType. For example, a feature with id 5 whose license_type is
    ''' perpetual and whose hasp id is 123 becomes "123~5~perpetual". Features missing any of the
    ''' three parts are left out.
    ''' </summary>
    Private Sub ParseLicenseInfoXmlFillArrayList(ByVal sLicenseInfo As String, ByRef oAl_Features As ArrayList)
        On Error Resume Next

        ' The list is emptied first, so a blank or unparsable input leaves it empty rather than
        ' holding old entries.
        oAl_Features.Clear()

        If sLicenseInfo.Trim.Length = 0 Then
        Else
            Dim oXmlDoc As New XmlDocument
            Dim sProductKey As String = ""
            Dim sFeature As String = ""

            Dim oTopNode As XmlNode
            Dim oChildNode As XmlNode
            Dim oDeepChildNode As XmlNode
            Dim oNodeList As XmlNodeList
            Dim sNodeName As String = ""
            Dim sXmlFeatureId As String = ""
            Dim sXmlLicType As String = ""
            Dim sXmlHaspId As String = ""
            Dim sTempString As String = ""
            ' A parse error here is skipped by On Error Resume Next, and the following steps then
            ' run on an empty document.
            oXmlDoc.LoadXml(sLicenseInfo)
            ' get feature tag
            oNodeList = oXmlDoc.DocumentElement.ChildNodes

            For Each oTopNode In oNodeList
                sNodeName = oTopNode.Name

                sXmlFeatureId = ""
                sXmlLicType = ""
                sXmlHaspId = ""

                ' Node names are compared in lower case, so "Feature" and "FEATURE" match as well.
                If sNodeName.ToLower = "feature" Then
                    If oTopNode.Attributes.Count > 0 Then
                        sXmlFeatureId = oTopNode.Attributes("id").InnerXml()
                        If oTopNode.HasChildNodes Then
                            For Each oChildNode In oTopNode.ChildNodes
                                'Licence_type
                                'hasp_Id
                                sTempString = oChildNode.Name
                                If sTempString.ToLower = "license" Then

                                    If oChildNode.HasChildNodes Then
                                        For Each oDeepChildNode In oChildNode.ChildNodes
                                            sTempString = oDeepChildNode.Name
                                            If sTempString.ToLower = "license_type" Then
                                                sXmlLicType = oDeepChildNode.InnerText
                                                Exit For
                                            End If
                                        Next
                                    End If

                                End If
                                If sTempString.ToLower = "hasp" Then
                                    If oChildNode.Attributes.Count > 0 Then
                                        sXmlHaspId = oChildNode.Attributes("id").InnerText
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' All three parts must be non-empty; these values are reset for each top-level
                    ' node, so data from one feature never carries into the next.
                    If sXmlFeatureId.Length > 0 And sXmlLicType.Length > 0 And sXmlHaspId.Length > 0 Then
                        sTempString = sXmlHaspId & "~" & sXmlFeatureId & "~" & sXmlLicType
                        oAl_Features.Add(sTempString)
                    End If
                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Splits a haspId~featureId~licenseType record back into its three parts, each trimmed. A
    ''' blank line leaves all three empty.
    ''' </summary>
    Private Sub ParseLicInfoRecord(ByVal sProdFeatRecLine As String, ByRef sProductKey As String, ByRef sFeatureId As String,
                                   ByRef sLicense_Type As String)
        On Error Resume Next

        Dim sSplitResults() As String
        Dim ix As Integer = 0
        Dim imax As Integer = 0
        Dim sField As String = ""
        Dim sFieldDivider As String = "~"

        sProductKey = ""
        sFeatureId = ""
        sLicense_Type = ""

        If sProdFeatRecLine.Trim.Length > 0 Then
            ' Example: "123 ~ 5 ~perpetual" gives key "123", feature "5" and type "perpetual".
            ' Fields after the third are ignored, and missing ones stay "".
            sSplitResults = Split(sProdFeatRecLine, sFieldDivider)
            imax = UBound(sSplitResults)
            ix = 0
            Do While ix <= imax
                sField = sSplitResults(ix).Trim
                Select Case (ix)
                    Case 0
                        sProductKey = sField
                    Case 1
                        sFeatureId = sField
                    Case 2
                        sLicense_Type = sField

                End Select
                ix = ix + 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Same as GetLicenseStatusInfoXml but with the V2 format, whose hasp_info/product layout the
    ''' list parsers below expect.
    ''' </summary>
    Public Function GetLicenseStatusInfoXmlV2(ByVal gardelixScope As String) As String
        ClearLastStatus()
        Dim LicenseInfoXml As String = ""
        Dim licenseInfo As String = Nothing
        Try
            Dim status As Aladdin.HASP.HaspStatus = Aladdin.HASP.Hasp.GetInfo(gardelixScope, GardelixFormats.LicenseQueryFormatV2, GardelixVendorCode.Code, licenseInfo)
            If status = Aladdin.HASP.HaspStatus.StatusOk Then
                LicenseInfoXml = licenseInfo
            Else
                sLastError = "Unable to get License Status info"
            End If
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        Return LicenseInfoXml
    End Function

    ''' <summary>
    ''' Rebuilds the given product list from the local scope's V2 license XML; it is cleared first,
    ''' so a failed query leaves it empty.
    ''' </summary>
    Public Sub FillProductList(ByRef oGardelixProductList As GardelixProductList)
        On Error Resume Next

        oGardelixProductList.ClearData()
        Dim sLicenseInfo As String = ""
        sLicenseInfo = GetLicenseStatusInfoXmlV2(GardelixScopes.LocalScope)
        If sLicenseInfo.Trim.Length > 0 Then
            ParseLicenseStatusInfoXmlV2FillProductList(sLicenseInfo, oGardelixProductList)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the product-feature list from the local scope's V2 license XML, with one entry per
    ''' licensed feature; it is cleared first, so a failed query leaves it empty.
    ''' </summary>
    Public Sub FillProductFeatureList(ByRef oProductFeatureList As GardelixProductFeatureList)
        On Error Resume Next

        oProductFeatureList.ClearData()
        Dim sLicenseInfo As String = ""
        sLicenseInfo = GetLicenseStatusInfoXmlV2(GardelixScopes.LocalScope)
        If sLicenseInfo.Trim.Length > 0 Then
            ParseLicenseStatusInfoXmlV2FillFeatureList(sLicenseInfo, oProductFeatureList)
        End If
    End Sub

    ''' <summary>
    ''' Turns each hasp_info/product node into a GardelixProduct with id, name, hasp id and hasp id
    ''' type, and adds it only when both the product id and the hasp id are present. One
    ''' GardelixProduct instance is cleared and refilled for every product.
    ''' </summary>
    Private Sub ParseLicenseStatusInfoXmlV2FillProductList(ByVal sProductXml As String, ByRef oGardelixProductList As GardelixProductList)
        On Error Resume Next

        Dim oXmlDoc As New XmlDocument
        Dim oTopNode As XmlNode
        Dim oNodeList As XmlNodeList

        Dim sProductId As String = ""
        Dim sProductName As String = ""
        Dim sProductKey As String = ""
        Dim sFeatureId As String = ""
        Dim sFeatureName As String = ""
        Dim sFeatureLicenseType As String = ""
        Dim sXmlFragment As String = ""
        Dim sTempString As String = ""
        Dim sProductHaspIdType As String = ""
        Dim sProductHaspIdName As String = ""

        Dim oGardelixProductData As New GardelixProduct

        oXmlDoc.LoadXml(sProductXml)
        oNodeList = Nothing
        ' The absolute XPath only matches when the root element is hasp_info.
        oNodeList = oXmlDoc.DocumentElement.SelectNodes("/hasp_info/product")

        If oNodeList IsNot Nothing Then
            If oNodeList.Count > 0 Then
                For Each oTopNode In oNodeList
                    sProductId = ""
                    sProductName = ""
                    sProductKey = ""
                    sProductHaspIdType = ""
                    sTempString = oTopNode.InnerXml()
                    ' The substring checks on InnerXml guard SelectSingleNode, whose Nothing
                    ' result would otherwise raise on .InnerText.
                    If sTempString.Contains("<id>") Then
                        sProductId = oTopNode.SelectSingleNode("id").InnerText
                    End If
                    If sTempString.Contains("<name>") Then
                        sProductName = oTopNode.SelectSingleNode("name").InnerText
                    End If

                    If sTempString.Contains("<hasp id=") Then
                        If oTopNode.ChildNodes.Count > 0 Then
                            Dim ofc As XmlNode
                            Dim oelem As XmlElement
                            Dim sHaspTemp As String = ""
                            ' Only the first hasp element of a product is used; the Exit For below
                            ' stops after it, so further hasp entries are ignored.
                            For Each ofc In oTopNode
                                If ofc.NodeType = XmlNodeType.Element Then
                                    oelem = ofc
                                    If oelem.Name = "hasp" Then
                                        sHaspTemp = ofc.OuterXml
                                        If sHaspTemp.Contains("id=") Then
                                            sProductKey = ofc.Attributes("id").Value
                                        End If
                                        If sHaspTemp.Contains("type=") Then
                                            sProductHaspIdType = ofc.Attributes("type").Value
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Products without an id or without a hasp id are not added to the list.
                    If sProductId.Trim.Length > 0 And sProductKey.Trim.Length > 0 Then
                        oGardelixProductData.ClearData()
                        oGardelixProductData.ProductId = sProductId
                        oGardelixProductData.ProductHaspId = sProductKey
                        oGardelixProductData.ProductHaspIdType = sProductHaspIdType
                        oGardelixProductData.ProductName = sProductName
                        oGardelixProductList.AddProduct(oGardelixProductData)
                    End If

                Next

            End If
        End If




    End Sub

    ''' <summary>
    ''' Produces one GardelixProductFeatureItem per license element under each feature of each
    ''' product, combining product fields, feature id and name, and license type and times. One item
    ''' instance is refilled for every entry.
    ''' </summary>
    Private Sub ParseLicenseStatusInfoXmlV2FillFeatureList(ByVal sProductXml As String, ByRef oGardelixProductFeatureList As GardelixProductFeatureList)
        On Error Resume Next

        Dim oXmlDoc As New XmlDocument
        Dim oTopNode As XmlNode
        Dim oNodeList As XmlNodeList

        Dim sProductId As String = ""
        Dim sProductName As String = ""
        Dim sProductKey As String = ""
        Dim sFeatureId As String = ""
        Dim sFeatureName As String = ""
        Dim sFeatureLicenseType As String = ""
        Dim sFeatureLicenseTimeStart As String = ""
        Dim sFeatureLicenseTotalTime As String = ""
        Dim sXmlFragment As String = ""
        Dim sTempString As String = ""
        Dim sProductHaspIdType As String = ""
        Dim sProductHaspIdName As String = ""

        Dim oProductFeatureData As New GardelixProductFeatureItem

        oXmlDoc.LoadXml(sProductXml)
        oNodeList = Nothing
        oNodeList = oXmlDoc.DocumentElement.SelectNodes("/hasp_info/product")

        If oNodeList IsNot Nothing Then
            If oNodeList.Count > 0 Then
                For Each oTopNode In oNodeList
                    sProductId = ""
                    sProductName = ""
                    sProductKey = ""
                    sProductHaspIdType = ""
                    sTempString = oTopNode.InnerXml()
                    If sTempString.Contains("<id>") Then
                        sProductId = oTopNode.SelectSingleNode("id").InnerText
                    End If
                    If sTempString.Contains("<name>") Then
                        sProductName = oTopNode.SelectSingleNode("name").InnerText
                    End If

                    If sTempString.Contains("<hasp id=") Then
                        If oTopNode.ChildNodes.Count > 0 Then
                            Dim ofc As XmlNode
                            Dim oelem As XmlElement
                            Dim sHaspTemp As String = ""
                            For Each ofc In oTopNode
                                If ofc.NodeType = XmlNodeType.Element Then
                                    oelem = ofc
                                    If oelem.Name = "hasp" Then
                                        sHaspTemp = ofc.OuterXml
                                        If sHaspTemp.Contains("id=") Then
                                            sProductKey = ofc.Attributes("id").Value
                                        End If
                                        If sHaspTemp.Contains("type=") Then
                                            sProductHaspIdType = ofc.Attributes("type").Value
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next

                        End If
                    End If


                    ' Features are looked for only when the product's inner XML contains the
                    ' literal text <feature id=, which assumes id is the first attribute.
                    If sTempString.Contains("<feature id=") Then
                        If oTopNode.ChildNodes.Count > 0 Then
                            Dim ofc As XmlNode
                            Dim oelem As XmlElement
                            Dim sFeatureTemp As String = ""
                            ' <feature id="5100" name="PRODUCT FEATURE" />

                            For Each ofc In oTopNode
                                If ofc.NodeType = XmlNodeType.Element Then
                                    oelem = ofc
                                    If oelem.Name = "feature" Then
                                        sFeatureId = ""
                                        sFeatureName = ""
                                        sFeatureLicenseType = ""
                                        sFeatureLicenseTimeStart = ""
                                        sFeatureLicenseTotalTime = ""
                                        ' feature
                                        sFeatureTemp = ofc.OuterXml
                                        If sFeatureTemp.Contains("id=") Then
                                            sFeatureId = ofc.Attributes("id").Value
                                        End If
                                        If sFeatureTemp.Contains("name=") Then
                                            sFeatureName = ofc.Attributes("name").Value
                                        End If

                                        ' Features without an id are skipped, so their licenses
                                        ' are never examined.
                                        If sFeatureId.Trim.Length > 0 Then
                                            ' search for license info
                                            Dim ofcLic As XmlNode
                                            Dim oelem2 As XmlElement
                                            Dim sLicenseTemp As String = ""
                                            If ofc.ChildNodes.Count > 0 Then
                                                For Each ofcLic In ofc.ChildNodes
                                                    If ofcLic.NodeType = XmlNodeType.Element Then
                                                        oelem2 = ofcLic
                                                        If oelem2.Name = "license" Then
                                                            sLicenseTemp = ofcLic.InnerXml
                                                            If sLicenseTemp.Contains("<license_type>") Then
                                                                sFeatureLicenseType = ofcLic.SelectSingleNode("license_type").InnerText
                                                            End If
                                                            If sLicenseTemp.Contains("<time_start>") Then
                                                                sFeatureLicenseTimeStart = ofcLic.SelectSingleNode("time_start").InnerText
                                                            End If
                                                            If sLicenseTemp.Contains("<total_time>") Then
                                                                sFeatureLicenseTotalTime = ofcLic.SelectSingleNode("total_time").InnerText
                                                            End If
                                                            ' An entry is added only when the product id,
                                                            ' feature id and license type are all present;
                                                            ' time_start and total_time may be empty.
                                                            If sProductId.Trim.Length > 0 And sFeatureId.Trim.Length > 0 And sFeatureLicenseType.Trim.Length > 0 Then
                                                                oProductFeatureData.ProductId = sProductId
                                                                oProductFeatureData.ProductName = sProductName
                                                                oProductFeatureData.ProductKey = sProductKey
                                                                oProductFeatureData.FeatureId = sFeatureId
                                                                oProductFeatureData.FeatureName = sFeatureName
                                                                oProductFeatureData.FeatureLicense = sFeatureLicenseType
                                                                oProductFeatureData.ProductHaspIdType = sProductHaspIdType
                                                                oProductFeatureData.FeatureLicenseTimeStart = sFeatureLicenseTimeStart
                                                                oProductFeatureData.FeatureLicenseTotalTime = sFeatureLicenseTotalTime
                                                                oGardelixProductFeatureList.AddListItem(oProductFeatureData)
                                                            End If
                                                        End If
                                                    End If

                                                Next
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If



                Next

            End If
        End If


    End Sub


    ''' <summary>
    ''' Same write as WriteMemoryInfo(sWriteString), but a non-blank key id limits the login to that
    ''' key through a haspscope XML, so the memory of one particular key is written.
    ''' </summary>
    Public Sub WriteMemoryInfo(ByVal sWriteString As String, ByVal sProductKeyId As String)
        ClearLastStatus()

        Dim iBufferLength As Integer = sWriteString.Length + 1
        Dim dataBuf(iBufferLength) As Byte

        Dim hasp As New Aladdin.HASP.Hasp
        Dim file As Aladdin.HASP.HaspFile
        Dim iOffsetAddress As Integer = 0
        Dim status As Aladdin.HASP.HaspStatus
        Dim iHaspDataLength As Integer = 0
        Dim iInputDatalength As Integer = 0
        Dim iDatalength As Integer = 0
        Dim bBufferProcessOk As Boolean = False
        Dim byteAry_UserInput() As Byte

        Dim sScopeXml As String = ""

        ' The same haspscope shape as in the read overload; for example, key id "123" gives <hasp
        ' id="123"/> inside haspscope.
        If sProductKeyId.Trim.Length > 0 Then
            sScopeXml = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & _
                        "<haspscope>" & _
                        "   <hasp id=""" & sProductKeyId.Trim & """/>" & _
                        "</haspscope>"
        End If
        Try
            InitByteAry(dataBuf)
            byteAry_UserInput = System.Text.Encoding.Default.GetBytes(sWriteString)
            iHaspDataLength = dataBuf.Length
            iInputDatalength = byteAry_UserInput.Length
            If iInputDatalength > 0 Then
                iDatalength = 0
                Do While iDatalength < iInputDatalength
                    If iDatalength < iHaspDataLength Then
                        dataBuf(iDatalength) = byteAry_UserInput(iDatalength)
                    End If
                    iDatalength = iDatalength + 1
                Loop
            End If
            bBufferProcessOk = True
        Catch ex As Exception
            sLastError = ex.Message.ToString
        End Try

        If bBufferProcessOk Then
            Try
                ' A blank key id leaves sScopeXml empty, so the login falls back to the first key
                ' found, just like the single-argument overload.
                If sScopeXml.Trim.Length > 0 Then
                    hasp.Login(GardelixVendorCode.Code, sScopeXml)
                Else
                    hasp.Login(GardelixVendorCode.Code)
                End If

                file = hasp.GetFile(Aladdin.HASP.HaspFileId.ReadWrite)
                If Not file.IsLoggedIn Then
                    sLastError = "Login failed"
                Else
                    file.FilePos = iOffsetAddress
                    status = file.Write(dataBuf, 0, dataBuf.Length)
                    If status <> Aladdin.HASP.HaspStatus.StatusOk Then
                        sLastError = status.ToString
                    Else
                        sLastInfo = "Memory Write Success"
                    End If
                    hasp.Logout()
                End If

            Catch ex As Exception
                sLastError = ex.Message.ToString
            End Try
        End If
        Try
            hasp.Dispose()
        Catch ex As Exception

        End Try
    End Sub

End Class
