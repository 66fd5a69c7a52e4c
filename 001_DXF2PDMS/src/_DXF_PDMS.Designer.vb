<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class _DXF_PDMS
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _dxf_file_name As System.Windows.Forms.TextBox
    Friend WithEvents _mac_file_name As System.Windows.Forms.TextBox
    Friend WithEvents dxf_file As System.Windows.Forms.Button
    Friend WithEvents mac_file As System.Windows.Forms.Button
    Friend WithEvents _Apply As System.Windows.Forms.Button
    Friend WithEvents _Close As System.Windows.Forms.Button
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents gbrTrans As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnEquip As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnStruc As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblScal As System.Windows.Forms.Label
    Friend WithEvents txtScale As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(_DXF_PDMS))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me._dxf_file_name = New System.Windows.Forms.TextBox
        Me._mac_file_name = New System.Windows.Forms.TextBox
        Me.dxf_file = New System.Windows.Forms.Button
        Me.mac_file = New System.Windows.Forms.Button
        Me._Apply = New System.Windows.Forms.Button
        Me._Close = New System.Windows.Forms.Button
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.gbrTrans = New System.Windows.Forms.GroupBox
        Me.rbtnStruc = New System.Windows.Forms.RadioButton
        Me.rbtnEquip = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbUnits = New System.Windows.Forms.ComboBox
        Me.lblScal = New System.Windows.Forms.Label
        Me.txtScale = New System.Windows.Forms.TextBox
        Me.gbrTrans.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Input file"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 144)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Output file"
        '
        '_dxf_file_name
        '
        Me._dxf_file_name.Location = New System.Drawing.Point(96, 104)
        Me._dxf_file_name.Name = "_dxf_file_name"
        Me._dxf_file_name.Size = New System.Drawing.Size(200, 20)
        Me._dxf_file_name.TabIndex = 2
        '
        '_mac_file_name
        '
        Me._mac_file_name.Location = New System.Drawing.Point(96, 144)
        Me._mac_file_name.Name = "_mac_file_name"
        Me._mac_file_name.Size = New System.Drawing.Size(200, 20)
        Me._mac_file_name.TabIndex = 3
        '
        'dxf_file
        '
        Me.dxf_file.Location = New System.Drawing.Point(304, 104)
        Me.dxf_file.Name = "dxf_file"
        Me.dxf_file.Size = New System.Drawing.Size(32, 24)
        Me.dxf_file.TabIndex = 4
        Me.dxf_file.Text = "..."
        '
        'mac_file
        '
        Me.mac_file.Location = New System.Drawing.Point(304, 144)
        Me.mac_file.Name = "mac_file"
        Me.mac_file.Size = New System.Drawing.Size(32, 24)
        Me.mac_file.TabIndex = 5
        Me.mac_file.Text = "..."
        '
        '_Apply
        '
        Me._Apply.Location = New System.Drawing.Point(8, 176)
        Me._Apply.Name = "_Apply"
        Me._Apply.Size = New System.Drawing.Size(96, 24)
        Me._Apply.TabIndex = 6
        Me._Apply.Text = "Apply"
        '
        '_Close
        '
        Me._Close.Location = New System.Drawing.Point(240, 176)
        Me._Close.Name = "_Close"
        Me._Close.Size = New System.Drawing.Size(96, 24)
        Me._Close.TabIndex = 7
        Me._Close.Text = "Close"
        '
        'gbrTrans
        '
        Me.gbrTrans.Controls.Add(Me.rbtnStruc)
        Me.gbrTrans.Controls.Add(Me.rbtnEquip)
        Me.gbrTrans.Location = New System.Drawing.Point(8, 48)
        Me.gbrTrans.Name = "gbrTrans"
        Me.gbrTrans.Size = New System.Drawing.Size(328, 48)
        Me.gbrTrans.TabIndex = 8
        Me.gbrTrans.TabStop = False
        Me.gbrTrans.Text = "Transfer as   "
        '
        'rbtnStruc
        '
        Me.rbtnStruc.Location = New System.Drawing.Point(200, 16)
        Me.rbtnStruc.Name = "rbtnStruc"
        Me.rbtnStruc.Size = New System.Drawing.Size(104, 24)
        Me.rbtnStruc.TabIndex = 1
        Me.rbtnStruc.Text = "Structure"
        '
        'rbtnEquip
        '
        Me.rbtnEquip.Location = New System.Drawing.Point(72, 16)
        Me.rbtnEquip.Name = "rbtnEquip"
        Me.rbtnEquip.Size = New System.Drawing.Size(104, 24)
        Me.rbtnEquip.TabIndex = 0
        Me.rbtnEquip.Text = "Equipment"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(24, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 24)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Units"
        '
        'cmbUnits
        '
        Me.cmbUnits.Items.AddRange(New Object() {"IN", "MM"})
        Me.cmbUnits.Location = New System.Drawing.Point(96, 16)
        Me.cmbUnits.MaxLength = 3
        Me.cmbUnits.Name = "cmbUnits"
        Me.cmbUnits.Size = New System.Drawing.Size(56, 21)
        Me.cmbUnits.TabIndex = 10
        '
        'lblScal
        '
        Me.lblScal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScal.Location = New System.Drawing.Point(168, 16)
        Me.lblScal.Name = "lblScal"
        Me.lblScal.Size = New System.Drawing.Size(48, 24)
        Me.lblScal.TabIndex = 11
        Me.lblScal.Text = "Scale :"
        '
        'txtScale
        '
        Me.txtScale.Location = New System.Drawing.Point(232, 16)
        Me.txtScale.Name = "txtScale"
        Me.txtScale.Size = New System.Drawing.Size(72, 20)
        Me.txtScale.TabIndex = 12
        Me.txtScale.Text = "1"
        '
        '_DXF_PDMS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(342, 204)
        Me.Controls.Add(Me.txtScale)
        Me.Controls.Add(Me.lblScal)
        Me.Controls.Add(Me.cmbUnits)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.gbrTrans)
        Me.Controls.Add(Me._Close)
        Me.Controls.Add(Me._Apply)
        Me.Controls.Add(Me.mac_file)
        Me.Controls.Add(Me.dxf_file)
        Me.Controls.Add(Me._mac_file_name)
        Me.Controls.Add(Me._dxf_file_name)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "_DXF_PDMS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "3D DXF to PDMS/E3D"
        Me.gbrTrans.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
