' A plain stand-in for the Windows programs that the installers call, laid under their names:
' ConfigService.exe (the service configuration tool), cmd.exe (running "net start", Windows'
' service start) and the CD's installers SSTLM\Setup.exe and Client\Setup.exe. It only says what
' it was started as and what it was asked to do, and exits 0.
Imports System.Reflection

Module StandIn
    Sub Main(ByVal args() As String)
        Console.WriteLine("stand-in " & Assembly.GetEntryAssembly().Location & " asked: " & String.Join(" ", args))
    End Sub
End Module
