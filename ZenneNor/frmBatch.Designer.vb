Partial Class frmBatch
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents lblBatch As System.Windows.Forms.Label

    Public WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Friend WithEvents cmbListVal As System.Windows.Forms.ComboBox
    Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblInputFolder As System.Windows.Forms.Label
    Friend WithEvents lblOutputFolder As System.Windows.Forms.Label
    Friend WithEvents txtSettings As System.Windows.Forms.TextBox
    Friend WithEvents lblSettings As System.Windows.Forms.Label
    Friend WithEvents lblOutputType As System.Windows.Forms.Label
    Friend WithEvents lblInputFile As System.Windows.Forms.Label
    Friend WithEvents txtInputFile As System.Windows.Forms.TextBox
    Friend WithEvents lblSettingUsed As System.Windows.Forms.Label
    Friend WithEvents txtSettingUsed As System.Windows.Forms.TextBox
    Friend WithEvents lblOutputOptions As System.Windows.Forms.Label
    Friend WithEvents cmbOutputOptions As System.Windows.Forms.ComboBox
    Friend WithEvents lblSaveAs As System.Windows.Forms.Label
    Friend WithEvents txtSaveAs As System.Windows.Forms.TextBox
    Friend WithEvents cmbOutputType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDbTable As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddLine As System.Windows.Forms.Button
    Friend WithEvents lblDbRecord As System.Windows.Forms.Label
    Friend WithEvents lblArchive As System.Windows.Forms.Label
    Friend WithEvents CheckService As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDbOutput As System.Windows.Forms.ComboBox
    Friend WithEvents CheckDBOutput As System.Windows.Forms.CheckBox
    Protected WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblDbTable As System.Windows.Forms.Label
    Friend WithEvents CheckTable As System.Windows.Forms.CheckBox
    Friend WithEvents lblOutType As System.Windows.Forms.Label
    Friend WithEvents txtSeq As System.Windows.Forms.TextBox
    Friend WithEvents txtArchive As System.Windows.Forms.TextBox
    Friend WithEvents lblSeq As System.Windows.Forms.Label
    Friend WithEvents CheckActive As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDelFiles As System.Windows.Forms.CheckBox
