Partial Public Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pictureRENLAREXLogo As System.Windows.Forms.PictureBox
    Friend WithEvents pictureUWLogo As System.Windows.Forms.PictureBox
    Friend WithEvents linkRENLAREX As System.Windows.Forms.LinkLabel
    Friend WithEvents labelVersion As System.Windows.Forms.Label
    Friend WithEvents labelWeb As System.Windows.Forms.Label
    Friend WithEvents tbAbout As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.pictureRENLAREXLogo = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.pictureUWLogo = New System.Windows.Forms.PictureBox
        Me.labelWeb = New System.Windows.Forms.Label
        Me.linkRENLAREX = New System.Windows.Forms.LinkLabel
        Me.labelVersion = New System.Windows.Forms.Label
        Me.tbAbout = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'pictureRENLAREXLogo
        '
        Me.pictureRENLAREXLogo.Image = CType(resources.GetObject("pictureRENLAREXLogo.Image"), System.Drawing.Image)
        Me.pictureRENLAREXLogo.Location = New System.Drawing.Point(8, 8)
        Me.pictureRENLAREXLogo.Name = "pictureRENLAREXLogo"
        Me.pictureRENLAREXLogo.Size = New System.Drawing.Size(111, 325)
        Me.pictureRENLAREXLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pictureRENLAREXLogo.TabIndex = 0
        Me.pictureRENLAREXLogo.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(296, 296)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(104, 32)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'pictureUWLogo
        '
        Me.pictureUWLogo.Image = CType(resources.GetObject("pictureUWLogo.Image"), System.Drawing.Image)
        Me.pictureUWLogo.Location = New System.Drawing.Point(120, 8)
        Me.pictureUWLogo.Name = "pictureUWLogo"
        Me.pictureUWLogo.Size = New System.Drawing.Size(280, 80)
        Me.pictureUWLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pictureUWLogo.TabIndex = 4
        Me.pictureUWLogo.TabStop = False
        '
        'labelWeb
        '
        Me.labelWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelWeb.Location = New System.Drawing.Point(128, 264)
        Me.labelWeb.Name = "labelWeb"
        Me.labelWeb.Size = New System.Drawing.Size(120, 16)
        Me.labelWeb.TabIndex = 5
        Me.labelWeb.Text = "Visit Our Website:"
        '
        'linkRENLAREX
        '
        Me.linkRENLAREX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkRENLAREX.Location = New System.Drawing.Point(248, 264)
        Me.linkRENLAREX.Name = "linkRENLAREX"
        Me.linkRENLAREX.Size = New System.Drawing.Size(152, 24)
        Me.linkRENLAREX.TabIndex = 6
        Me.linkRENLAREX.TabStop = True
        Me.linkRENLAREX.Text = "http://www.forestlab.example"
        '
        'labelVersion
        '
        Me.labelVersion.Location = New System.Drawing.Point(128, 296)
        Me.labelVersion.Name = "labelVersion"
        Me.labelVersion.Size = New System.Drawing.Size(160, 32)
        Me.labelVersion.TabIndex = 7
        Me.labelVersion.Text = "Version: 1.0.5000.0"
        Me.labelVersion.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbAbout
        '
        Me.tbAbout.AcceptsReturn = True
        Me.tbAbout.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbAbout.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbAbout.Location = New System.Drawing.Point(128, 96)
        Me.tbAbout.Multiline = True
        Me.tbAbout.Name = "tbAbout"
        Me.tbAbout.ReadOnly = True
        Me.tbAbout.Size = New System.Drawing.Size(272, 160)
        Me.tbAbout.TabIndex = 8
        Me.tbAbout.Text = "About LMS Analyst"
        '
        'frmAbout
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 339)
        Me.Controls.Add(Me.tbAbout)
        Me.Controls.Add(Me.labelVersion)
        Me.Controls.Add(Me.linkRENLAREX)
        Me.Controls.Add(Me.labelWeb)
        Me.Controls.Add(Me.pictureUWLogo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pictureRENLAREXLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "About LMS Analyst for ArcGIS"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
