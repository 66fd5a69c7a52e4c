' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which can't
' be had here: only the member that AutoInstall calls.
Imports System.IO
Imports System.Reflection

Public Module Support
    ''' <summary>
    ''' The folder of the running program, with no separator at its end.
    ''' </summary>
    Public Function GetPath() As String
        Return Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
    End Function
End Module
