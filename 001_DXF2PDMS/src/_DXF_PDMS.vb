''' <summary>
''' Windows form that gathers a DXF input path, a macro output path, a units choice, a scale value
''' and a transfer type, then runs the conversion. Control events store the settings as they change:
''' TransferType gets "Equi" or "Stru", and General.UnitsFactor and General.ScaleFactor get numbers.
''' Apply calls General.initialize, then starts the license, then checks the inputs. After that it
''' passes the input path to read_dxf.Read and calls write_mac.write only when the read succeeds.
''' Close stops the license before closing the form.
''' </summary>
Public Class _DXF_PDMS

    Public Function init_form()
        '   Initialising the form
        _dxf_file_name.Text = ""
        _mac_file_name.Text = ""
        ofd.FileName = ""
        ' Selecting index 0 raises cmbUnits_SelectedIndexChanged only if the index was different,
        ' which then sets UnitsFactor to 25.4.
        cmbUnits.SelectedIndex = 0
        Me.Text = ProductDesc
    End Function

    Private Sub _DXF_PDMS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '   Initialising the form
        init_form()
        ' If this changes the checked state, rbtnEquip_CheckedChanged runs and sets TransferType
        ' before any transfer starts.
        rbtnEquip.Checked = True
    End Sub

    ''' <summary>
    ''' The event also fires when this button becomes unchecked, and that is when SelectTransfer
    ''' picks "Stru".
    ''' </summary>
    Private Sub rbtnEquip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnEquip.CheckedChanged
        '   set the transfer type when the selection changes
        SelectTransfer()
    End Sub

    Sub SelectTransfer()
        If rbtnEquip.Checked = True Then
            TransferType = "Equi"
        Else
            TransferType = "Stru"
        End If
    End Sub

    Private Sub dxf_file_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dxf_file.Click

        '   If user clicks the open button in DXF file option,
        '   fill file type, extension and browse the input file

        ofd.Filter = "Neutral File (*.dxf)|*.dxf"
        ofd.DefaultExt = ".dxf"
        ofd.FileName = ""
        ofd.CheckPathExists = True
        ofd.CheckFileExists = True
        ofd.ShowDialog()
        ' FileName was cleared before the dialog opened, so a cancelled dialog leaves it empty and
        ' the text box keeps its value.
        If ofd.FileName = "" Then Exit Sub
        _dxf_file_name.Text = ofd.FileName
    End Sub

    Private Sub mac_file_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mac_file.Click

        '   If user clicks the open button in Output file option,
        '   fill file type, extension and browse the output file

        ofd.Filter = "Macro File (*.mac)|*.mac"
        ofd.DefaultExt = ".mac"
        ofd.FileName = ""
        ' The output macro may not exist yet, so only its folder has to exist.
        ofd.CheckFileExists = False
        ofd.CheckPathExists = True
        ofd.ShowDialog()
        If ofd.FileName = "" Then Exit Sub
        _mac_file_name.Text = ofd.FileName
    End Sub

    Private Sub _Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Close.Click
        stop_license()
        Me.Close()
    End Sub

    Function check_input() As Boolean
        ' checking whether entered inputs are valid
        check_input = False
        If _dxf_file_name.Text = "" Then
            MsgBox("Input File name is not specified.", MsgBoxStyle.Critical, ProductDesc)
            Exit Function
        End If
        If _mac_file_name.Text = "" Then
            MsgBox("Output File name is not specified.", MsgBoxStyle.Critical, ProductDesc)
            Exit Function
        End If
        check_input = True
    End Function

    Private Sub _Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Apply.Click
        General.initialize()
        ' Both the license and the input check must pass before any file is read.
        If start_license() = False Then Exit Sub
        If check_input() = False Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        ' The macro is written only after a successful read, so a failed read produces no output
        ' file and no success message.
        If read_dxf.Read(_dxf_file_name.Text) = True Then
            write_mac.write(_mac_file_name.Text)
            MessageBox.Show("Transfer Successful")
        End If
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As String
        Dim y As Double

        x = "10" & Chr(13) & Chr(10)
        y = Convert.ToDouble(x)
        MsgBox(y)
    End Sub

    Private Sub _mac_file_name_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _mac_file_name.MouseUp
        ' This fills only an empty box, and it lowercases the whole path. For example,
        ' "C:\Data\Plan.DXF" becomes "c:\data\plan.mac".
        If _mac_file_name.Text = "" Then
            _mac_file_name.Text = Replace(LCase(_dxf_file_name.Text), ".dxf", ".mac")
        End If
    End Sub

    Private Sub cmbUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUnits.SelectedIndexChanged
        If cmbUnits.SelectedIndex = 0 Then
            General.UnitsFactor = 25.4
        Else
            General.UnitsFactor = 1.0
        End If
    End Sub

    Private Sub txtScale_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScale.TextChanged
        Dim num As Double

        Try
            ' This runs on every keystroke. An empty or partial entry that fails to parse shows
            ' the message and leaves ScaleFactor at its last value.
            num = Convert.ToDouble(txtScale.Text)
            General.ScaleFactor = num
        Catch
            MessageBox.Show("Please enter scaling value (eg- 1000)")
        End Try

    End Sub

End Class
