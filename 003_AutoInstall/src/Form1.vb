Imports System.Timers
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    Me.Show()
    Dim t As New System.Timers.Timer(2000)
    AddHandler t.Elapsed, AddressOf OnTime
    ' Fires once after two seconds so the form can paint first; Elapsed runs on a pool thread, not
    ' the UI thread.
    t.AutoReset = False
    t.Enabled = True
End Sub
Public Shared Sub OnTime(ByVal source As Object, ByVal e As ElapsedEventArgs)
Try
Dim Environmentkey As Microsoft.Win32.RegistryKey
Environmentkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("system\CurrentControlSet\control\Session Manager\Environment", True)
Environmentkey.SetValue("SSTLM", System.Net.Dns.GetHostName)
Shell("""" & Microsoft.VisualBasic.Compatibility.VB6.Support.GetPath & "\ConfigService.exe"" config sstlm type= interact type= own", AppWinStyle.Hide, True)
' Shell waits for the config step to finish, so the service starts with its new settings.
Shell("cmd.exe /c net start sstlm", AppWinStyle.Hide, True)
End
Catch exc As Exception
MsgBox(exc.Message, MsgBoxStyle.Critical)
End
End Try
End Sub
End Class
