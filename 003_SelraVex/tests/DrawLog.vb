''' <summary>
''' Reads what the grid draws. The stand-in libwin32.so draws nothing, so a job runs in an application domain of its
''' own over a copy of its test's folder whose libwin32.so is DrawLog.c, a wrapper over the real stand-in that logs
''' every fill, line, text and blit call (DrawLog.c names the lines).
''' </summary>
Public Module DrawLog
    ''' <summary>Runs job (a Shared Sub of a test assembly) and returns the drawing calls it made.</summary>
    Public Function Drawn(ByVal job As CrossAppDomainDelegate) As String()
        Dim bin As String = Path.GetDirectoryName(job.Method.DeclaringType.Assembly.Location)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "drawlog-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f As String In Directory.GetFiles(bin)
            File.Copy(f, Path.Combine(dir, If(Path.GetFileName(f) = "libwin32.so", "libwin32real.so", Path.GetFileName(f))))
        Next
        Using source As Stream = GetType(DrawLog).Assembly.GetManifestResourceStream("DrawLog.c"), copy As Stream = File.Create(Path.Combine(dir, "DrawLog.c"))
            source.CopyTo(copy)
        End Using
        Dim gcc As Process = Process.Start(New ProcessStartInfo("gcc", "-shared -fPIC -o libwin32.so DrawLog.c -L. -Wl,--no-as-needed -l:libwin32real.so -Wl,-rpath,'$ORIGIN' -ldl") With {.WorkingDirectory = dir, .UseShellExecute = False})
        gcc.WaitForExit()
        Assert.Equal(0, gcc.ExitCode)
        Dim log As String = Path.Combine(dir, "calls.log")
        File.WriteAllText(log, "")
        Environment.SetEnvironmentVariable("DRAWLOG", log)
        Dim setup As New AppDomainSetup With {.ApplicationBase = dir, .ConfigurationFile = Path.Combine(dir, Path.GetFileName(job.Method.DeclaringType.Assembly.Location) & ".config")}
        AppDomain.CreateDomain(dir, Nothing, setup).DoCallBack(job)
        Dim calls As String() = File.ReadAllLines(log)
        Directory.Delete(dir, True)
        Return calls
    End Function
End Module