#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmBatch))
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.lblBatch = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.cmbListVal = New System.Windows.Forms.ComboBox
        Me.txtInputFolder = New System.Windows.Forms.TextBox
        Me.txtOutputFolder = New System.Windows.Forms.TextBox
        Me.lblInputFolder = New System.Windows.Forms.Label
        Me.lblOutputFolder = New System.Windows.Forms.Label
        Me.txtSettings = New System.Windows.Forms.TextBox
        Me.lblSettings = New System.Windows.Forms.Label
        Me.lblOutputType = New System.Windows.Forms.Label
        Me.cmbOutputType = New System.Windows.Forms.ComboBox
        Me.lblInputFile = New System.Windows.Forms.Label
        Me.txtInputFile = New System.Windows.Forms.TextBox
        Me.lblSettingUsed = New System.Windows.Forms.Label
        Me.txtSettingUsed = New System.Windows.Forms.TextBox
        Me.lblOutputOptions = New System.Windows.Forms.Label
        Me.cmbOutputOptions = New System.Windows.Forms.ComboBox
        Me.lblSaveAs = New System.Windows.Forms.Label
        Me.txtSaveAs = New System.Windows.Forms.TextBox
        Me.cmdAddLine = New System.Windows.Forms.Button
        Me.lblArchive = New System.Windows.Forms.Label
        Me.txtArchive = New System.Windows.Forms.TextBox
        Me.CheckDelFiles = New System.Windows.Forms.CheckBox
        Me.CheckActive = New System.Windows.Forms.CheckBox
        Me.lblSeq = New System.Windows.Forms.Label
        Me.txtSeq = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblOutType = New System.Windows.Forms.Label
        Me.CheckDBOutput = New System.Windows.Forms.CheckBox
        Me.CheckTable = New System.Windows.Forms.CheckBox
        Me.lblDbRecord = New System.Windows.Forms.Label
        Me.lblDbTable = New System.Windows.Forms.Label
        Me.cmbDbOutput = New System.Windows.Forms.ComboBox
        Me.cmbDbTable = New System.Windows.Forms.ComboBox
        Me.CheckService = New System.Windows.Forms.CheckBox
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.Color.Navy
        Me.cmdDelete.Location = New System.Drawing.Point(640, 40)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(152, 32)
        Me.cmdDelete.TabIndex = 25
        Me.cmdDelete.Text = "Delete Batch"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Location = New System.Drawing.Point(424, 40)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(200, 32)
        Me.cmdSave.TabIndex = 24
        Me.cmdSave.Text = "Create / Update Batch"
        '
        'DataGrid1
        '
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(208, 24)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.PreferredColumnWidth = 120
        Me.DataGrid1.RowHeaderWidth = 30
        Me.DataGrid1.Size = New System.Drawing.Size(640, 304)
        Me.DataGrid1.TabIndex = 23
        Me.DataGrid1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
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
        'DataGridTextBoxColumn1
        '
        Me.DataGridTextBoxColumn1.Format = ""
        Me.DataGridTextBoxColumn1.FormatInfo = Nothing
        Me.DataGridTextBoxColumn1.HeaderText = "List Value"
        Me.DataGridTextBoxColumn1.MappingName = ""
        Me.DataGridTextBoxColumn1.Width = 150
        '
        'lblBatch
        '
        Me.lblBatch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBatch.ForeColor = System.Drawing.Color.Navy
        Me.lblBatch.Location = New System.Drawing.Point(16, 48)
        Me.lblBatch.Name = "lblBatch"
        Me.lblBatch.Size = New System.Drawing.Size(96, 24)
        Me.lblBatch.TabIndex = 29
        Me.lblBatch.Text = "Batch Name :"
        Me.lblBatch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.Button1.TabIndex = 28
        Me.Button1.Text = "Close"
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(88, 8)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(352, 24)
        Me.lblFormTitle.TabIndex = 27
        Me.lblFormTitle.Text = "Create / Update FSI Batch"
        '
        'cmbListVal
        '
        Me.cmbListVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbListVal.Location = New System.Drawing.Point(136, 48)
        Me.cmbListVal.Name = "cmbListVal"
        Me.cmbListVal.Size = New System.Drawing.Size(184, 24)
        Me.cmbListVal.TabIndex = 26
        '
        'txtInputFolder
        '
        Me.txtInputFolder.Location = New System.Drawing.Point(136, 80)
        Me.txtInputFolder.Name = "txtInputFolder"
        Me.txtInputFolder.Size = New System.Drawing.Size(656, 20)
        Me.txtInputFolder.TabIndex = 30
        Me.txtInputFolder.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\Deployment\TextReports"
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(136, 104)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(656, 20)
        Me.txtOutputFolder.TabIndex = 31
        Me.txtOutputFolder.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\Deployment\XML"
        '
        'lblInputFolder
        '
        Me.lblInputFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputFolder.ForeColor = System.Drawing.Color.Navy
        Me.lblInputFolder.Location = New System.Drawing.Point(16, 80)
        Me.lblInputFolder.Name = "lblInputFolder"
        Me.lblInputFolder.Size = New System.Drawing.Size(112, 24)
        Me.lblInputFolder.TabIndex = 32
        Me.lblInputFolder.Text = "Input Folder :"
        Me.lblInputFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOutputFolder
        '
        Me.lblOutputFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputFolder.ForeColor = System.Drawing.Color.Navy
        Me.lblOutputFolder.Location = New System.Drawing.Point(16, 104)
        Me.lblOutputFolder.Name = "lblOutputFolder"
        Me.lblOutputFolder.Size = New System.Drawing.Size(112, 24)
        Me.lblOutputFolder.TabIndex = 33
        Me.lblOutputFolder.Text = "Output Folder :"
        Me.lblOutputFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSettings
        '
        Me.txtSettings.Location = New System.Drawing.Point(136, 128)
        Me.txtSettings.Name = "txtSettings"
        Me.txtSettings.Size = New System.Drawing.Size(656, 20)
        Me.txtSettings.TabIndex = 34
        Me.txtSettings.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\SetFiles\Settings_XML.xm" & _
            "l"
        '
        'lblSettings
        '
        Me.lblSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSettings.ForeColor = System.Drawing.Color.Navy
        Me.lblSettings.Location = New System.Drawing.Point(16, 128)
        Me.lblSettings.Name = "lblSettings"
        Me.lblSettings.Size = New System.Drawing.Size(112, 24)
        Me.lblSettings.TabIndex = 35
        Me.lblSettings.Text = "Settings XML :"
        Me.lblSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOutputType
        '
        Me.lblOutputType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputType.ForeColor = System.Drawing.Color.Navy
        Me.lblOutputType.Location = New System.Drawing.Point(24, 416)
        Me.lblOutputType.Name = "lblOutputType"
        Me.lblOutputType.Size = New System.Drawing.Size(128, 24)
        Me.lblOutputType.TabIndex = 37
        Me.lblOutputType.Text = "Output Type :"
        Me.lblOutputType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOutputType
        '
        Me.cmbOutputType.Items.AddRange(New Object() {"XML", "XMLXSL", "XMLDTD", "CSV", "DATASET", "PDF"})
        Me.cmbOutputType.Location = New System.Drawing.Point(16, 24)
        Me.cmbOutputType.Name = "cmbOutputType"
        Me.cmbOutputType.Size = New System.Drawing.Size(176, 21)
        Me.cmbOutputType.TabIndex = 38
        Me.cmbOutputType.Text = "XML"
        '
        'lblInputFile
        '
        Me.lblInputFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputFile.ForeColor = System.Drawing.Color.Navy
        Me.lblInputFile.Location = New System.Drawing.Point(16, 56)
        Me.lblInputFile.Name = "lblInputFile"
        Me.lblInputFile.Size = New System.Drawing.Size(128, 24)
        Me.lblInputFile.TabIndex = 39
        Me.lblInputFile.Text = "InputFile :"
        Me.lblInputFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInputFile
        '
        Me.txtInputFile.Location = New System.Drawing.Point(16, 80)
        Me.txtInputFile.Name = "txtInputFile"
        Me.txtInputFile.Size = New System.Drawing.Size(176, 20)
        Me.txtInputFile.TabIndex = 40
        Me.txtInputFile.Text = "*.txt"
        '
        'lblSettingUsed
        '
        Me.lblSettingUsed.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSettingUsed.ForeColor = System.Drawing.Color.Navy
        Me.lblSettingUsed.Location = New System.Drawing.Point(16, 112)
        Me.lblSettingUsed.Name = "lblSettingUsed"
        Me.lblSettingUsed.Size = New System.Drawing.Size(128, 24)
        Me.lblSettingUsed.TabIndex = 41
        Me.lblSettingUsed.Text = "Setting Used :"
        Me.lblSettingUsed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSettingUsed
        '
        Me.txtSettingUsed.Location = New System.Drawing.Point(16, 136)
        Me.txtSettingUsed.Name = "txtSettingUsed"
        Me.txtSettingUsed.Size = New System.Drawing.Size(176, 20)
        Me.txtSettingUsed.TabIndex = 42
        Me.txtSettingUsed.Text = ""
        '
        'lblOutputOptions
        '
        Me.lblOutputOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputOptions.ForeColor = System.Drawing.Color.Navy
        Me.lblOutputOptions.Location = New System.Drawing.Point(16, 168)
        Me.lblOutputOptions.Name = "lblOutputOptions"
        Me.lblOutputOptions.Size = New System.Drawing.Size(128, 24)
        Me.lblOutputOptions.TabIndex = 43
        Me.lblOutputOptions.Text = "Output Options:"
        Me.lblOutputOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOutputOptions
        '
        Me.cmbOutputOptions.Items.AddRange(New Object() {"", "Extend", "Input_File", "Save_As"})
        Me.cmbOutputOptions.Location = New System.Drawing.Point(16, 192)
        Me.cmbOutputOptions.Name = "cmbOutputOptions"
        Me.cmbOutputOptions.Size = New System.Drawing.Size(176, 21)
        Me.cmbOutputOptions.TabIndex = 44
        '
        'lblSaveAs
        '
        Me.lblSaveAs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSaveAs.ForeColor = System.Drawing.Color.Navy
        Me.lblSaveAs.Location = New System.Drawing.Point(16, 224)
        Me.lblSaveAs.Name = "lblSaveAs"
        Me.lblSaveAs.Size = New System.Drawing.Size(136, 40)
        Me.lblSaveAs.TabIndex = 45
        Me.lblSaveAs.Text = "Save As File or Table Name :"
        Me.lblSaveAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSaveAs
        '
        Me.txtSaveAs.Location = New System.Drawing.Point(16, 264)
        Me.txtSaveAs.Name = "txtSaveAs"
        Me.txtSaveAs.Size = New System.Drawing.Size(176, 20)
        Me.txtSaveAs.TabIndex = 46
        Me.txtSaveAs.Text = ""
        '
        'cmdAddLine
        '
        Me.cmdAddLine.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdAddLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLine.ForeColor = System.Drawing.Color.Navy
        Me.cmdAddLine.Location = New System.Drawing.Point(16, 296)
        Me.cmdAddLine.Name = "cmdAddLine"
        Me.cmdAddLine.Size = New System.Drawing.Size(176, 32)
        Me.cmdAddLine.TabIndex = 47
        Me.cmdAddLine.Text = "Add Batch Line"
        '
        'lblArchive
        '
        Me.lblArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArchive.ForeColor = System.Drawing.Color.Navy
        Me.lblArchive.Location = New System.Drawing.Point(16, 152)
        Me.lblArchive.Name = "lblArchive"
        Me.lblArchive.Size = New System.Drawing.Size(112, 24)
        Me.lblArchive.TabIndex = 48
        Me.lblArchive.Text = "Archive Folder:"
        Me.lblArchive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtArchive
        '
        Me.txtArchive.Location = New System.Drawing.Point(136, 152)
        Me.txtArchive.Name = "txtArchive"
        Me.txtArchive.Size = New System.Drawing.Size(656, 20)
        Me.txtArchive.TabIndex = 49
        Me.txtArchive.Text = ""
        '
        'CheckDelFiles
        '
        Me.CheckDelFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckDelFiles.ForeColor = System.Drawing.Color.Navy
        Me.CheckDelFiles.Location = New System.Drawing.Point(160, 176)
        Me.CheckDelFiles.Name = "CheckDelFiles"
        Me.CheckDelFiles.Size = New System.Drawing.Size(160, 24)
        Me.CheckDelFiles.TabIndex = 50
        Me.CheckDelFiles.Text = "Delete Input Files"
        '
        'CheckActive
        '
        Me.CheckActive.Checked = True
        Me.CheckActive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckActive.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckActive.ForeColor = System.Drawing.Color.Navy
        Me.CheckActive.Location = New System.Drawing.Point(16, 176)
        Me.CheckActive.Name = "CheckActive"
        Me.CheckActive.Size = New System.Drawing.Size(112, 24)
        Me.CheckActive.TabIndex = 51
        Me.CheckActive.Text = "Active Batch"
        '
        'lblSeq
        '
        Me.lblSeq.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeq.ForeColor = System.Drawing.Color.Navy
        Me.lblSeq.Location = New System.Drawing.Point(16, 200)
        Me.lblSeq.Name = "lblSeq"
        Me.lblSeq.Size = New System.Drawing.Size(88, 24)
        Me.lblSeq.TabIndex = 83
        Me.lblSeq.Text = "Sequence :"
        Me.lblSeq.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSeq
        '
        Me.txtSeq.Location = New System.Drawing.Point(112, 200)
        Me.txtSeq.Name = "txtSeq"
        Me.txtSeq.Size = New System.Drawing.Size(32, 20)
        Me.txtSeq.TabIndex = 82
        Me.txtSeq.Text = "1"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblOutType)
        Me.Panel1.Controls.Add(Me.lblOutputOptions)
        Me.Panel1.Controls.Add(Me.cmbOutputOptions)
        Me.Panel1.Controls.Add(Me.cmbOutputType)
        Me.Panel1.Controls.Add(Me.lblSaveAs)
        Me.Panel1.Controls.Add(Me.lblInputFile)
        Me.Panel1.Controls.Add(Me.txtSaveAs)
        Me.Panel1.Controls.Add(Me.DataGrid1)
        Me.Panel1.Controls.Add(Me.txtInputFile)
        Me.Panel1.Controls.Add(Me.cmdAddLine)
        Me.Panel1.Controls.Add(Me.lblSettingUsed)
        Me.Panel1.Controls.Add(Me.txtSettingUsed)
        Me.Panel1.Location = New System.Drawing.Point(16, 240)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(864, 352)
        Me.Panel1.TabIndex = 84
        '
        'lblOutType
        '
        Me.lblOutType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutType.ForeColor = System.Drawing.Color.Navy
        Me.lblOutType.Location = New System.Drawing.Point(16, 0)
        Me.lblOutType.Name = "lblOutType"
        Me.lblOutType.Size = New System.Drawing.Size(128, 24)
        Me.lblOutType.TabIndex = 48
        Me.lblOutType.Text = "Output Type :"
        Me.lblOutType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckDBOutput
        '
        Me.CheckDBOutput.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckDBOutput.ForeColor = System.Drawing.Color.Navy
        Me.CheckDBOutput.Location = New System.Drawing.Point(576, 208)
        Me.CheckDBOutput.Name = "CheckDBOutput"
        Me.CheckDBOutput.Size = New System.Drawing.Size(16, 24)
        Me.CheckDBOutput.TabIndex = 85
        '
        'CheckTable
        '
        Me.CheckTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckTable.ForeColor = System.Drawing.Color.Navy
        Me.CheckTable.Location = New System.Drawing.Point(576, 176)
        Me.CheckTable.Name = "CheckTable"
        Me.CheckTable.Size = New System.Drawing.Size(16, 24)
        Me.CheckTable.TabIndex = 86
        '
        'lblDbRecord
        '
        Me.lblDbRecord.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDbRecord.ForeColor = System.Drawing.Color.Navy
        Me.lblDbRecord.Location = New System.Drawing.Point(328, 208)
        Me.lblDbRecord.Name = "lblDbRecord"
        Me.lblDbRecord.Size = New System.Drawing.Size(248, 24)
        Me.lblDbRecord.TabIndex = 87
        Me.lblDbRecord.Text = "Database Record Output Connection:"
        Me.lblDbRecord.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDbTable
        '
        Me.lblDbTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDbTable.ForeColor = System.Drawing.Color.Navy
        Me.lblDbTable.Location = New System.Drawing.Point(328, 176)
        Me.lblDbTable.Name = "lblDbTable"
        Me.lblDbTable.Size = New System.Drawing.Size(240, 24)
        Me.lblDbTable.TabIndex = 88
        Me.lblDbTable.Text = "Database Table Output Connection:"
        Me.lblDbTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbDbOutput
        '
        Me.cmbDbOutput.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDbOutput.Location = New System.Drawing.Point(600, 208)
        Me.cmbDbOutput.Name = "cmbDbOutput"
        Me.cmbDbOutput.Size = New System.Drawing.Size(192, 24)
        Me.cmbDbOutput.TabIndex = 89
        '
        'cmbDbTable
        '
        Me.cmbDbTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDbTable.ItemHeight = 16
        Me.cmbDbTable.Location = New System.Drawing.Point(600, 176)
        Me.cmbDbTable.Name = "cmbDbTable"
        Me.cmbDbTable.Size = New System.Drawing.Size(192, 24)
        Me.cmbDbTable.TabIndex = 49
        '
        'CheckService
        '
        Me.CheckService.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckService.ForeColor = System.Drawing.Color.Navy
        Me.CheckService.Location = New System.Drawing.Point(160, 208)
        Me.CheckService.Name = "CheckService"
        Me.CheckService.Size = New System.Drawing.Size(160, 24)
        Me.CheckService.TabIndex = 90
        Me.CheckService.Text = "Run As Service"
        '
        'frmBatch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(896, 606)
        Me.Controls.Add(Me.CheckService)
        Me.Controls.Add(Me.cmbDbOutput)
        Me.Controls.Add(Me.lblDbTable)
        Me.Controls.Add(Me.lblDbRecord)
        Me.Controls.Add(Me.CheckTable)
        Me.Controls.Add(Me.CheckDBOutput)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblSeq)
        Me.Controls.Add(Me.txtSeq)
        Me.Controls.Add(Me.CheckActive)
        Me.Controls.Add(Me.CheckDelFiles)
        Me.Controls.Add(Me.txtArchive)
        Me.Controls.Add(Me.lblArchive)
        Me.Controls.Add(Me.lblOutputType)
        Me.Controls.Add(Me.lblSettings)
        Me.Controls.Add(Me.txtSettings)
        Me.Controls.Add(Me.lblOutputFolder)
        Me.Controls.Add(Me.lblInputFolder)
        Me.Controls.Add(Me.txtOutputFolder)
        Me.Controls.Add(Me.txtInputFolder)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblBatch)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Controls.Add(Me.cmbListVal)
        Me.Controls.Add(Me.cmbDbTable)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBatch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Batch"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
