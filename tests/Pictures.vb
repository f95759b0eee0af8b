<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Small 32-bit PNG pictures made for the tests, each set in a new folder.
Module Pictures

    Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gmv-tests", Path.GetRandomFileName())).FullName
    End Function

    Function Picture(dir As String, name As String, width As Integer, height As Integer) As String
        Dim file As String = Path.Combine(Directory.CreateDirectory(dir).FullName, name)
        Using bmp As New Bitmap(width, height)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

End Module
