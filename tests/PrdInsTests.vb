Imports PrdIns

''' <summary>
''' The setup menu's jobs, through the real form ProdName, its folder pointed at the test's own.
''' </summary>
Public Class PrdInsTests
    Implements IDisposable

    ''' <summary>
    ''' A folder of its own for each test instance, which Dispose removes.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "prdins-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' app points the form at Folder, where it looks for product.ini, splash.jpg and the setup
    ''' folders; it is set before Show, since the tests find everything loaded once the form is
    ''' shown.
    ''' </summary>
    Private Function Menu(Optional ByVal withIni As Boolean = True) As ProdName
        If withIni Then File.Copy("product.ini", Path.Combine(Folder, "product.ini"))
        Dim form As New ProdName With {.app = Folder}
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub Start_ShowsTheProductOfProductIni()
        Using form As ProdName = Menu()
            Assert.Equal("3D DXF to PDMS/E3D", form.PrdName.Text)
            ' The version text keeps its leading space.
            Assert.Equal(" Version 1.0", form.PrVersion.Text)
            Assert.Equal("2. Install 3D DXF to PDMS/E3D", form.IClient.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithASplash_ShowsItBehindTheProduct()
        ' A 40×30 JPEG, so a background of that size shows the splash was loaded, with no message
        ' shown.
        Using splash As New Drawing.Bitmap(40, 30)
            splash.Save(Path.Combine(Folder, "splash.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Using boxes As New MessageBoxes, form As ProdName = Menu()
            Assert.Empty(boxes.Shown)
            Assert.Equal("3D DXF to PDMS/E3D", form.PrdName.Text)
            Assert.Equal(" Version 1.0", form.PrVersion.Text)
            Assert.Equal(New Drawing.Size(40, 30), form.BackgroundImage.Size)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutProductIni_ReportsIt()
        ' Without product.ini, one message is shown and the product name stays empty.
        Using boxes As New MessageBoxes, form As ProdName = Menu(False)
            Assert.Single(boxes.Shown)
            Assert.Equal("", form.PrdName.Text)
        End Using
    End Sub

    <Theory>
    <InlineData("ISSTLM", "SSTLM")>
    <InlineData("IClient", "Client")>
    Public Sub InstallButton_StartsItsSetup(ByVal button As String, ByVal setup As String)
        ' A probe in the installer's place, which leaves a file behind when it is started.
        Dim exe As String = Path.Combine(Folder, setup, "Setup.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(exe))
        ' A shell script with a #! line runs on Unix under the name Setup.exe, and touch leaves
        ' "$0.started" beside it.
        File.WriteAllText(exe, "#!/bin/sh" & vbLf & "touch ""$0.started""" & vbLf)
        Process.Start("chmod", "+x " & exe).WaitForExit()
        Using boxes As New MessageBoxes, form As ProdName = Menu()
            CType(form.Controls(button), Button).PerformClick()
            Assert.Empty(boxes.Shown)
        End Using
        ' The setup is started without waiting, so the test polls for up to 100 × 50 ms, 5
        ' seconds.
        For i As Integer = 1 To 100
            If File.Exists(exe & ".started") Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.True(File.Exists(exe & ".started"))
    End Sub

    <Fact>
    Public Sub ReadMeButton_WithTheReadMeMissing_ReportsIt()
        Using boxes As New MessageBoxes, form As ProdName = Menu()
            ' The folder holds no read-me, so the button shows exactly one message.
            form.ReadMeFirst.PerformClick()
            Assert.Single(boxes.Shown)
        End Using
    End Sub
End Class
