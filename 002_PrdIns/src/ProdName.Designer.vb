<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProdName
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PrdName = New System.Windows.Forms.Label
        Me.ReadMeFirst = New System.Windows.Forms.Button
        Me.ISSTLM = New System.Windows.Forms.Button
        Me.IClient = New System.Windows.Forms.Button
        Me.FExit = New System.Windows.Forms.Button
        Me.PrVersion = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'PrdName
        '
        Me.PrdName.BackColor = System.Drawing.Color.Black
        Me.PrdName.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrdName.ForeColor = System.Drawing.Color.White
        Me.PrdName.Location = New System.Drawing.Point(26, 20)
        Me.PrdName.Name = "PrdName"
        Me.PrdName.Size = New System.Drawing.Size(906, 63)
        Me.PrdName.TabIndex = 0
        Me.PrdName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ReadMeFirst
        '
        Me.ReadMeFirst.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadMeFirst.Location = New System.Drawing.Point(615, 320)
        Me.ReadMeFirst.Name = "ReadMeFirst"
        Me.ReadMeFirst.Size = New System.Drawing.Size(327, 42)
        Me.ReadMeFirst.TabIndex = 1
        Me.ReadMeFirst.TabStop = False
        Me.ReadMeFirst.Text = "0. Instructions - READ FIRST"
        Me.ReadMeFirst.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ReadMeFirst.UseVisualStyleBackColor = True
        '
        'ISSTLM
        '
        Me.ISSTLM.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ISSTLM.Location = New System.Drawing.Point(615, 383)
        Me.ISSTLM.Name = "ISSTLM"
        Me.ISSTLM.Size = New System.Drawing.Size(327, 42)
        Me.ISSTLM.TabIndex = 2
        Me.ISSTLM.TabStop = False
        Me.ISSTLM.Text = "1. Install DALTATO License Manager"
        Me.ISSTLM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ISSTLM.UseVisualStyleBackColor = True
        '
        'IClient
        '
        Me.IClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IClient.Location = New System.Drawing.Point(615, 446)
        Me.IClient.Name = "IClient"
        Me.IClient.Size = New System.Drawing.Size(327, 42)
        Me.IClient.TabIndex = 3
        Me.IClient.TabStop = False
        Me.IClient.Text = "2. Install "
        Me.IClient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.IClient.UseVisualStyleBackColor = True
        '
        'FExit
        '
        Me.FExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FExit.Location = New System.Drawing.Point(825, 509)
        Me.FExit.Name = "FExit"
        Me.FExit.Size = New System.Drawing.Size(117, 42)
        Me.FExit.TabIndex = 4
        Me.FExit.TabStop = False
        Me.FExit.Text = "Exit"
        Me.FExit.UseVisualStyleBackColor = True
        '
        'PrVersion
        '
        Me.PrVersion.BackColor = System.Drawing.Color.Black
        Me.PrVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrVersion.ForeColor = System.Drawing.Color.White
        Me.PrVersion.Location = New System.Drawing.Point(137, 98)
        Me.PrVersion.Name = "PrVersion"
        Me.PrVersion.Size = New System.Drawing.Size(685, 63)
        Me.PrVersion.TabIndex = 0
        Me.PrVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProdName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.PrdIns.My.Resources.Resources.BackGround
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(959, 728)
        Me.Controls.Add(Me.FExit)
        Me.Controls.Add(Me.IClient)
        Me.Controls.Add(Me.ISSTLM)
        Me.Controls.Add(Me.ReadMeFirst)
        Me.Controls.Add(Me.PrVersion)
        Me.Controls.Add(Me.PrdName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ProdName"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PrdName As System.Windows.Forms.Label
    Friend WithEvents ReadMeFirst As System.Windows.Forms.Button
    Friend WithEvents ISSTLM As System.Windows.Forms.Button
    Friend WithEvents IClient As System.Windows.Forms.Button
    Friend WithEvents FExit As System.Windows.Forms.Button
    Friend WithEvents PrVersion As System.Windows.Forms.Label

End Class
