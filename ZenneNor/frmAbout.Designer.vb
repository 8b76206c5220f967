Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblDorvaDex As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblLicensed As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblOrg As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblUserT As System.Windows.Forms.Label
    Friend WithEvents lblOrgT As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblVerision As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.lblDorvaDex = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblLicensed = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblOrg = New System.Windows.Forms.Label
        Me.lblWarning = New System.Windows.Forms.Label
        Me.lblUserT = New System.Windows.Forms.Label
        Me.lblOrgT = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblVerision = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDorvaDex
        '
        Me.lblDorvaDex.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDorvaDex.Location = New System.Drawing.Point(32, 16)
        Me.lblDorvaDex.Name = "lblDorvaDex"
        Me.lblDorvaDex.Size = New System.Drawing.Size(320, 16)
        Me.lblDorvaDex.TabIndex = 1
        Me.lblDorvaDex.Text = "ZenneNor"
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.Location = New System.Drawing.Point(32, 40)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(384, 24)
        Me.lblCopyright.TabIndex = 2
        Me.lblCopyright.Text = "Copyright© Dorvitia Stream 2003 - 2010. All rights reserved."
        '
        'lblLicensed
        '
        Me.lblLicensed.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicensed.Location = New System.Drawing.Point(24, 104)
        Me.lblLicensed.Name = "lblLicensed"
        Me.lblLicensed.Size = New System.Drawing.Size(216, 24)
        Me.lblLicensed.TabIndex = 3
        Me.lblLicensed.Text = "This product is licensed to:"
        '
        'lblUser
        '
        Me.lblUser.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUser.Location = New System.Drawing.Point(128, 136)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(328, 16)
        Me.lblUser.TabIndex = 4
        '
        'lblOrg
        '
        Me.lblOrg.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrg.Location = New System.Drawing.Point(128, 160)
        Me.lblOrg.Name = "lblOrg"
        Me.lblOrg.Size = New System.Drawing.Size(328, 16)
        Me.lblOrg.TabIndex = 5
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(24, 192)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(440, 88)
        Me.lblWarning.TabIndex = 7
        '
        'lblUserT
        '
        Me.lblUserT.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserT.Location = New System.Drawing.Point(24, 136)
        Me.lblUserT.Name = "lblUserT"
        Me.lblUserT.Size = New System.Drawing.Size(72, 16)
        Me.lblUserT.TabIndex = 8
        Me.lblUserT.Text = "User:"
        Me.lblUserT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOrgT
        '
        Me.lblOrgT.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrgT.Location = New System.Drawing.Point(24, 160)
        Me.lblOrgT.Name = "lblOrgT"
        Me.lblOrgT.Size = New System.Drawing.Size(96, 16)
        Me.lblOrgT.TabIndex = 9
        Me.lblOrgT.Text = "Organization: "
        Me.lblOrgT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Gainsboro
        Me.Button1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Navy
        Me.Button1.Location = New System.Drawing.Point(440, 312)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 24)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "OK"
        '
        'lblVerision
        '
        Me.lblVerision.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVerision.Location = New System.Drawing.Point(32, 64)
        Me.lblVerision.Name = "lblVerision"
        Me.lblVerision.Size = New System.Drawing.Size(352, 24)
        Me.lblVerision.TabIndex = 12
        Me.lblVerision.Text = "Version  C20"
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(528, 358)
        Me.Controls.Add(Me.lblVerision)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblOrgT)
        Me.Controls.Add(Me.lblUserT)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblOrg)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblLicensed)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblDorvaDex)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAbout"
        Me.Text = "About ZenneNor"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
