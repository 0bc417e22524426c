' Helpers shared by the tests: paths of the repository and a run of the import tool.
Public Module Repo
    Public Function Root() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(d, "Loader.sln"))
            d = IO.Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    ''' <summary>Runs an exe under mono with MONO_IOMAP=all and returns what it printed.</summary>
    Public Function RunExe(exe As String, ParamArray args() As String) As String
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Diagnostics.Process.Start(psi)
            p.StandardInput.Close()
            Dim out As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out
        End Using
    End Function

    ''' <summary>Copies the built import tool into dir with its Parameters.xml, TMPPath set to
    ''' tmpPath and each (old, new) pair of texts replaced; returns the copied exe.</summary>
    Public Function CopyImportTool(dir As String, tmpPath As String, ParamArray replace() As String) As String
        Dim built As String = IO.Path.GetDirectoryName(ImportTool())
        For Each f In {"ImportTool.exe", "ImportTool.exe.config"}
            IO.File.Copy(IO.Path.Combine(built, f), IO.Path.Combine(dir, f))
        Next
        Dim xml As String = IO.File.ReadAllText(IO.Path.Combine(built, "Parameters.xml"))
        For i As Integer = 0 To replace.Length - 1 Step 2
            xml = xml.Replace(replace(i), replace(i + 1))
        Next
        xml = Text.RegularExpressions.Regex.Replace(xml, "<TMPPath>.*</TMPPath>", "<TMPPath>" & tmpPath & "</TMPPath>")
        IO.File.WriteAllText(IO.Path.Combine(dir, "Parameters.xml"), xml)
        Return IO.Path.Combine(dir, "ImportTool.exe")
    End Function

    Public Function ImportTool() As String
        Return IO.Path.Combine(Root(), "ImportTool", "bin", "Debug", "net48", "ImportTool.exe")
    End Function
End Module
