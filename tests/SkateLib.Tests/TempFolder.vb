''' <summary>
''' A fresh folder under the temp path for one test, deleted afterwards.
''' </summary>
Public Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "skatelib-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    Public Function File(ByVal pName As String) As String
        Return IO.Path.Combine(Path, pName)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Path, True)
        Catch
        End Try
    End Sub
End Class
