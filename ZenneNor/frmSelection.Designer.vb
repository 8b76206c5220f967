Option Strict Off
Option Explicit On
Partial Class frmSelection
    Inherits System.Windows.Forms.Form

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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmbListOfValuesTypes As System.Windows.Forms.ComboBox
    Public WithEvents txtDelByNbrChar As System.Windows.Forms.TextBox
    Public WithEvents txtLabel As System.Windows.Forms.TextBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents lblListOfValuesTypes As System.Windows.Forms.Label
    Public WithEvents lblChars As System.Windows.Forms.Label
    Public WithEvents lblDelByNbrChar As System.Windows.Forms.Label
    Public WithEvents lblLabel As System.Windows.Forms.Label
    Public WithEvents lblSelText As System.Windows.Forms.Label
    Public WithEvents txtSelText As System.Windows.Forms.Label
    Public WithEvents lblSelectionType As System.Windows.Forms.Label
    Public WithEvents cmbSelList As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSelection))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbListOfValuesTypes = New System.Windows.Forms.ComboBox
        Me.txtDelByNbrChar = New System.Windows.Forms.TextBox
        Me.txtLabel = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmbSelList = New System.Windows.Forms.ComboBox
        Me.lblListOfValuesTypes = New System.Windows.Forms.Label
        Me.lblChars = New System.Windows.Forms.Label
        Me.lblDelByNbrChar = New System.Windows.Forms.Label
        Me.lblLabel = New System.Windows.Forms.Label
        Me.lblSelText = New System.Windows.Forms.Label
        Me.txtSelText = New System.Windows.Forms.Label
        Me.lblSelectionType = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmbListOfValuesTypes
        '
        Me.cmbListOfValuesTypes.BackColor = System.Drawing.SystemColors.Window
        Me.cmbListOfValuesTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbListOfValuesTypes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbListOfValuesTypes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbListOfValuesTypes.Location = New System.Drawing.Point(8, 112)
        Me.cmbListOfValuesTypes.Name = "cmbListOfValuesTypes"
        Me.cmbListOfValuesTypes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbListOfValuesTypes.Size = New System.Drawing.Size(121, 22)
        Me.cmbListOfValuesTypes.TabIndex = 14
        Me.cmbListOfValuesTypes.Visible = False
        '
        'txtDelByNbrChar
        '
        Me.txtDelByNbrChar.AcceptsReturn = True
        Me.txtDelByNbrChar.AutoSize = False
        Me.txtDelByNbrChar.BackColor = System.Drawing.SystemColors.Window
        Me.txtDelByNbrChar.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDelByNbrChar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDelByNbrChar.ForeColor = System.Drawing.Color.Navy
        Me.txtDelByNbrChar.Location = New System.Drawing.Point(344, 96)
        Me.txtDelByNbrChar.MaxLength = 0
        Me.txtDelByNbrChar.Name = "txtDelByNbrChar"
        Me.txtDelByNbrChar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDelByNbrChar.Size = New System.Drawing.Size(25, 19)
        Me.txtDelByNbrChar.TabIndex = 12
        Me.txtDelByNbrChar.Text = ""
        Me.txtDelByNbrChar.Visible = False
        '
        'txtLabel
        '
        Me.txtLabel.AcceptsReturn = True
        Me.txtLabel.AutoSize = False
        Me.txtLabel.BackColor = System.Drawing.SystemColors.Window
        Me.txtLabel.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLabel.Enabled = False
        Me.txtLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLabel.Location = New System.Drawing.Point(120, 70)
        Me.txtLabel.MaxLength = 0
        Me.txtLabel.Name = "txtLabel"
        Me.txtLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLabel.Size = New System.Drawing.Size(233, 19)
        Me.txtLabel.TabIndex = 10
        Me.txtLabel.Text = ""
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.Color.Navy
        Me.cmdCancel.Location = New System.Drawing.Point(352, 192)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(104, 32)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "Close"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Location = New System.Drawing.Point(224, 192)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(120, 32)
        Me.cmdSave.TabIndex = 4
        Me.cmdSave.Text = "Save selection"
        '
        'cmbSelList
        '
        Me.cmbSelList.BackColor = System.Drawing.Color.White
        Me.cmbSelList.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSelList.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSelList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbSelList.Location = New System.Drawing.Point(120, 8)
        Me.cmbSelList.Name = "cmbSelList"
        Me.cmbSelList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSelList.Size = New System.Drawing.Size(121, 22)
        Me.cmbSelList.TabIndex = 3
        '
        'lblListOfValuesTypes
        '
        Me.lblListOfValuesTypes.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblListOfValuesTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblListOfValuesTypes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblListOfValuesTypes.ForeColor = System.Drawing.Color.Navy
        Me.lblListOfValuesTypes.Location = New System.Drawing.Point(8, 96)
        Me.lblListOfValuesTypes.Name = "lblListOfValuesTypes"
        Me.lblListOfValuesTypes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblListOfValuesTypes.Size = New System.Drawing.Size(105, 17)
        Me.lblListOfValuesTypes.TabIndex = 15
        Me.lblListOfValuesTypes.Text = "List of Values"
        Me.lblListOfValuesTypes.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblListOfValuesTypes.Visible = False
        '
        'lblChars
        '
        Me.lblChars.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblChars.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblChars.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChars.ForeColor = System.Drawing.Color.Navy
        Me.lblChars.Location = New System.Drawing.Point(376, 96)
        Me.lblChars.Name = "lblChars"
        Me.lblChars.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblChars.Size = New System.Drawing.Size(65, 17)
        Me.lblChars.TabIndex = 13
        Me.lblChars.Text = "characters"
        Me.lblChars.Visible = False
        '
        'lblDelByNbrChar
        '
        Me.lblDelByNbrChar.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblDelByNbrChar.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDelByNbrChar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDelByNbrChar.ForeColor = System.Drawing.Color.Navy
        Me.lblDelByNbrChar.Location = New System.Drawing.Point(168, 96)
        Me.lblDelByNbrChar.Name = "lblDelByNbrChar"
        Me.lblDelByNbrChar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDelByNbrChar.Size = New System.Drawing.Size(177, 17)
        Me.lblDelByNbrChar.TabIndex = 11
        Me.lblDelByNbrChar.Text = "Delete all rows with less than: "
        Me.lblDelByNbrChar.Visible = False
        '
        'lblLabel
        '
        Me.lblLabel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLabel.ForeColor = System.Drawing.Color.Navy
        Me.lblLabel.Location = New System.Drawing.Point(8, 72)
        Me.lblLabel.Name = "lblLabel"
        Me.lblLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLabel.Size = New System.Drawing.Size(105, 17)
        Me.lblLabel.TabIndex = 9
        Me.lblLabel.Text = "Selection Label"
        Me.lblLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSelText
        '
        Me.lblSelText.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblSelText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelText.ForeColor = System.Drawing.Color.Navy
        Me.lblSelText.Location = New System.Drawing.Point(8, 32)
        Me.lblSelText.Name = "lblSelText"
        Me.lblSelText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelText.Size = New System.Drawing.Size(105, 17)
        Me.lblSelText.TabIndex = 2
        Me.lblSelText.Text = "Selected Text"
        Me.lblSelText.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSelText
        '
        Me.txtSelText.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtSelText.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtSelText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSelText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtSelText.Location = New System.Drawing.Point(120, 32)
        Me.txtSelText.Name = "txtSelText"
        Me.txtSelText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSelText.Size = New System.Drawing.Size(313, 33)
        Me.txtSelText.TabIndex = 1
        '
        'lblSelectionType
        '
        Me.lblSelectionType.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblSelectionType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectionType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectionType.ForeColor = System.Drawing.Color.Navy
        Me.lblSelectionType.Location = New System.Drawing.Point(8, 8)
        Me.lblSelectionType.Name = "lblSelectionType"
        Me.lblSelectionType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectionType.Size = New System.Drawing.Size(105, 17)
        Me.lblSelectionType.TabIndex = 0
        Me.lblSelectionType.Text = "Selection type"
        Me.lblSelectionType.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmSelection
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(464, 230)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmbListOfValuesTypes, Me.txtDelByNbrChar, Me.txtLabel, Me.cmdCancel, Me.cmdSave, Me.cmbSelList, Me.lblListOfValuesTypes, Me.lblChars, Me.lblDelByNbrChar, Me.lblLabel, Me.lblSelText, Me.txtSelText, Me.lblSelectionType})
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.Name = "frmSelection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Selection"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
