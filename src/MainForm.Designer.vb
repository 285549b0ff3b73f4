Option Explicit On

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Picture1 = New System.Windows.Forms.PictureBox
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.SnapBtn = New System.Windows.Forms.Button
        Me.InitBtn = New System.Windows.Forms.Button
        Me.InvertBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Location = New System.Drawing.Point(88, 8)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(640, 480)
        Me.Picture1.TabIndex = 3
        Me.Picture1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Picture1, "PictureBox for live and snapped images")
        '
        'CloseBtn
        '
        Me.CloseBtn.BackColor = System.Drawing.SystemColors.Control
        Me.CloseBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.CloseBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CloseBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CloseBtn.Location = New System.Drawing.Point(8, 48)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseBtn.Size = New System.Drawing.Size(72, 24)
        Me.CloseBtn.TabIndex = 9
        Me.CloseBtn.Text = "Close"
        '
        'SnapBtn
        '
        Me.SnapBtn.BackColor = System.Drawing.SystemColors.Control
        Me.SnapBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.SnapBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SnapBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SnapBtn.Location = New System.Drawing.Point(8, 80)
        Me.SnapBtn.Name = "SnapBtn"
        Me.SnapBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SnapBtn.Size = New System.Drawing.Size(72, 24)
        Me.SnapBtn.TabIndex = 2
        Me.SnapBtn.Text = "Snap"
        '
        'InitBtn
        '
        Me.InitBtn.BackColor = System.Drawing.SystemColors.Control
        Me.InitBtn.Cursor = System.Windows.Forms.Cursors.Default
        Me.InitBtn.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InitBtn.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InitBtn.Location = New System.Drawing.Point(8, 16)
        Me.InitBtn.Name = "InitBtn"
        Me.InitBtn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.InitBtn.Size = New System.Drawing.Size(72, 24)
        Me.InitBtn.TabIndex = 0
        Me.InitBtn.Text = "Init"
        '
        'InvertBtn
        '
        Me.InvertBtn.Location = New System.Drawing.Point(8, 112)
        Me.InvertBtn.Name = "InvertBtn"
        Me.InvertBtn.Size = New System.Drawing.Size(72, 24)
        Me.InvertBtn.TabIndex = 10
        Me.InvertBtn.Text = "Invert"
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(736, 495)
        Me.Controls.Add(Me.InvertBtn)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.SnapBtn)
        Me.Controls.Add(Me.InitBtn)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "MainForm"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "VB.NET sample for mvDeviceManager.dll"
        Me.ResumeLayout(False)
    End Sub
    Public WithEvents CloseBtn As System.Windows.Forms.Button
    Public WithEvents Picture1 As System.Windows.Forms.PictureBox
    Public WithEvents SnapBtn As System.Windows.Forms.Button
    Public WithEvents InitBtn As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents InvertBtn As System.Windows.Forms.Button
#End Region
End Class
