<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cont1 = New System.Windows.Forms.SplitContainer()
        Me.Cont2 = New System.Windows.Forms.SplitContainer()
        Me.cbComplex = New System.Windows.Forms.CheckBox()
        Me.CBDipole = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtEdit = New System.Windows.Forms.TextBox()
        Me.tvData = New System.Windows.Forms.TreeView()
        Me.cbNorm = New System.Windows.Forms.CheckBox()
        Me.BtnWrite = New System.Windows.Forms.Button()
        Me.GBTime = New System.Windows.Forms.GroupBox()
        Me.ChangeAngleTime = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChangeSpan = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.WinEndSet = New System.Windows.Forms.Button()
        Me.CheckWindowed = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.WinSTLabel = New System.Windows.Forms.Label()
        Me.WinSTSet = New System.Windows.Forms.Button()
        Me.pnlProgress = New System.Windows.Forms.Panel()
        Me.PBprogress = New System.Windows.Forms.ProgressBar()
        Me.Tabplots = New System.Windows.Forms.TabControl()
        Me.Time = New System.Windows.Forms.TabPage()
        Me.Frequency = New System.Windows.Forms.TabPage()
        Me.Mode = New System.Windows.Forms.TabPage()
        Me.Polar = New System.Windows.Forms.TabPage()
        Me.Source = New System.Windows.Forms.TabPage()
        Me.tbScale = New System.Windows.Forms.TrackBar()
        Me.pnlFreq = New System.Windows.Forms.Panel()
        Me.lblMeasure_ = New System.Windows.Forms.Label()
        Me.TrackFreq = New System.Windows.Forms.TrackBar()
        Me.pnlTime = New System.Windows.Forms.Panel()
        Me.Cont1.Panel1.SuspendLayout()
        Me.Cont1.SuspendLayout()
        Me.Cont2.Panel1.SuspendLayout()
        Me.Cont2.Panel2.SuspendLayout()
        Me.Cont2.SuspendLayout()
        Me.GBTime.SuspendLayout()
        CType(Me.ChangeAngleTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChangeSpan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlProgress.SuspendLayout()
        Me.Tabplots.SuspendLayout()
        Me.Source.SuspendLayout()
        CType(Me.tbScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFreq.SuspendLayout()
        CType(Me.TrackFreq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cont1
        '
        Me.Cont1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Cont1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cont1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.Cont1.Location = New System.Drawing.Point(0, 0)
        Me.Cont1.Name = "Cont1"
        Me.Cont1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Cont1.Panel1
        '
        Me.Cont1.Panel1.Controls.Add(Me.Cont2)
        Me.Cont1.Panel2Collapsed = True
        Me.Cont1.Panel2MinSize = 20
        Me.Cont1.Size = New System.Drawing.Size(1076, 613)
        Me.Cont1.SplitterDistance = 455
        Me.Cont1.TabIndex = 0
        '
        'Cont2
        '
        Me.Cont2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Cont2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cont2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.Cont2.Location = New System.Drawing.Point(0, 0)
        Me.Cont2.Name = "Cont2"
        '
        'Cont2.Panel1
        '
        Me.Cont2.Panel1.Controls.Add(Me.cbComplex)
        Me.Cont2.Panel1.Controls.Add(Me.CBDipole)
        Me.Cont2.Panel1.Controls.Add(Me.Button1)
        Me.Cont2.Panel1.Controls.Add(Me.txtEdit)
        Me.Cont2.Panel1.Controls.Add(Me.tvData)
        Me.Cont2.Panel1.Controls.Add(Me.cbNorm)
        Me.Cont2.Panel1.Controls.Add(Me.BtnWrite)
        Me.Cont2.Panel1.Controls.Add(Me.GBTime)
        '
        'Cont2.Panel2
        '
        Me.Cont2.Panel2.Controls.Add(Me.pnlProgress)
        Me.Cont2.Panel2.Controls.Add(Me.Tabplots)
        Me.Cont2.Panel2.Padding = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.Cont2.Panel2MinSize = 100
        Me.Cont2.Size = New System.Drawing.Size(1076, 613)
        Me.Cont2.SplitterDistance = 172
        Me.Cont2.TabIndex = 0
        '
        'cbComplex
        '
        Me.cbComplex.AutoSize = True
        Me.cbComplex.Location = New System.Drawing.Point(10, 428)
        Me.cbComplex.Name = "cbComplex"
        Me.cbComplex.Size = New System.Drawing.Size(95, 17)
        Me.cbComplex.TabIndex = 22
        Me.cbComplex.Text = "Complex Calcs"
        Me.cbComplex.UseVisualStyleBackColor = True
        '
        'CBDipole
        '
        Me.CBDipole.AutoSize = True
        Me.CBDipole.Location = New System.Drawing.Point(10, 405)
        Me.CBDipole.Name = "CBDipole"
        Me.CBDipole.Size = New System.Drawing.Size(56, 17)
        Me.CBDipole.TabIndex = 21
        Me.CBDipole.Text = "Dipole"
        Me.CBDipole.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(16, 523)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(130, 29)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Update"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtEdit
        '
        Me.txtEdit.BackColor = System.Drawing.Color.LightGray
        Me.txtEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEdit.ForeColor = System.Drawing.Color.Red
        Me.txtEdit.Location = New System.Drawing.Point(16, 196)
        Me.txtEdit.Name = "txtEdit"
        Me.txtEdit.Size = New System.Drawing.Size(45, 20)
        Me.txtEdit.TabIndex = 0
        '
        'tvData
        '
        Me.tvData.Location = New System.Drawing.Point(8, 10)
        Me.tvData.Name = "tvData"
        Me.tvData.Size = New System.Drawing.Size(157, 216)
        Me.tvData.TabIndex = 0
        '
        'cbNorm
        '
        Me.cbNorm.AutoSize = True
        Me.cbNorm.Location = New System.Drawing.Point(10, 382)
        Me.cbNorm.Name = "cbNorm"
        Me.cbNorm.Size = New System.Drawing.Size(72, 17)
        Me.cbNorm.TabIndex = 20
        Me.cbNorm.Text = "Normalize"
        Me.cbNorm.UseVisualStyleBackColor = True
        '
        'BtnWrite
        '
        Me.BtnWrite.Location = New System.Drawing.Point(16, 567)
        Me.BtnWrite.Name = "BtnWrite"
        Me.BtnWrite.Size = New System.Drawing.Size(129, 32)
        Me.BtnWrite.TabIndex = 18
        Me.BtnWrite.Text = "Write data"
        Me.BtnWrite.UseVisualStyleBackColor = True
        '
        'GBTime
        '
        Me.GBTime.Controls.Add(Me.ChangeAngleTime)
        Me.GBTime.Controls.Add(Me.Label1)
        Me.GBTime.Controls.Add(Me.ChangeSpan)
        Me.GBTime.Controls.Add(Me.Label2)
        Me.GBTime.Controls.Add(Me.WinEndSet)
        Me.GBTime.Controls.Add(Me.CheckWindowed)
        Me.GBTime.Controls.Add(Me.Label3)
        Me.GBTime.Controls.Add(Me.WinSTLabel)
        Me.GBTime.Controls.Add(Me.WinSTSet)
        Me.GBTime.Location = New System.Drawing.Point(8, 232)
        Me.GBTime.Name = "GBTime"
        Me.GBTime.Size = New System.Drawing.Size(150, 144)
        Me.GBTime.TabIndex = 14
        Me.GBTime.TabStop = False
        Me.GBTime.Text = "Time Parameters "
        '
        'ChangeAngleTime
        '
        Me.ChangeAngleTime.Location = New System.Drawing.Point(82, 19)
        Me.ChangeAngleTime.Maximum = New Decimal(New Integer() {13, 0, 0, 0})
        Me.ChangeAngleTime.Name = "ChangeAngleTime"
        Me.ChangeAngleTime.Size = New System.Drawing.Size(56, 20)
        Me.ChangeAngleTime.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Angle"
        '
        'ChangeSpan
        '
        Me.ChangeSpan.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ChangeSpan.Location = New System.Drawing.Point(82, 45)
        Me.ChangeSpan.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.ChangeSpan.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ChangeSpan.Name = "ChangeSpan"
        Me.ChangeSpan.Size = New System.Drawing.Size(56, 20)
        Me.ChangeSpan.TabIndex = 2
        Me.ChangeSpan.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Time Span"
        '
        'WinEndSet
        '
        Me.WinEndSet.Location = New System.Drawing.Point(90, 96)
        Me.WinEndSet.Name = "WinEndSet"
        Me.WinEndSet.Size = New System.Drawing.Size(50, 19)
        Me.WinEndSet.TabIndex = 9
        Me.WinEndSet.Text = "Set"
        Me.WinEndSet.UseVisualStyleBackColor = True
        '
        'CheckWindowed
        '
        Me.CheckWindowed.AutoSize = True
        Me.CheckWindowed.Location = New System.Drawing.Point(39, 121)
        Me.CheckWindowed.Name = "CheckWindowed"
        Me.CheckWindowed.Size = New System.Drawing.Size(77, 17)
        Me.CheckWindowed.TabIndex = 4
        Me.CheckWindowed.Text = "Windowed"
        Me.CheckWindowed.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(17, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Window end"
        '
        'WinSTLabel
        '
        Me.WinSTLabel.AutoSize = True
        Me.WinSTLabel.ForeColor = System.Drawing.Color.Green
        Me.WinSTLabel.Location = New System.Drawing.Point(17, 77)
        Me.WinSTLabel.Name = "WinSTLabel"
        Me.WinSTLabel.Size = New System.Drawing.Size(69, 13)
        Me.WinSTLabel.TabIndex = 6
        Me.WinSTLabel.Text = "Window start"
        '
        'WinSTSet
        '
        Me.WinSTSet.Location = New System.Drawing.Point(90, 74)
        Me.WinSTSet.Name = "WinSTSet"
        Me.WinSTSet.Size = New System.Drawing.Size(50, 19)
        Me.WinSTSet.TabIndex = 7
        Me.WinSTSet.Text = "Set"
        Me.WinSTSet.UseVisualStyleBackColor = True
        '
        'pnlProgress
        '
        Me.pnlProgress.AutoSize = True
        Me.pnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProgress.Controls.Add(Me.PBprogress)
        Me.pnlProgress.Location = New System.Drawing.Point(315, 1)
        Me.pnlProgress.Name = "pnlProgress"
        Me.pnlProgress.Size = New System.Drawing.Size(547, 24)
        Me.pnlProgress.TabIndex = 0
        Me.pnlProgress.Visible = False
        '
        'PBprogress
        '
        Me.PBprogress.Location = New System.Drawing.Point(3, 3)
        Me.PBprogress.Name = "PBprogress"
        Me.PBprogress.Size = New System.Drawing.Size(539, 16)
        Me.PBprogress.TabIndex = 0
        '
        'Tabplots
        '
        Me.Tabplots.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Tabplots.Controls.Add(Me.Time)
        Me.Tabplots.Controls.Add(Me.Frequency)
        Me.Tabplots.Controls.Add(Me.Mode)
        Me.Tabplots.Controls.Add(Me.Polar)
        Me.Tabplots.Controls.Add(Me.Source)
        Me.Tabplots.Location = New System.Drawing.Point(6, 5)
        Me.Tabplots.Name = "Tabplots"
        Me.Tabplots.SelectedIndex = 0
        Me.Tabplots.Size = New System.Drawing.Size(887, 603)
        Me.Tabplots.TabIndex = 1
        '
        'Time
        '
        Me.Time.AccessibleName = "Time"
        Me.Time.Location = New System.Drawing.Point(4, 22)
        Me.Time.Name = "Time"
        Me.Time.Padding = New System.Windows.Forms.Padding(3)
        Me.Time.Size = New System.Drawing.Size(879, 577)
        Me.Time.TabIndex = 0
        Me.Time.Text = "Time Domain"
        Me.Time.UseVisualStyleBackColor = True
        '
        'Frequency
        '
        Me.Frequency.Location = New System.Drawing.Point(4, 22)
        Me.Frequency.Name = "Frequency"
        Me.Frequency.Size = New System.Drawing.Size(879, 577)
        Me.Frequency.TabIndex = 1
        Me.Frequency.Text = "Frequency"
        Me.Frequency.UseVisualStyleBackColor = True
        '
        'Mode
        '
        Me.Mode.Location = New System.Drawing.Point(4, 22)
        Me.Mode.Name = "Mode"
        Me.Mode.Size = New System.Drawing.Size(879, 577)
        Me.Mode.TabIndex = 2
        Me.Mode.Text = "Modal"
        Me.Mode.UseVisualStyleBackColor = True
        '
        'Polar
        '
        Me.Polar.Location = New System.Drawing.Point(4, 22)
        Me.Polar.Name = "Polar"
        Me.Polar.Size = New System.Drawing.Size(879, 577)
        Me.Polar.TabIndex = 3
        Me.Polar.Text = "Polar"
        Me.Polar.UseVisualStyleBackColor = True
        '
        'Source
        '
        Me.Source.Controls.Add(Me.tbScale)
        Me.Source.Controls.Add(Me.pnlFreq)
        Me.Source.Controls.Add(Me.pnlTime)
        Me.Source.Location = New System.Drawing.Point(4, 22)
        Me.Source.Name = "Source"
        Me.Source.Size = New System.Drawing.Size(879, 577)
        Me.Source.TabIndex = 4
        Me.Source.Text = "Source"
        Me.Source.UseVisualStyleBackColor = True
        '
        'tbScale
        '
        Me.tbScale.Dock = System.Windows.Forms.DockStyle.Left
        Me.tbScale.LargeChange = 1
        Me.tbScale.Location = New System.Drawing.Point(4, 0)
        Me.tbScale.Maximum = 30
        Me.tbScale.Name = "tbScale"
        Me.tbScale.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbScale.Size = New System.Drawing.Size(45, 504)
        Me.tbScale.TabIndex = 6
        '
        'pnlFreq
        '
        Me.pnlFreq.AutoSize = True
        Me.pnlFreq.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlFreq.Controls.Add(Me.lblMeasure_)
        Me.pnlFreq.Controls.Add(Me.TrackFreq)
        Me.pnlFreq.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFreq.Location = New System.Drawing.Point(4, 504)
        Me.pnlFreq.Name = "pnlFreq"
        Me.pnlFreq.Size = New System.Drawing.Size(875, 73)
        Me.pnlFreq.TabIndex = 5
        '
        'lblMeasure_
        '
        Me.lblMeasure_.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMeasure_.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblMeasure_.Location = New System.Drawing.Point(0, 0)
        Me.lblMeasure_.Name = "lblMeasure_"
        Me.lblMeasure_.Size = New System.Drawing.Size(871, 24)
        Me.lblMeasure_.TabIndex = 3
        Me.lblMeasure_.Text = "20 Hz."
        Me.lblMeasure_.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TrackFreq
        '
        Me.TrackFreq.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TrackFreq.Location = New System.Drawing.Point(0, 24)
        Me.TrackFreq.Maximum = 199
        Me.TrackFreq.Name = "TrackFreq"
        Me.TrackFreq.Size = New System.Drawing.Size(871, 45)
        Me.TrackFreq.TabIndex = 2
        Me.TrackFreq.TickFrequency = 100
        Me.TrackFreq.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        '
        'pnlTime
        '
        Me.pnlTime.AutoSize = True
        Me.pnlTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlTime.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTime.Location = New System.Drawing.Point(0, 0)
        Me.pnlTime.Name = "pnlTime"
        Me.pnlTime.Size = New System.Drawing.Size(4, 577)
        Me.pnlTime.TabIndex = 4
        '
        'clsMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1076, 613)
        Me.Controls.Add(Me.Cont1)
        Me.IsMdiContainer = True
        Me.Name = "clsMain"
        Me.Text = "Measurement Display"
        Me.Cont1.Panel1.ResumeLayout(False)
        Me.Cont1.ResumeLayout(False)
        Me.Cont2.Panel1.ResumeLayout(False)
        Me.Cont2.Panel1.PerformLayout()
        Me.Cont2.Panel2.ResumeLayout(False)
        Me.Cont2.Panel2.PerformLayout()
        Me.Cont2.ResumeLayout(False)
        Me.GBTime.ResumeLayout(False)
        Me.GBTime.PerformLayout()
        CType(Me.ChangeAngleTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChangeSpan, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlProgress.ResumeLayout(False)
        Me.Tabplots.ResumeLayout(False)
        Me.Source.ResumeLayout(False)
        Me.Source.PerformLayout()
        CType(Me.tbScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFreq.ResumeLayout(False)
        Me.pnlFreq.PerformLayout()
        CType(Me.TrackFreq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cont1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Cont2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Tabplots As System.Windows.Forms.TabControl
    Friend WithEvents Time As System.Windows.Forms.TabPage
    Friend WithEvents ChangeAngleTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ChangeSpan As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents WinEndSet As System.Windows.Forms.Button
    Friend WithEvents CheckWindowed As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents WinSTLabel As System.Windows.Forms.Label
    Friend WithEvents WinSTSet As System.Windows.Forms.Button
    Private WithEvents GBTime As System.Windows.Forms.GroupBox
    Friend WithEvents Frequency As System.Windows.Forms.TabPage
    Friend WithEvents Mode As System.Windows.Forms.TabPage
    Friend WithEvents Polar As System.Windows.Forms.TabPage
    Friend WithEvents Source As System.Windows.Forms.TabPage
    Friend WithEvents pnlTime As System.Windows.Forms.Panel
    Friend WithEvents pnlFreq As System.Windows.Forms.Panel
    Friend WithEvents lblMeasure_ As System.Windows.Forms.Label
    Friend WithEvents TrackFreq As System.Windows.Forms.TrackBar
    Friend WithEvents BtnWrite As System.Windows.Forms.Button
    Friend WithEvents pnlProgress As System.Windows.Forms.Panel
    Friend WithEvents PBprogress As System.Windows.Forms.ProgressBar
    Friend WithEvents cbNorm As System.Windows.Forms.CheckBox
    Friend WithEvents tvData As System.Windows.Forms.TreeView
    Friend WithEvents txtEdit As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CBDipole As System.Windows.Forms.CheckBox
    Friend WithEvents cbComplex As System.Windows.Forms.CheckBox
    Friend WithEvents tbScale As System.Windows.Forms.TrackBar

End Class
