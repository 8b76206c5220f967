Option Strict Off
Option Explicit On 
Partial Class frmDbConnection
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

    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Friend WithEvents lblConnections As System.Windows.Forms.Label
    Friend WithEvents lblConString As System.Windows.Forms.Label
    Friend WithEvents txtConString As System.Windows.Forms.TextBox
    Friend WithEvents cmbConnections As System.Windows.Forms.ComboBox
    Friend WithEvents CheckEncrypt As System.Windows.Forms.CheckBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents txtConDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblConDesc As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDbConnection))
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.lblConnections = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblFormTitle = New System.Windows.Forms.Label()
        Me.cmbConnections = New System.Windows.Forms.ComboBox()
        Me.CheckEncrypt = New System.Windows.Forms.CheckBox()
        Me.lblConString = New System.Windows.Forms.Label()
        Me.txtConString = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtConDesc = New System.Windows.Forms.TextBox()
        Me.lblConDesc = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.Color.Navy
        Me.cmdDelete.Location = New System.Drawing.Point(616, 248)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(136, 32)
        Me.cmdDelete.TabIndex = 88
        Me.cmdDelete.Text = "Delete Connection"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Location = New System.Drawing.Point(456, 248)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(152, 32)
        Me.cmdSave.TabIndex = 87
        Me.cmdSave.Text = "Save Connection"
        '
        'lblConnections
        '
        Me.lblConnections.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnections.ForeColor = System.Drawing.Color.Navy
        Me.lblConnections.Location = New System.Drawing.Point(16, 80)
        Me.lblConnections.Name = "lblConnections"
        Me.lblConnections.Size = New System.Drawing.Size(168, 24)
        Me.lblConnections.TabIndex = 92
        Me.lblConnections.Text = "Connection:"
        Me.lblConnections.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.Button1.TabIndex = 91
        Me.Button1.Text = "Close"
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(120, 16)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(400, 24)
        Me.lblFormTitle.TabIndex = 90
        Me.lblFormTitle.Text = "Database Connection Strings"
        '
        'cmbConnections
        '
        Me.cmbConnections.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbConnections.Location = New System.Drawing.Point(192, 80)
        Me.cmbConnections.Name = "cmbConnections"
        Me.cmbConnections.Size = New System.Drawing.Size(232, 24)
        Me.cmbConnections.TabIndex = 89
        '
        'CheckEncrypt
        '
        Me.CheckEncrypt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckEncrypt.ForeColor = System.Drawing.Color.Navy
        Me.CheckEncrypt.Location = New System.Drawing.Point(16, 152)
        Me.CheckEncrypt.Name = "CheckEncrypt"
        Me.CheckEncrypt.Size = New System.Drawing.Size(168, 24)
        Me.CheckEncrypt.TabIndex = 107
        Me.CheckEncrypt.Text = "Encrypted Connection"
        '
        'lblConString
        '
        Me.lblConString.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConString.ForeColor = System.Drawing.Color.Navy
        Me.lblConString.Location = New System.Drawing.Point(16, 192)
        Me.lblConString.Name = "lblConString"
        Me.lblConString.Size = New System.Drawing.Size(144, 24)
        Me.lblConString.TabIndex = 109
        Me.lblConString.Text = "Connection String :"
        Me.lblConString.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtConString
        '
        Me.txtConString.Location = New System.Drawing.Point(16, 216)
        Me.txtConString.Name = "txtConString"
        Me.txtConString.Size = New System.Drawing.Size(736, 20)
        Me.txtConString.TabIndex = 108
        Me.txtConString.Text = ""
        '
        'lblComment
        '
        Me.lblComment.ForeColor = System.Drawing.Color.Red
        Me.lblComment.Location = New System.Drawing.Point(192, 152)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(384, 40)
        Me.lblComment.TabIndex = 110
        Me.lblComment.Text = "Saved encrypted connection strings are not displayed by FSI. You will have to ret" & _
        "ype the connection string if you need to change it."
        '
        'txtConDesc
        '
        Me.txtConDesc.Location = New System.Drawing.Point(192, 120)
        Me.txtConDesc.Name = "txtConDesc"
        Me.txtConDesc.Size = New System.Drawing.Size(424, 20)
        Me.txtConDesc.TabIndex = 111
        Me.txtConDesc.Text = ""
        '
        'lblConDesc
        '
        Me.lblConDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConDesc.ForeColor = System.Drawing.Color.Navy
        Me.lblConDesc.Location = New System.Drawing.Point(16, 120)
        Me.lblConDesc.Name = "lblConDesc"
        Me.lblConDesc.Size = New System.Drawing.Size(168, 24)
        Me.lblConDesc.TabIndex = 112
        Me.lblConDesc.Text = "Connection Description :"
        Me.lblConDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmDbConnection
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(768, 294)
        Me.Controls.Add(Me.lblConDesc)
        Me.Controls.Add(Me.txtConDesc)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.lblConString)
        Me.Controls.Add(Me.txtConString)
        Me.Controls.Add(Me.CheckEncrypt)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblConnections)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Controls.Add(Me.cmbConnections)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDbConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Connection"
        Me.ResumeLayout(False)

    End Sub

End Class
