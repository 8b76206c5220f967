Option Strict Off
Option Explicit On

Partial Friend Class frmBrowser
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Private components As System.ComponentModel.IContainer

	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmBrowser))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.WebBrowser1 = New AxSHDocVw.AxWebBrowser
		Me.Label2 = New System.Windows.Forms.Label
		Me.lblXMLFile = New System.Windows.Forms.Label
		Me.lblSelectedFile = New System.Windows.Forms.Label
		Me.lblFile = New System.Windows.Forms.Label
		Me.cmdClose = New System.Windows.Forms.Button
		Me.lblFormTitle = New System.Windows.Forms.Label
		CType(Me.WebBrowser1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.WebBrowser1.Enabled = True
		Me.WebBrowser1.Location = New System.Drawing.Point(16, 104)
		Me.WebBrowser1.OcxState = CType(resources.GetObject("WebBrowser1.OcxState"), System.Windows.Forms.AxHost.State)
		Me.WebBrowser1.Size = New System.Drawing.Size(713, 425)
		Me.WebBrowser1.TabIndex = 0
		Me.Label2.BackColor = System.Drawing.Color.Gainsboro
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.Color.Navy
		Me.Label2.Location = New System.Drawing.Point(80, 72)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(89, 25)
		Me.Label2.TabIndex = 4
		Me.Label2.Text = "Output File : "
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.lblXMLFile.BackColor = System.Drawing.Color.Gainsboro
		Me.lblXMLFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblXMLFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblXMLFile.ForeColor = System.Drawing.Color.Navy
		Me.lblXMLFile.Location = New System.Drawing.Point(168, 72)
		Me.lblXMLFile.Name = "lblXMLFile"
		Me.lblXMLFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblXMLFile.Size = New System.Drawing.Size(569, 25)
		Me.lblXMLFile.TabIndex = 3
		Me.lblSelectedFile.BackColor = System.Drawing.Color.Gainsboro
		Me.lblSelectedFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSelectedFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSelectedFile.ForeColor = System.Drawing.Color.Navy
		Me.lblSelectedFile.Location = New System.Drawing.Point(168, 48)
		Me.lblSelectedFile.Name = "lblSelectedFile"
		Me.lblSelectedFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSelectedFile.Size = New System.Drawing.Size(569, 25)
		Me.lblSelectedFile.TabIndex = 2
		Me.lblFile.BackColor = System.Drawing.Color.Gainsboro
		Me.lblFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFile.ForeColor = System.Drawing.Color.Navy
		Me.lblFile.Location = New System.Drawing.Point(80, 48)
		Me.lblFile.Name = "lblFile"
		Me.lblFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFile.Size = New System.Drawing.Size(89, 25)
		Me.lblFile.TabIndex = 1
		Me.lblFile.Text = "Input File : "
		Me.lblFile.TextAlign = System.Drawing.ContentAlignment.TopRight
		Me.cmdClose.BackColor = System.Drawing.Color.Gainsboro
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.Color.Navy
		Me.cmdClose.Location = New System.Drawing.Point(16, 56)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(64, 24)
		Me.cmdClose.TabIndex = 5
		Me.cmdClose.Text = "Close"
		Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
		Me.lblFormTitle.Location = New System.Drawing.Point(16, 16)
		Me.lblFormTitle.Name = "lblFormTitle"
		Me.lblFormTitle.Size = New System.Drawing.Size(184, 24)
		Me.lblFormTitle.TabIndex = 12
		Me.lblFormTitle.Text = "Browser Output"
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.Gainsboro
		Me.ClientSize = New System.Drawing.Size(744, 511)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFormTitle, Me.cmdClose, Me.WebBrowser1, Me.Label2, Me.lblXMLFile, Me.lblSelectedFile, Me.lblFile})
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 30)
		Me.Name = "frmBrowser"
		Me.Text = "Dorvitia Stream - Browser Output"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		CType(Me.WebBrowser1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents WebBrowser1 As AxSHDocVw.AxWebBrowser
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents lblXMLFile As System.Windows.Forms.Label
	Public WithEvents lblSelectedFile As System.Windows.Forms.Label
	Public WithEvents lblFile As System.Windows.Forms.Label
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents lblFormTitle As System.Windows.Forms.Label
#End Region 
	Public ToolTip1 As System.Windows.Forms.ToolTip
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmBrowser
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	Public Shared Property DefInstance() As frmBrowser
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmBrowser
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmBrowser)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
