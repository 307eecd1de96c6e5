''' <summary>
''' Example host application: uses the library as an application would and prints each result, or
''' LastError where a call failed. Arguments: a folder for the C2V file, then a licence file.
''' </summary>
Module Program

    ' The product, feature and session that this application licenses.
    Const sProductId As String = "1"
    Const iFeatureId As Integer = 1
    Const sSessionKey As String = "session-1"

    Private Sub Show(ByVal sStep As String, ByVal sResult As String, ByVal sLastError As String)
        ' When sLastError is not empty it replaces the result, so a failed step prints its error.
        ' For example, a refused feature check prints "Feature 1: HaspNotFound".
        Console.WriteLine(sStep & ": " & If(sLastError = "", sResult, sLastError))
    End Sub

    Sub Main(ByVal args() As String)
        ' The folder argument is needed to build the C2V path, so without it nothing runs.
        If args.Length = 0 Then
            Console.WriteLine("Usage: ZalroLixExample <folder> [licence-file]")
            Return
        End If

        Dim oLic As New GardelixLicMain
        Dim sFingerPrint As String = oLic.GetHostFingerPrintInfoC2V()
        ' An empty fingerprint means the query failed, so no file is written and only the error is
        ' shown.
        If sFingerPrint <> "" Then
            Dim sC2VFile As String = IO.Path.Combine(args(0), "host_fingerprint.c2v")
            oLic.WriteHostFingerPrintInfoToFileC2V(sFingerPrint, sC2VFile)
            Show("Host fingerprint", "saved to " & sC2VFile, oLic.LastError)
        Else
            Show("Host fingerprint", "", oLic.LastError)
        End If

        Dim oProducts As New GardelixProductList
        oLic.FillProductList(oProducts)
        Show("Products on the keys", CStr(oProducts.ListCount), oLic.LastError)
        Dim oFeatures As New GardelixProductFeatureList
        oLic.FillProductFeatureList(oFeatures)
        Show("Features on the keys", CStr(oFeatures.ListCount), oLic.LastError)
        Dim bFeature As Boolean = oLic.IsFeatureExists(iFeatureId)
        Show("Feature " & iFeatureId, If(bFeature, "licensed", "not licensed"), oLic.LastError)

        Dim oLogins As New GardelixLoginMgr
        ' The same sSessionKey links adding, logging in, looking up and logging out, so all four
        ' calls must use it.
        oLogins.AddNewGardelixLoginItem(sProductId, iFeatureId, sSessionKey, Environment.UserName)
        oLogins.LogIn(sSessionKey)
        Dim oSession As GardelixLoginItem = oLogins.GetGardelixLoginItem(sSessionKey)
        ' The session's own LastError is shown, not oLic's, because the login runs inside the
        ' session item.
        Show("Session login", "logged in", oSession.LastError)
        Dim oRows As New ArrayList
        oLogins.GetLoginArrayList(oRows)
        Console.WriteLine("Session rows: " & String.Join(" | ", oRows.ToArray()))
        oLogins.LogOut(sSessionKey)
        Console.WriteLine("Session logout: " & If(oSession.IsLogOut, "logged out", "not logged out"))

        ' The licence file is the optional second argument.
        If args.Length > 1 Then
            Dim oRecord As New GardelixLicFileRecord
            oRecord.ReadFileIntoGardelixLicRec(args(1))
            ' InvalidLic takes the place of the error, so any message it holds replaces the
            ' company and licence line.
            Show("Licence file", oRecord.CompanyName & ", licence " & oRecord.LicNo, oRecord.InvalidLic)
        End If
    End Sub

End Module
