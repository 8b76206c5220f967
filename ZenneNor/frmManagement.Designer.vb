Option Strict Off
Option Explicit On
Partial Class frmManagement
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmManagement))
		Me.cmbManagement = New System.Windows.Forms.ComboBox
		Me.lblFormTitle = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.cmdDelRep = New System.Windows.Forms.Button
		Me.Button1 = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmbManagement
		'
		Me.cmbManagement.BackColor = System.Drawing.Color.White
		Me.cmbManagement.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbManagement.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbManagement.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbManagement.Location = New System.Drawing.Point(16, 64)
		Me.cmbManagement.MaxDropDownItems = 20
		Me.cmbManagement.Name = "cmbManagement"
		Me.cmbManagement.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbManagement.Size = New System.Drawing.Size(440, 22)
		Me.cmbManagement.Sorted = True
		Me.cmbManagement.TabIndex = 4
		'
		'lblFormTitle
		'
		Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
		Me.lblFormTitle.Location = New System.Drawing.Point(80, 16)
		Me.lblFormTitle.Name = "lblFormTitle"
		Me.lblFormTitle.Size = New System.Drawing.Size(272, 24)
		Me.lblFormTitle.TabIndex = 13
		Me.lblFormTitle.Text = "Reports Settings List"
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.Color.Gainsboro
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.Color.Navy
		Me.cmdClose.Location = New System.Drawing.Point(384, 400)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(72, 32)
		Me.cmdClose.TabIndex = 18
		Me.cmdClose.Text = "Close"
		'
		'cmdDelRep
		'
		Me.cmdDelRep.BackColor = System.Drawing.Color.Gainsboro
		Me.cmdDelRep.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDelRep.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDelRep.ForeColor = System.Drawing.Color.Navy
		Me.cmdDelRep.Location = New System.Drawing.Point(200, 400)
		Me.cmdDelRep.Name = "cmdDelRep"
		Me.cmdDelRep.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDelRep.Size = New System.Drawing.Size(168, 32)
		Me.cmdDelRep.TabIndex = 19
		Me.cmdDelRep.Text = "Delete Report Settings"
		'
		'Button1
		'
		Me.Button1.BackColor = System.Drawing.Color.Gainsboro
		Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Button1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Button1.ForeColor = System.Drawing.Color.Navy
		Me.Button1.Location = New System.Drawing.Point(8, 8)
		Me.Button1.Name = "Button1"
		Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Button1.Size = New System.Drawing.Size(56, 32)
		Me.Button1.TabIndex = 20
		Me.Button1.Text = "Close"
		'
		'frmManagement
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.WhiteSmoke
		Me.ClientSize = New System.Drawing.Size(472, 446)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.cmdDelRep, Me.cmdClose, Me.lblFormTitle, Me.cmbManagement})
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmManagement"
		Me.Text = "Reports Settings List"
		Me.TopMost = True
		Me.ResumeLayout(False)

	End Sub
	'Required for Windows Form Designer support
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents cmbManagement As System.Windows.Forms.ComboBox
	Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdDelRep As System.Windows.Forms.Button
    Public WithEvents Button1 As System.Windows.Forms.Button
#End Region 
End Class
