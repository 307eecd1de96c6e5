''' <summary>
''' Loads license details from a text file into string fields exposed as properties.
''' ReadFileIntoGardelixLicRec checks and opens the file and validates a header line. It then
''' decodes each later line with DE_Crypt into a four-character tag, a two-digit length and a value,
''' and stores recognised values in the matching fields. Reading stops at a line reading EOL, at end
''' of file or at the first bad line. Each failure it detects writes a code and message into
''' InvalidLic instead of raising an error, so callers check InvalidLic after the call.
''' </summary>
Public Class GardelixLicFileRecord
    Private sxSwType As String = ""
    Private sxSwSubType As String = ""
    Private sxCompanyName As String = ""
    Private sxAddress1 As String = ""
    Private sxAddress2 As String = ""
    Private sxAddress3 As String = ""
    Private sxAddress4 As String = ""
    Private sxLicNo As String = ""
    ''' <summary>
    ''' Backs LicDate and is filled from the DATE record.
    ''' </summary>
    Private sxDate_Renamed As String = ""
    Private sxRemarks As String = ""
    Private sxVerRef As String = ""
    ''' <summary>
    ''' Empty while no problem has been found; otherwise a two-character record number, a dash and a
    ''' message, with 00 for problems with the file or the header.
    ''' </summary>
    Private sxInvalidLic As String = ""

    Private sxSRS As String = ""
    ''' <summary>
    ''' Filled from the REM1 record, with the same value as sxRemarks and sxREM1.
    ''' </summary>
    Private sxCID As String = ""
    Private sxAMC As String = ""
    Private sxSEAT As String = ""
    Private sxDAYS As String = ""
    Private sxREM1 As String = ""

    ''' <summary>
    ''' Written only through LastError and InitVals; a read never sets it.
    ''' </summary>
    Private sLastErr As String = ""

    ''' <summary>
    ''' Every field already starts as an empty string from its initializer, so the constructor has
    ''' nothing to set.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Resets every field, including the ones a read leaves alone.
    ''' </summary>
    Private Sub InitVals()
        On Error Resume Next

        sxSwType = ""
        sxSwSubType = ""
        sxCompanyName = ""
        sxAddress1 = ""
        sxAddress2 = ""
        sxAddress3 = ""
        sxAddress4 = ""
        sxLicNo = ""
        sxDate_Renamed = ""
        sxRemarks = ""
        sxVerRef = ""
        sxInvalidLic = ""

        sxSRS = ""
        sxCID = ""
        sxAMC = ""
        sxSEAT = ""
        sxDAYS = ""
        sxREM1 = ""

        sLastErr = ""

    End Sub
    Public Sub ReadFileIntoGardelixLicRec(ByVal strLicFile As String)
        Dim sFile As String = ""
        Dim iFreeFileNum As Short = 0
        Dim sLine As String = ""
        Dim sDcptLine As String = ""
        Dim sRecTag As String = ""
        Dim sRecLen As String = ""
        Dim sRecValue As String = ""
        Dim bFirstLine As Boolean = False
        Dim sMark As String = ""
        Dim sBuld As String = ""
        Dim sCID As String = ""
        Dim iRec As Short = 0
        Dim bFileValid As Boolean = False
        Dim [iF] As Integer = -1

        On Error Resume Next

        iRec = 0

        sFile = strLicFile
        iFreeFileNum = -1
        sLine = ""
        sDcptLine = ""
        bFirstLine = True
        sMark = ""
        sBuld = ""
        sCID = ""

        ' A read resets only these fields and the two below. sxRemarks, sxSRS, sxCID, sxREM1 and
        ' sLastErr keep earlier values unless ClearData runs first. A record missing from the file
        ' leaves its field empty.
        sxSwType = ""
        sxSwSubType = ""
        sxCompanyName = ""
        sxAddress1 = ""
        sxAddress2 = ""
        sxAddress3 = ""
        sxAddress4 = ""
        sxLicNo = ""
        sxDate_Renamed = ""
        sxVerRef = ""
        sxInvalidLic = ""
        ' Stays True until the first failure. Later steps are skipped once it is False, and the
        ' loop then ends.
        bFileValid = True

        On Error Resume Next
        ' An empty result from Dir means no matching file, which is reported as "00-License file
        ' not found."
        If Dir(strLicFile) <> "" Then

            [iF] = FreeFile()
            ' Under On Error Resume Next a failed open does not throw. Err is cleared just before
            ' FileOpen so that Err.Number afterwards reflects only the open.
            Err.Clear()

            FileOpen([iF], sFile, OpenMode.Input)
            If Err.Number = 0 Then

                ' A file with no lines at all is rejected before the loop starts.
                If EOF([iF]) = True Then
                    sxInvalidLic = "00-Invalid File"
                    bFileValid = False
                End If

                If bFileValid = True Then

                    While EOF([iF]) = False

                        sLine = LineInput([iF])
                        ' A line that trims to EOL, in any letter case, ends the read, and lines
                        ' after it are never examined. Without an EOL line, reading runs to end of
                        ' file.
                        If StrComp(myTrim(sLine), "EOL", CompareMethod.Text) <> 0 Then

                            ' Counts every line before EOL, header included, so the header is
                            ' record 1 and the first data line is record 2; this number prefixes
                            ' data-line errors.
                            iRec = CType(iRec + 1, Short)
                            ' Only the first line is a header. It needs at least three characters
                            ' and must start with ~.
                            If bFirstLine = True Then
                                If Len(sLine) >= 3 Then
                                    sMark = Mid(sLine, 1, 1)
                                    sBuld = Mid(sLine, 2, 1)
                                    sCID = Mid(sLine, 3, 1)

                                    If sMark <> "~" Then
                                        sxInvalidLic = "00-Invalid Header Mark"
                                        bFileValid = False
                                    End If

                                    If bFileValid = True Then
                                        ' The character code of the second header character, as
                                        ' text; a header starting ~A gives VerRef "65".
                                        sxVerRef = myTrim(myStr(Asc(sBuld)))
                                    End If

                                    If bFileValid = True Then
                                    End If
                                Else
                                    sxInvalidLic = "00-Invalid Header Length"
                                    bFileValid = False
                                End If
                            End If


                            If bFileValid = True Then
                                ' Keeps the header out of record parsing, because bFirstLine turns
                                ' False only at the end of the first pass.
                                If bFirstLine = False Then
                                    ' A data line needs at least six characters: four for the tag
                                    ' and two for the length. Shorter lines count as modified.
                                    If Len(sLine) >= 6 Then
                                        sDcptLine = DE_Crypt(sLine)
                                        sRecTag = ""
                                        sRecLen = ""
                                        sRecValue = ""
                                        ' A decoded line LCNO04ABCD gives tag LCNO, length 04 and
                                        ' value ABCD; Val("04") = 4 = Len("ABCD"), so LicNo
                                        ' becomes ABCD.
                                        sRecTag = Mid(sDcptLine, 1, 4)
                                        sRecLen = Mid(sDcptLine, 5, 2)

                                        ' Each length character is passed through Val on its own,
                                        ' and each result must lie between 0 and 9.
                                        If (Val(Mid(sRecLen, 1, 1)) >= 0) And (Val(Mid(sRecLen, 1, 1)) <= 9) And ((Val(Mid(sRecLen, 2, 1)) >= 0) And (Val(Mid(sRecLen, 2, 1)) <= 9)) Then

                                            sRecValue = Mid(sDcptLine, 7)
                                            ' The value runs from position 7 to the end of the
                                            ' decoded line, so its length must match the two-digit
                                            ' field exactly; one character more or fewer fails the
                                            ' line.
                                            If Val(sRecLen) = Len(sRecValue) Then

                                                ' Tags are matched as whole four-character strings.
                                                ' "SRS " carries a trailing space to fill its four
                                                ' characters. Unknown tags are skipped without
                                                ' error, and a repeated tag overwrites the earlier
                                                ' value.
                                                Select Case sRecTag

                                                    Case "SOFT"
                                                        sxSwType = sRecValue
                                                    Case "TYPE"
                                                        sxSwSubType = sRecValue
                                                    Case "COMP"
                                                        sxCompanyName = sRecValue
                                                    Case "ADD1"
                                                        sxAddress1 = sRecValue
                                                    Case "ADD2"
                                                        sxAddress2 = sRecValue
                                                    Case "ADD3"
                                                        sxAddress3 = sRecValue
                                                    Case "ADD4"
                                                        sxAddress4 = sRecValue
                                                    Case "LCNO"
                                                        sxLicNo = sRecValue
                                                    Case "DATE"
                                                        sxDate_Renamed = sRecValue
                                                    ' A single REM1 record fills three fields at once.
                                                    Case "REM1"
                                                        sxRemarks = sRecValue
                                                        sxREM1 = sRecValue
                                                        sxCID = sRecValue
                                                    Case "SRS "
                                                        sxSRS = sRecValue
                                                End Select
                                            Else
                                                ' The record number is padded to two digits, so
                                                ' record 3 gives "03-file modified"; from 100 on,
                                                ' only the last two digits are kept.
                                                sxInvalidLic = Right("00" & myTrim(myStr(iRec)), 2) & _
                                                    "-file modified"
                                                bFileValid = False
                                            End If
                                        Else
                                            sxInvalidLic = Right("00" & myTrim(myStr(iRec)), 2) & _
                                                    "-file modified"

                                            bFileValid = False
                                        End If
                                    Else
                                        sxInvalidLic = Right("00" & myTrim(myStr(iRec)), 2) & _
                                                    "-file modified"

                                        bFileValid = False
                                    End If
                                End If
                            End If
                        Else
                            Exit While
                        End If

                        ' Cleared after every line so the header branch runs once. Any failure
                        ' ends the loop at this point, leaving later records unread.
                        bFirstLine = False
                        If bFileValid = False Then
                            Exit While
                        End If
                    End While
                End If
                ' Reached whether reading succeeded or failed, but only on the path where the open
                ' worked.
                FileClose([iF])

                If bFileValid = True Then
                End If
            Else
                sxInvalidLic = "00-Unable to open License file."
                bFileValid = False
            End If
        Else
            sxInvalidLic = "00-License file not found."
            bFileValid = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the trimmed input, or an empty string when the call fails, for example when sInput
    ''' is Nothing.
    ''' </summary>
    Private Function myTrim(ByVal sInput As String) As String
        Dim sRetVal As String = ""
        Try
            sRetVal = sInput.ToString.Trim()
        Catch ex As Exception
        End Try
        Return sRetVal
    End Function
    ''' <summary>
    ''' Gives the integer as decimal text, such as 7 as "7", for VerRef and the record-number
    ''' prefix.
    ''' </summary>
    Private Function myStr(ByVal iInput As Integer) As String
        Dim sRetVal As String = ""
        Try
            sRetVal = iInput.ToString.Trim()
        Catch ex As Exception
        End Try
        Return sRetVal
    End Function
    ''' <summary>
    ''' Each character's code is lowered by 95 plus its 1-based position, after 255 is added to
    ''' codes of 95 or less. So the same character decodes differently at different positions. For
    ''' example, code 200 at position 5 becomes 200 - 100 = 100, which is "d", and code 50 at
    ''' position 2 becomes 305 - 97 = 208.
    ''' </summary>
    Private Function DE_Crypt(ByVal Str2Decr As String) As String
        Dim sRetStr As String = ""
        Dim iCharAt As Short = 0
        Dim sCharAt As String = ""
        Dim iStrLen As Short = 0
        Dim iPos As Short = 0

        iStrLen = CType(Len(Str2Decr), Short)
        iCharAt = 0
        For iPos = 1 To iStrLen
            sCharAt = Mid(Str2Decr, iPos, 1)
            iCharAt = CType(Asc(sCharAt), Short)
            If iCharAt <= 95 Then
                iCharAt = CType(iCharAt + 255, Short)
            End If
            iCharAt = CType(iCharAt - (95 + iPos), Short)
            sCharAt = CType(Chr(iCharAt), String)
            sRetStr = sRetStr & sCharAt
        Next
        DE_Crypt = sRetStr
    End Function
    ''' <summary>
    ''' Unlike the start of a read, resets every field, including LastError, sxRemarks, SRS, CID and
    ''' REM1.
    ''' </summary>
    Public Sub ClearData()
        On Error Resume Next
        InitVals()
    End Sub
    ''' <summary>
    ''' SwType through LicNo each return the value of one tagged record: SOFT, TYPE, COMP, ADD1 to
    ''' ADD4 and LCNO, in that order.
    ''' </summary>
    Public Property SwType() As String
        Get
            Return sxSwType
        End Get
        Set(ByVal Value As String)
            sxSwType = Value
        End Set
    End Property
    Public Property SwSubType() As String
        Get
            Return sxSwSubType
        End Get
        Set(ByVal Value As String)
            sxSwSubType = Value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            Return sxCompanyName
        End Get
        Set(ByVal Value As String)
            sxCompanyName = Value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Return sxAddress1
        End Get
        Set(ByVal Value As String)
            sxAddress1 = Value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Return sxAddress2
        End Get
        Set(ByVal Value As String)
            sxAddress2 = Value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Return sxAddress3
        End Get
        Set(ByVal Value As String)
            sxAddress3 = Value
        End Set
    End Property
    Public Property Address4() As String
        Get
            Return sxAddress4
        End Get
        Set(ByVal Value As String)
            sxAddress4 = Value
        End Set
    End Property
    Public Property LicNo() As String
        Get
            Return sxLicNo
        End Get
        Set(ByVal Value As String)
            sxLicNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the DATE record's text as stored, with no date parsing.
    ''' </summary>
    Public Property LicDate() As String
        Get
            Return sxDate_Renamed
        End Get
        Set(ByVal Value As String)
            sxDate_Renamed = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the record tagged "SRS ", with its trailing space.
    ''' </summary>
    Public Property SRS() As String
        Get
            Return sxSRS
        End Get
        Set(ByVal Value As String)
            sxSRS = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the same REM1 record value as the REM1 property.
    ''' </summary>
    Public Property CID() As String
        Get
            Return sxCID
        End Get
        Set(ByVal Value As String)
            sxCID = Value
        End Set
    End Property
    Public Property REM1() As String
        Get
            Return sxREM1
        End Get
        Set(ByVal Value As String)
            sxREM1 = Value
        End Set
    End Property
    Public Property LastError() As String
        Get
            Return sLastErr
        End Get
        Set(ByVal Value As String)
            sLastErr = Value
        End Set
    End Property
    ''' <summary>
    ''' Comes from the header's second character, not from any tagged record.
    ''' </summary>
    Public Property VerRef() As String
        Get
            Return sxVerRef
        End Get
        Set(ByVal Value As String)
            sxVerRef = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty value after a read means the read found no problem; the setter lets callers
    ''' overwrite it.
    ''' </summary>
    Public Property InvalidLic() As String
        Get
            Return sxInvalidLic
        End Get
        Set(ByVal Value As String)
            sxInvalidLic = Value
        End Set
    End Property
End Class
