''' <summary>
''' Writes the application's four-part version number as four #define lines (MAJOR, MINOR, RELEASE,
''' BUILD) into a VersionInfo.iss file, replacing any existing file.
''' </summary>
Module ModuleSetupScripter

Class SetupScripter
 Public Shared Sub WriteVersionInfo(Optional ByVal FileName As String = "")
  ' With no name given, the file goes three folders above the executable's folder, into scripts.
  If FileName = "" Then FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "..", "..", "..", "scripts", "VersionInfo.iss")
  Dim VIFile As New IO.FileStream(FileName, IO.FileMode.Create)
  Dim VIWriter As New IO.StreamWriter(VIFile)
  VIWriter.WriteLine("#define MAJOR " & My.Application.Info.Version.ToString.Split(CChar(".")).GetValue(0).ToString)
  VIWriter.WriteLine("#define MINOR " & My.Application.Info.Version.ToString.Split(CChar(".")).GetValue(1).ToString)
  VIWriter.WriteLine("#define RELEASE " & My.Application.Info.Version.ToString.Split(CChar(".")).GetValue(2).ToString)
  VIWriter.WriteLine("#define BUILD " & My.Application.Info.Version.ToString.Split(CChar(".")).GetValue(3).ToString)
  ' Closing the writer first flushes its buffered text into the file stream.
  VIWriter.Close()
  VIFile.Close()


 End Sub


End Class

End Module
