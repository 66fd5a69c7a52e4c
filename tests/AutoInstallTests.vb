Imports System.Net

''' <summary>
''' AutoInstall run as its own process, as its user runs it: it ends with End.
''' </summary>
Public Class AutoInstallTests
    <Fact>
    Public Sub Run_SetsSstlmToThisHost_ConfiguresAndStartsTheService_AndExits()
        ' A fresh folder for each run serves as Mono's registry root through MONO_REGISTRY_PATH
        ' and as the first PATH entry, so runs share no registry values or programs.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "autoinstall-" & Guid.NewGuid().ToString("N"))
        Dim key As String = Path.Combine(folder, "LocalMachine", "system", "currentcontrolset", "control", "session manager", "environment")
        Dim cmd As String = Path.Combine(folder, "cmd.exe")
        Directory.CreateDirectory(key)
        ' ConfigService.exe goes next to AutoInstall.exe in the working folder, while cmd.exe goes
        ' in the folder put first on PATH; both copies print their own path and arguments, which
        ' the asserts match.
        File.Copy("StandIn.exe", "ConfigService.exe", True)
        File.Copy("StandIn.exe", cmd)
        Process.Start("chmod", "+x " & cmd).WaitForExit()
        Dim start As New ProcessStartInfo("mono", "AutoInstall.exe") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("MONO_REGISTRY_PATH") = folder
        start.EnvironmentVariables("PATH") = folder & ":" & start.EnvironmentVariables("PATH")
        Using run As Process = Process.Start(start)
            ' Reading starts before waiting, so a full output pipe can't block the child while
            ' WaitForExit waits; after 30 seconds the child is killed and the asserts fail instead
            ' of hanging.
            Dim said As Threading.Tasks.Task(Of String) = run.StandardOutput.ReadToEndAsync()
            If Not run.WaitForExit(30000) Then run.Kill()
            Assert.Contains("ConfigService.exe asked: config sstlm type= interact type= own", said.Result)
            Assert.Contains("cmd.exe asked: /c net start sstlm", said.Result)
        End Using
        ' Mono keeps the key's values in values.xml, so finding SSTLM with this host's name shows
        ' the variable was set.
        Dim values As String = File.ReadAllText(Path.Combine(key, "values.xml"))
        Assert.Contains("name=""SSTLM""", values)
        Assert.Contains(">" & Dns.GetHostName() & "</value>", values)
        Directory.Delete(folder, True)
    End Sub
End Class
