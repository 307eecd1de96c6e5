''' <summary>
''' Paths in a folder of the test run's own under the system's temporary folder.
''' </summary>
Public Module TempFiles

    Public ReadOnly Refusal As String = Aladdin.HASP.HaspStatus.HaspNotFound.ToString()

    Public Function TempPath(ByVal sName As String) As String
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ZalroLix.Tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Return IO.Path.Combine(sFolder, sName)
    End Function

End Module
