Imports System.Reflection
Imports DXF2PDMS

''' <summary>
''' The window's jobs, through the real form _DXF_PDMS.
''' </summary>
Public Class DxfFormTests
    ''' <summary>
    ''' A full path, because the input box is compared with the exact text that the dialog returns.
    ''' </summary>
    Private Shared ReadOnly Dxf As String = Path.GetFullPath(Path.Combine("data", "plant.dxf"))

    ''' <summary>
    ''' Once the dialog is up, types fileName into it and presses its Open/Save button, or presses
    ''' Cancel where fileName is Nothing.
    ''' </summary>
    Private Shared Sub Answer(ByVal dialog As FileDialog, ByVal fileName As String)
        ' A Timer ticks on this thread, inside the dialog's own message loop, so the answer is
        ' given while PerformClick is still blocked in the dialog.
        Dim ticker As New Timer With {.Interval = 50}
        AddHandler ticker.Tick,
            Sub()
                Dim button As Button = CType(Field(dialog, If(fileName Is Nothing, "cancelButton", "openSaveButton")), Button)
                ' Ticks that come before the dialog's form is visible do nothing, and the timer
                ' keeps ticking until it is.
                If button.FindForm() Is Nothing OrElse Not button.FindForm().Visible Then Exit Sub
                ' Disposed before the click, so each Answer answers exactly one dialog.
                ticker.Dispose()
                If fileName IsNot Nothing Then CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = fileName
                button.PerformClick()
            End Sub
        ticker.Start()
    End Sub

    ''' <summary>
    ''' Reads a private instance field declared on FileDialog. If no field has that name, GetField
    ''' returns Nothing and GetValue throws.
    ''' </summary>
    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return GetType(FileDialog).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
    End Function

    <Fact>
    Public Sub Start_ShowsTheTitleAndTheDefaultChoices()
        ' Values unlike the defaults, so the asserts show that showing the form resets them rather
        ' than leaving another test's values.
        UnitsFactor = 1 : TransferType = "Stru"
        Using form As New _DXF_PDMS
            form.Show()
            Assert.Equal(ProductDesc, form.Text)
            Assert.Equal("IN", form.cmbUnits.Text)
            Assert.Equal(25.4, UnitsFactor)
            Assert.Equal("1", form.txtScale.Text)
            Assert.True(form.rbtnEquip.Checked)
            Assert.Equal("Equi", TransferType)
        End Using
    End Sub

    <Fact>
    Public Sub InputButton_OpensADxfDialog_ThatFillsTheBox_OrLeavesItWhenCancelled()
        Using form As New _DXF_PDMS
            form.Show()
            ' Set up before the click, because the click blocks until the dialog closes.
            Answer(form.ofd, Dxf)
            form.dxf_file.PerformClick()
            Assert.Equal("Neutral File (*.dxf)|*.dxf", form.ofd.Filter)
            Assert.Equal(Dxf, form._dxf_file_name.Text)
            ' Cancelling leaves the box as the earlier answer left it.
            Answer(form.ofd, Nothing)
            form.dxf_file.PerformClick()
            Assert.Equal(Dxf, form._dxf_file_name.Text)
        End Using
    End Sub

    <Fact>
    Public Sub OutputButton_OpensAMacDialog_ThatTakesANewName()
        ' Deleted first, so the dialog is given a name that doesn't exist yet.
        Dim mac As String = Path.Combine(Path.GetTempPath(), "new.mac")
        File.Delete(mac)
        Using form As New _DXF_PDMS
            form.Show()
            Answer(form.ofd, mac)
            form.mac_file.PerformClick()
            Assert.Equal("Macro File (*.mac)|*.mac", form.ofd.Filter)
            Assert.Equal(mac, form._mac_file_name.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MouseUpInAnEmptyOutputBox_SuggestsTheInputAsMac()
        Using form As New _DXF_PDMS
            form.Show()
            ' A mixed-case name with an upper-case extension; the expected "/jobs/plant.mac" shows
            ' the whole path lowercased and the extension replaced.
            form._dxf_file_name.Text = "/Jobs/Plant.DXF"
            Dim mouseUp As MethodInfo = GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' OnMouseUp is protected, so it is invoked through reflection to raise MouseUp as a
            ' click would.
            mouseUp.Invoke(form._mac_file_name, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Assert.Equal("/jobs/plant.mac", form._mac_file_name.Text)
            ' The output box now holds text, so a second mouse-up leaves it unchanged even though
            ' the input changed.
            form._dxf_file_name.Text = "/Jobs/Other.dxf"
            mouseUp.Invoke(form._mac_file_name, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Assert.Equal("/jobs/plant.mac", form._mac_file_name.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Choices_AreHandedToTheTransfer()
        Using form As New _DXF_PDMS, boxes As New MessageBoxes
            form.Show()
            ' Each control updates the shared General values at once, with no Apply: index 1 gives
            ' factor 1, Structure gives "Stru", and the scale text gives 1000.
            form.cmbUnits.SelectedIndex = 1
            form.rbtnStruc.Checked = True
            form.txtScale.Text = "1000"
            Assert.Equal(1.0, UnitsFactor)
            Assert.Equal("Stru", TransferType)
            Assert.Equal(1000.0, ScaleFactor)
            ' A non-numeric scale shows a message whose caption is empty, hence the leading ": ".
            form.txtScale.Text = "ten"
            Assert.Equal({": Please enter scaling value (eg- 1000)"}, boxes.Shown)
            form.txtScale.Text = "1"
        End Using
    End Sub

    <Fact>
    Public Sub Apply_IsRefusedByTheLicenceManager_AndWritesNothing()
        Dim mac As String = Path.Combine(Path.GetTempPath(), "refused.mac")
        File.Delete(mac)
        Using form As New _DXF_PDMS, boxes As New MessageBoxes
            form.Show()
            form._dxf_file_name.Text = Dxf
            form._mac_file_name.Text = mac
            ' Apply asks for a licence first, and LicenseClient.Request returns False, so
            ' start_license shows its refusal and no macro file is created.
            form._Apply.PerformClick()
            Assert.Equal({ProductDesc & ": The licence manager granted no licence for " & ProductDesc & "."}, boxes.Shown)
        End Using
        Assert.False(File.Exists(mac))
    End Sub

    <Fact>
    Public Sub CheckInput_NamesTheMissingFile()
        Using form As New _DXF_PDMS, boxes As New MessageBoxes
            form.Show()
            ' Each call reports only the first missing name: the input name while both are empty,
            ' then the output name.
            Assert.False(form.check_input())
            form._dxf_file_name.Text = Dxf
            Assert.False(form.check_input())
            form._mac_file_name.Text = "out.mac"
            Assert.True(form.check_input())
            Assert.Equal({ProductDesc & ": Input File name is not specified.", ProductDesc & ": Output File name is not specified."}, boxes.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindow()
        ' No Using: the Close button disposes the form itself, which IsDisposed shows.
        Dim form As New _DXF_PDMS
        form.Show()
        form._Close.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
