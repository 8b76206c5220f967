Option Strict Off
Option Explicit On

Partial Friend Class frmWait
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
		Me.lblWait = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.lblWait.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblWait.ForeColor = System.Drawing.Color.Navy
		Me.lblWait.Location = New System.Drawing.Point(16, 24)
		Me.lblWait.Name = "lblWait"
		Me.lblWait.Size = New System.Drawing.Size(248, 24)
		Me.lblWait.TabIndex = 0
		Me.lblWait.Text = "Please wait ..."
		Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.Gainsboro
		Me.ClientSize = New System.Drawing.Size(280, 72)
		Me.ControlBox = False
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblWait})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Name = "frmWait"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "ZenneNor"
		Me.TopMost = True
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents lblWait As System.Windows.Forms.Label
#End Region
End Class
