<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmZonalTopography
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
    Friend WithEvents frameMethod As System.Windows.Forms.GroupBox
    Friend WithEvents obBatch As System.Windows.Forms.RadioButton
    Friend WithEvents frameType As System.Windows.Forms.GroupBox
    Friend WithEvents obElevation As System.Windows.Forms.RadioButton
    Friend WithEvents obSlope As System.Windows.Forms.RadioButton
    Friend WithEvents obAspect As System.Windows.Forms.RadioButton
    Friend WithEvents frameAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents lbZones As System.Windows.Forms.ListBox
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents cbRun As System.Windows.Forms.Button
    Friend WithEvents obPercent As System.Windows.Forms.CheckBox
    Friend WithEvents obDegree As System.Windows.Forms.CheckBox
    Friend WithEvents lblZones As System.Windows.Forms.Label
    Friend WithEvents lblPolyID As System.Windows.Forms.Label
    Friend WithEvents lbPolyID As System.Windows.Forms.ListBox
    Friend WithEvents lblDem As System.Windows.Forms.Label
    Friend WithEvents lbDem As System.Windows.Forms.ListBox
    Friend WithEvents obVerbose As System.Windows.Forms.CheckBox
    Friend WithEvents errReport As ErrorReporting.report
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents obIndividual As System.Windows.Forms.RadioButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmZonalTopography))
        Me.frameMethod = New System.Windows.Forms.GroupBox
        Me.obBatch = New System.Windows.Forms.RadioButton
        Me.obIndividual = New System.Windows.Forms.RadioButton
        Me.frameType = New System.Windows.Forms.GroupBox
        Me.obDegree = New System.Windows.Forms.CheckBox
        Me.obPercent = New System.Windows.Forms.CheckBox
        Me.obAspect = New System.Windows.Forms.RadioButton
        Me.obSlope = New System.Windows.Forms.RadioButton
        Me.obElevation = New System.Windows.Forms.RadioButton
        Me.frameAttributes = New System.Windows.Forms.GroupBox
        Me.lblDem = New System.Windows.Forms.Label
        Me.lbDem = New System.Windows.Forms.ListBox
        Me.lblPolyID = New System.Windows.Forms.Label
        Me.lbPolyID = New System.Windows.Forms.ListBox
        Me.lblZones = New System.Windows.Forms.Label
        Me.lbZones = New System.Windows.Forms.ListBox
        Me.cbCancel = New System.Windows.Forms.Button
        Me.cbRun = New System.Windows.Forms.Button
        Me.obVerbose = New System.Windows.Forms.CheckBox
        Me.errReport = New ErrorReporting.report(Me.components)
        Me.lblMessage = New System.Windows.Forms.Label
        Me.frameMethod.SuspendLayout()
        Me.frameType.SuspendLayout()
        Me.frameAttributes.SuspendLayout()
        Me.SuspendLayout()
        '
        'frameMethod
        '
        Me.frameMethod.Controls.Add(Me.obBatch)
        Me.frameMethod.Controls.Add(Me.obIndividual)
        Me.frameMethod.Location = New System.Drawing.Point(8, 8)
        Me.frameMethod.Name = "frameMethod"
        Me.frameMethod.Size = New System.Drawing.Size(496, 48)
        Me.frameMethod.TabIndex = 0
        Me.frameMethod.TabStop = False
        Me.frameMethod.Text = "Calculation Method"
        '
        'obBatch
        '
        Me.obBatch.Location = New System.Drawing.Point(368, 16)
        Me.obBatch.Name = "obBatch"
        Me.obBatch.Size = New System.Drawing.Size(112, 24)
        Me.obBatch.TabIndex = 1
        Me.obBatch.Text = "Batch Calculation"
        '
        'obIndividual
        '
        Me.obIndividual.Location = New System.Drawing.Point(24, 16)
        Me.obIndividual.Name = "obIndividual"
        Me.obIndividual.Size = New System.Drawing.Size(144, 24)
        Me.obIndividual.TabIndex = 0
        Me.obIndividual.Text = "Individual Calculation"
        '
        'frameType
        '
        Me.frameType.Controls.Add(Me.obDegree)
        Me.frameType.Controls.Add(Me.obPercent)
        Me.frameType.Controls.Add(Me.obAspect)
        Me.frameType.Controls.Add(Me.obSlope)
        Me.frameType.Controls.Add(Me.obElevation)
        Me.frameType.Enabled = False
        Me.frameType.Location = New System.Drawing.Point(8, 64)
        Me.frameType.Name = "frameType"
        Me.frameType.Size = New System.Drawing.Size(496, 48)
        Me.frameType.TabIndex = 1
        Me.frameType.TabStop = False
        Me.frameType.Text = "Analysis Type"
        '
        'obDegree
        '
        Me.obDegree.Enabled = False
        Me.obDegree.Location = New System.Drawing.Point(312, 16)
        Me.obDegree.Name = "obDegree"
        Me.obDegree.Size = New System.Drawing.Size(64, 24)
        Me.obDegree.TabIndex = 4
        Me.obDegree.Text = "Degree"
        '
        'obPercent
        '
        Me.obPercent.Checked = True
        Me.obPercent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.obPercent.Enabled = False
        Me.obPercent.Location = New System.Drawing.Point(272, 16)
        Me.obPercent.Name = "obPercent"
        Me.obPercent.Size = New System.Drawing.Size(32, 24)
        Me.obPercent.TabIndex = 3
        Me.obPercent.Text = "%"
        '
        'obAspect
        '
        Me.obAspect.Enabled = False
        Me.obAspect.Location = New System.Drawing.Point(416, 16)
        Me.obAspect.Name = "obAspect"
        Me.obAspect.Size = New System.Drawing.Size(64, 24)
        Me.obAspect.TabIndex = 2
        Me.obAspect.Text = "Aspect"
        '
        'obSlope
        '
        Me.obSlope.Enabled = False
        Me.obSlope.Location = New System.Drawing.Point(220, 16)
        Me.obSlope.Name = "obSlope"
        Me.obSlope.Size = New System.Drawing.Size(56, 24)
        Me.obSlope.TabIndex = 1
        Me.obSlope.Text = "Slope"
        '
        'obElevation
        '
        Me.obElevation.Enabled = False
        Me.obElevation.Location = New System.Drawing.Point(24, 16)
        Me.obElevation.Name = "obElevation"
        Me.obElevation.TabIndex = 0
        Me.obElevation.Text = "Elevation"
        '
        'frameAttributes
        '
        Me.frameAttributes.Controls.Add(Me.lblDem)
        Me.frameAttributes.Controls.Add(Me.lbDem)
        Me.frameAttributes.Controls.Add(Me.lblPolyID)
        Me.frameAttributes.Controls.Add(Me.lbPolyID)
        Me.frameAttributes.Controls.Add(Me.lblZones)
        Me.frameAttributes.Controls.Add(Me.lbZones)
        Me.frameAttributes.Enabled = False
        Me.frameAttributes.Location = New System.Drawing.Point(8, 120)
        Me.frameAttributes.Name = "frameAttributes"
        Me.frameAttributes.Size = New System.Drawing.Size(496, 208)
        Me.frameAttributes.TabIndex = 2
        Me.frameAttributes.TabStop = False
        Me.frameAttributes.Text = "Themes"
        '
        'lblDem
        '
        Me.lblDem.Enabled = False
        Me.lblDem.Location = New System.Drawing.Point(336, 16)
        Me.lblDem.Name = "lblDem"
        Me.lblDem.Size = New System.Drawing.Size(120, 16)
        Me.lblDem.TabIndex = 5
        Me.lblDem.Text = "Z-Value Grid Theme"
        '
        'lbDem
        '
        Me.lbDem.Enabled = False
        Me.lbDem.Location = New System.Drawing.Point(336, 32)
        Me.lbDem.Name = "lbDem"
        Me.lbDem.Size = New System.Drawing.Size(152, 160)
        Me.lbDem.TabIndex = 4
        '
        'lblPolyID
        '
        Me.lblPolyID.Enabled = False
        Me.lblPolyID.Location = New System.Drawing.Point(172, 16)
        Me.lblPolyID.Name = "lblPolyID"
        Me.lblPolyID.Size = New System.Drawing.Size(96, 16)
        Me.lblPolyID.TabIndex = 3
        Me.lblPolyID.Text = "Polygon ID Field"
        '
        'lbPolyID
        '
        Me.lbPolyID.Enabled = False
        Me.lbPolyID.Location = New System.Drawing.Point(172, 32)
        Me.lbPolyID.Name = "lbPolyID"
        Me.lbPolyID.Size = New System.Drawing.Size(152, 160)
        Me.lbPolyID.TabIndex = 2
        '
        'lblZones
        '
        Me.lblZones.Enabled = False
        Me.lblZones.Location = New System.Drawing.Point(8, 16)
        Me.lblZones.Name = "lblZones"
        Me.lblZones.Size = New System.Drawing.Size(96, 16)
        Me.lblZones.TabIndex = 1
        Me.lblZones.Text = "Polygon Theme"
        '
        'lbZones
        '
        Me.lbZones.Enabled = False
        Me.lbZones.Location = New System.Drawing.Point(8, 32)
        Me.lbZones.Name = "lbZones"
        Me.lbZones.Size = New System.Drawing.Size(152, 160)
        Me.lbZones.TabIndex = 0
        '
        'cbCancel
        '
        Me.cbCancel.Location = New System.Drawing.Point(8, 336)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(104, 32)
        Me.cbCancel.TabIndex = 3
        Me.cbCancel.Text = "Cancel"
        '
        'cbRun
        '
        Me.cbRun.Enabled = False
        Me.cbRun.Location = New System.Drawing.Point(400, 336)
        Me.cbRun.Name = "cbRun"
        Me.cbRun.Size = New System.Drawing.Size(104, 32)
        Me.cbRun.TabIndex = 4
        Me.cbRun.Text = "Run"
        '
        'obVerbose
        '
        Me.obVerbose.Location = New System.Drawing.Point(312, 336)
        Me.obVerbose.Name = "obVerbose"
        Me.obVerbose.Size = New System.Drawing.Size(80, 24)
        Me.obVerbose.TabIndex = 5
        Me.obVerbose.Text = "Verbose"
        '
        'errReport
        '
        Me.errReport.CustomBody = "LMS Analyst has encountered an fatal error.  An error message has been generated " & _
            "for analysis. If you would like help resolving this problem please send an email" & _
            " to help@mail.example."
        Me.errReport.Enabled = True
        Me.errReport.Ex = CType(resources.GetObject("errReport.Ex"), System.Exception)
        Me.errReport.From = "LMSAnalystErrorReporting9.0"
        Me.errReport.NotifyLocal = True
        Me.errReport.SendReport = True
        Me.errReport.SendTo = "help@mail.example"
        Me.errReport.SMTPServer = "smtp.mail.example"
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(152, 336)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(144, 32)
        Me.lblMessage.TabIndex = 6
        '
        'frmZonalTopography
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(512, 373)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.obVerbose)
        Me.Controls.Add(Me.cbRun)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.frameAttributes)
        Me.Controls.Add(Me.frameType)
        Me.Controls.Add(Me.frameMethod)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmZonalTopography"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zonal Topography"
        Me.frameMethod.ResumeLayout(False)
        Me.frameType.ResumeLayout(False)
        Me.frameAttributes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
