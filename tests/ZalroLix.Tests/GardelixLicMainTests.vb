Public Class GardelixLicMainTests

    <Fact>
    Public Sub HostFingerPrintIsRefusedWithoutALicenceHost()
        Dim oLic As New GardelixLicMain
        Assert.Equal("", oLic.GetHostFingerPrintInfoC2V())
        Assert.Equal(Refusal, oLic.LastError)
    End Sub

    <Fact>
    Public Sub WriteHostFingerPrintInfoToFileC2V_ReplacesTheFileAndRefusesBlanks()
        Dim oLic As New GardelixLicMain
        Dim sFile As String = TempPath("host.c2v")
        IO.File.WriteAllText(sFile, "an older and longer fingerprint")
        oLic.WriteHostFingerPrintInfoToFileC2V("<c2v/>", sFile)
        Assert.Equal("", oLic.LastError)
        Assert.Equal("<c2v/>", IO.File.ReadAllText(sFile))

        IO.File.Delete(sFile)
        oLic.WriteHostFingerPrintInfoToFileC2V("  ", sFile)
        Assert.Equal("FingerPrintInfo Blank", oLic.LastError)
        Assert.False(IO.File.Exists(sFile))
        oLic.WriteHostFingerPrintInfoToFileC2V("<c2v/>", " ")
        Assert.Equal("FingerPrintFile Blank", oLic.LastError)
        Assert.False(IO.File.Exists(" "))
    End Sub

End Class
