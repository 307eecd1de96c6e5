''' <summary>
''' Checks how GardelixLicFileRecord reports a bad licence file through InvalidLic: a missing file,
''' a header line that is empty, has the wrong mark or is too short, and a record line that fails
''' its length check. Each case writes its text to a fresh temporary file and reads it back with
''' ReadFileIntoGardelixLicRec.
''' </summary>
Public Class GardelixLicFileRecordTests

    Private Shared Function ReadLicence(ByVal sContent As String) As GardelixLicFileRecord
        Dim sFile As String = TempPath("licence.lic")
        IO.File.WriteAllText(sFile, sContent)
        Dim oRec As New GardelixLicFileRecord
        oRec.ReadFileIntoGardelixLicRec(sFile)
        Return oRec
    End Function

    <Fact>
    Public Sub AMissingLicenceFileIsNotFound()
        Dim oRec As New GardelixLicFileRecord
        oRec.ReadFileIntoGardelixLicRec(TempPath("missing.lic"))
        Assert.Equal("00-License file not found.", oRec.InvalidLic)
    End Sub

    <Fact>
    Public Sub TheHeaderLineIsChecked()
        Assert.Equal("00-Invalid File", ReadLicence("").InvalidLic)
        Assert.Equal("00-Invalid Header Mark", ReadLicence("#AB" & vbCrLf).InvalidLic)
        ' "~A" has the right mark but only two characters, so it fails on length, while the
        ' three-character "~AB" in the next test passes the header checks.
        Assert.Equal("00-Invalid Header Length", ReadLicence("~A" & vbCrLf).InvalidLic)
    End Sub

    <Fact>
    Public Sub ARecordThatFailsItsLengthCheckMarksTheFileModified()
        ' The header passes, so VerRef is set from its second character, and only then does the
        ' eight-character record fail its check.
        Dim oRec As GardelixLicFileRecord = ReadLicence("~AB" & vbCrLf & "xxxxxxxx" & vbCrLf)
        Assert.Equal("02-file modified", oRec.InvalidLic)
        ' VerRef holds the character code as text, so "A" gives "65".
        Assert.Equal(CStr(Asc("A"c)), oRec.VerRef)
        ' No field of the failed record reaches the object, so CompanyName stays empty.
        Assert.Equal("", oRec.CompanyName)
    End Sub

End Class
