Partial Class frmWeb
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
    Friend WithEvents CheckActive As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents cmdAddLine As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Friend WithEvents cmbListVal As System.Windows.Forms.ComboBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents txtPatern As System.Windows.Forms.TextBox
    Friend WithEvents lblFilesFolder As System.Windows.Forms.Label
    Friend WithEvents lblHtmlPath As System.Windows.Forms.Label
    Friend WithEvents txtFilesFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtPagePath As System.Windows.Forms.TextBox
    Friend WithEvents lblHtmlPage As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents lblSeq As System.Windows.Forms.Label
    Friend WithEvents txtSeq As System.Windows.Forms.TextBox
    Friend WithEvents lblBackground As System.Windows.Forms.Label
    Friend WithEvents txtBackground As System.Windows.Forms.TextBox
    Friend WithEvents lblHtmlTitle As System.Windows.Forms.Label
    Friend WithEvents txtHtmlTitle As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmbColor As System.Windows.Forms.ComboBox
    Friend WithEvents lblColors As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmWeb))
        Me.CheckActive = New System.Windows.Forms.CheckBox
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.cmdAddLine = New System.Windows.Forms.Button
        Me.lblPattern = New System.Windows.Forms.Label
        Me.txtPatern = New System.Windows.Forms.TextBox
        Me.lblFilesFolder = New System.Windows.Forms.Label
        Me.lblHtmlPath = New System.Windows.Forms.Label
        Me.txtFilesFolder = New System.Windows.Forms.TextBox
        Me.txtPagePath = New System.Windows.Forms.TextBox
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.lblHtmlPage = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.cmbListVal = New System.Windows.Forms.ComboBox
        Me.lblPath = New System.Windows.Forms.Label
        Me.lblSeq = New System.Windows.Forms.Label
        Me.txtSeq = New System.Windows.Forms.TextBox
        Me.lblBackground = New System.Windows.Forms.Label
        Me.txtBackground = New System.Windows.Forms.TextBox
        Me.lblHtmlTitle = New System.Windows.Forms.Label
        Me.txtHtmlTitle = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmbColor = New System.Windows.Forms.ComboBox
        Me.lblColors = New System.Windows.Forms.Label
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckActive
        '
        Me.CheckActive.Checked = True
        Me.CheckActive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckActive.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckActive.ForeColor = System.Drawing.Color.Navy
        Me.CheckActive.Location = New System.Drawing.Point(168, 136)
        Me.CheckActive.Name = "CheckActive"
        Me.CheckActive.Size = New System.Drawing.Size(120, 24)
        Me.CheckActive.TabIndex = 79
        Me.CheckActive.Text = "Active Page"
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.DataGrid1
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridTextBoxColumn1})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = ""
        Me.DataGridTableStyle1.PreferredColumnWidth = 150
        Me.DataGridTableStyle1.RowHeaderWidth = 150
        '
        'DataGrid1
        '
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(16, 136)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.PreferredColumnWidth = 250
        Me.DataGrid1.RowHeaderWidth = 25
        Me.DataGrid1.Size = New System.Drawing.Size(808, 216)
        Me.DataGrid1.TabIndex = 52
        Me.DataGrid1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTextBoxColumn1
        '
        Me.DataGridTextBoxColumn1.Format = ""
        Me.DataGridTextBoxColumn1.FormatInfo = Nothing
        Me.DataGridTextBoxColumn1.HeaderText = "List Value"
        Me.DataGridTextBoxColumn1.MappingName = ""
        Me.DataGridTextBoxColumn1.Width = 150
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(168, 64)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(640, 20)
        Me.txtPath.TabIndex = 77
        Me.txtPath.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\Deployment\XMLXSL"
        '
        'cmdAddLine
        '
        Me.cmdAddLine.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdAddLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLine.ForeColor = System.Drawing.Color.Navy
        Me.cmdAddLine.Location = New System.Drawing.Point(16, 96)
        Me.cmdAddLine.Name = "cmdAddLine"
        Me.cmdAddLine.Size = New System.Drawing.Size(240, 32)
        Me.cmdAddLine.TabIndex = 75
        Me.cmdAddLine.Text = "Add Files Selection Criteria"
        '
        'lblPattern
        '
        Me.lblPattern.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPattern.ForeColor = System.Drawing.Color.Navy
        Me.lblPattern.Location = New System.Drawing.Point(16, 16)
        Me.lblPattern.Name = "lblPattern"
        Me.lblPattern.Size = New System.Drawing.Size(136, 24)
        Me.lblPattern.TabIndex = 64
        Me.lblPattern.Text = "Files Pattern :"
        Me.lblPattern.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPatern
        '
        Me.txtPatern.Location = New System.Drawing.Point(168, 16)
        Me.txtPatern.Name = "txtPatern"
        Me.txtPatern.Size = New System.Drawing.Size(104, 20)
        Me.txtPatern.TabIndex = 63
        Me.txtPatern.Text = "*.xml"
        '
        'lblFilesFolder
        '
        Me.lblFilesFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilesFolder.ForeColor = System.Drawing.Color.Navy
        Me.lblFilesFolder.Location = New System.Drawing.Point(16, 40)
        Me.lblFilesFolder.Name = "lblFilesFolder"
        Me.lblFilesFolder.Size = New System.Drawing.Size(136, 24)
        Me.lblFilesFolder.TabIndex = 62
        Me.lblFilesFolder.Text = "Files Folder :"
        Me.lblFilesFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHtmlPath
        '
        Me.lblHtmlPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHtmlPath.ForeColor = System.Drawing.Color.Navy
        Me.lblHtmlPath.Location = New System.Drawing.Point(16, 83)
        Me.lblHtmlPath.Name = "lblHtmlPath"
        Me.lblHtmlPath.Size = New System.Drawing.Size(136, 24)
        Me.lblHtmlPath.TabIndex = 61
        Me.lblHtmlPath.Text = "HTML Page Path :"
        Me.lblHtmlPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFilesFolder
        '
        Me.txtFilesFolder.Location = New System.Drawing.Point(168, 40)
        Me.txtFilesFolder.Name = "txtFilesFolder"
        Me.txtFilesFolder.Size = New System.Drawing.Size(640, 20)
        Me.txtFilesFolder.TabIndex = 60
        Me.txtFilesFolder.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\Deployment\XMLXSL"
        '
        'txtPagePath
        '
        Me.txtPagePath.Location = New System.Drawing.Point(168, 83)
        Me.txtPagePath.Name = "txtPagePath"
        Me.txtPagePath.Size = New System.Drawing.Size(696, 20)
        Me.txtPagePath.TabIndex = 59
        Me.txtPagePath.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\Web"
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.Color.Navy
        Me.cmdDelete.Location = New System.Drawing.Point(752, 40)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(112, 32)
        Me.cmdDelete.TabIndex = 54
        Me.cmdDelete.Text = "Delete Page"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Location = New System.Drawing.Point(544, 40)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(192, 32)
        Me.cmdSave.TabIndex = 53
        Me.cmdSave.Text = "Update Web Files Batch"
        '
        'lblHtmlPage
        '
        Me.lblHtmlPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHtmlPage.ForeColor = System.Drawing.Color.Navy
        Me.lblHtmlPage.Location = New System.Drawing.Point(16, 51)
        Me.lblHtmlPage.Name = "lblHtmlPage"
        Me.lblHtmlPage.Size = New System.Drawing.Size(144, 24)
        Me.lblHtmlPage.TabIndex = 58
        Me.lblHtmlPage.Text = "HTML Page Name :"
        Me.lblHtmlPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Gainsboro
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Navy
        Me.Button1.Location = New System.Drawing.Point(8, 11)
        Me.Button1.Name = "Button1"
        Me.Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Button1.Size = New System.Drawing.Size(56, 32)
        Me.Button1.TabIndex = 57
        Me.Button1.Text = "Close"
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(88, 11)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(440, 24)
        Me.lblFormTitle.TabIndex = 56
        Me.lblFormTitle.Text = "Create HTML Interface for FSI Reports"
        '
        'cmbListVal
        '
        Me.cmbListVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbListVal.Location = New System.Drawing.Point(168, 48)
        Me.cmbListVal.Name = "cmbListVal"
        Me.cmbListVal.Size = New System.Drawing.Size(368, 24)
        Me.cmbListVal.TabIndex = 55
        '
        'lblPath
        '
        Me.lblPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPath.ForeColor = System.Drawing.Color.Navy
        Me.lblPath.Location = New System.Drawing.Point(16, 64)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(136, 24)
        Me.lblPath.TabIndex = 76
        Me.lblPath.Text = "Links Path"
        Me.lblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeq
        '
        Me.lblSeq.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeq.ForeColor = System.Drawing.Color.Navy
        Me.lblSeq.Location = New System.Drawing.Point(16, 112)
        Me.lblSeq.Name = "lblSeq"
        Me.lblSeq.Size = New System.Drawing.Size(120, 24)
        Me.lblSeq.TabIndex = 81
        Me.lblSeq.Text = "Sequence :"
        Me.lblSeq.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSeq
        '
        Me.txtSeq.Location = New System.Drawing.Point(168, 112)
        Me.txtSeq.Name = "txtSeq"
        Me.txtSeq.Size = New System.Drawing.Size(64, 20)
        Me.txtSeq.TabIndex = 80
        Me.txtSeq.Text = "1"
        '
        'lblBackground
        '
        Me.lblBackground.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackground.ForeColor = System.Drawing.Color.Navy
        Me.lblBackground.Location = New System.Drawing.Point(312, 112)
        Me.lblBackground.Name = "lblBackground"
        Me.lblBackground.Size = New System.Drawing.Size(176, 24)
        Me.lblBackground.TabIndex = 83
        Me.lblBackground.Text = "HTML Page Background :"
        Me.lblBackground.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBackground
        '
        Me.txtBackground.Location = New System.Drawing.Point(496, 112)
        Me.txtBackground.Name = "txtBackground"
        Me.txtBackground.Size = New System.Drawing.Size(120, 20)
        Me.txtBackground.TabIndex = 82
        Me.txtBackground.Text = "#EEEFF0"
        '
        'lblHtmlTitle
        '
        Me.lblHtmlTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHtmlTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblHtmlTitle.Location = New System.Drawing.Point(312, 136)
        Me.lblHtmlTitle.Name = "lblHtmlTitle"
        Me.lblHtmlTitle.Size = New System.Drawing.Size(160, 24)
        Me.lblHtmlTitle.TabIndex = 85
        Me.lblHtmlTitle.Text = "HTML Page Title :"
        Me.lblHtmlTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtHtmlTitle
        '
        Me.txtHtmlTitle.Location = New System.Drawing.Point(496, 136)
        Me.txtHtmlTitle.Name = "txtHtmlTitle"
        Me.txtHtmlTitle.Size = New System.Drawing.Size(368, 20)
        Me.txtHtmlTitle.TabIndex = 84
        Me.txtHtmlTitle.Text = "ZenneNor Files"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblPath)
        Me.Panel1.Controls.Add(Me.lblPattern)
        Me.Panel1.Controls.Add(Me.txtFilesFolder)
        Me.Panel1.Controls.Add(Me.lblFilesFolder)
        Me.Panel1.Controls.Add(Me.txtPatern)
        Me.Panel1.Controls.Add(Me.txtPath)
        Me.Panel1.Controls.Add(Me.cmdAddLine)
        Me.Panel1.Controls.Add(Me.DataGrid1)
        Me.Panel1.Location = New System.Drawing.Point(24, 176)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(840, 368)
        Me.Panel1.TabIndex = 86
        '
        'cmbColor
        '
        Me.cmbColor.BackColor = System.Drawing.SystemColors.Window
        Me.cmbColor.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbColor.Items.AddRange(New Object() {"gray_01", "gray_02", "gray_03", "brown_01", "brown_02", "brown_03", "red_01", "red_02", "red_03", "yellow_01", "yellow_02", "yellow_03", "green_01", "green_02", "green_03", "blue_01", "blue_02", "blue_03"})
        Me.cmbColor.Location = New System.Drawing.Point(624, 112)
        Me.cmbColor.Name = "cmbColor"
        Me.cmbColor.Size = New System.Drawing.Size(104, 24)
        Me.cmbColor.TabIndex = 87
        '
        'lblColors
        '
        Me.lblColors.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblColors.ForeColor = System.Drawing.Color.Navy
        Me.lblColors.Location = New System.Drawing.Point(736, 112)
        Me.lblColors.Name = "lblColors"
        Me.lblColors.Size = New System.Drawing.Size(80, 24)
        Me.lblColors.TabIndex = 82
        Me.lblColors.Text = "Colors"
        Me.lblColors.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmWeb
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(896, 606)
        Me.Controls.Add(Me.cmbColor)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblHtmlTitle)
        Me.Controls.Add(Me.txtHtmlTitle)
        Me.Controls.Add(Me.lblBackground)
        Me.Controls.Add(Me.txtBackground)
        Me.Controls.Add(Me.lblSeq)
        Me.Controls.Add(Me.txtSeq)
        Me.Controls.Add(Me.lblHtmlPath)
        Me.Controls.Add(Me.txtPagePath)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblHtmlPage)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Controls.Add(Me.cmbListVal)
        Me.Controls.Add(Me.CheckActive)
        Me.Controls.Add(Me.lblColors)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmWeb"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HTML Interface"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
