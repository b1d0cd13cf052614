''' <summary>
''' A folder of its own under the system temp path for one test's databases and files; deleted on
''' Dispose.
''' </summary>
Friend NotInheritable Class TempFolder
  Implements IDisposable

  Public ReadOnly Property Path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "launcher-services-" & Guid.NewGuid().ToString("N"))

  Public Sub New()
    System.IO.Directory.CreateDirectory(Path)
  End Sub

  Public Function File(name As String) As String
    Return System.IO.Path.Combine(Path, name)
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    Try
      System.IO.Directory.Delete(Path, True)
    Catch
    End Try
  End Sub

End Class
