''' <summary>
''' Starts the program's shared state as CommonCode.Init does and gives each test its own folder.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "lisa8-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        If Environment.GetEnvironmentVariable("TEMP") Is Nothing Then Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath())
        CommonCode.Init()
    End Sub

    Protected Function WriteFile(ByVal name As String, ByVal text As String) As String
        Dim fileName = Path.Combine(Folder, name)
        File.WriteAllText(fileName, text)
        Return fileName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
