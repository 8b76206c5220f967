Partial Class frmStart
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Private components As System.ComponentModel.IContainer
    Public WithEvents lblSelectedFile As System.Windows.Forms.Label
    Friend WithEvents lblDorvaDex As System.Windows.Forms.Label
    Public WithEvents cmbTitles As System.Windows.Forms.ComboBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents CommonDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
    Friend WithEvents lblReportSettings As System.Windows.Forms.Label
    Friend WithEvents imgFSI As System.Windows.Forms.PictureBox
    Public WithEvents cmdWord As System.Windows.Forms.Button
    Public WithEvents cmdExcelCr As System.Windows.Forms.Button
    Public WithEvents cmdPDF As System.Windows.Forms.Button
    Public WithEvents cmdXMLandXSLT As System.Windows.Forms.Button
    Public WithEvents cmdXMLOutput As System.Windows.Forms.Button
    Public WithEvents cmdHTML As System.Windows.Forms.Button
    Public WithEvents cmdProcess As System.Windows.Forms.Button
    Public WithEvents cmdViewTextFile As System.Windows.Forms.Button
    Friend WithEvents lblFSIVersion As System.Windows.Forms.Label
    Friend WithEvents lblSharedPath As System.Windows.Forms.Label
    Friend WithEvents lblCRFolder As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmStart))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbTitles = New System.Windows.Forms.ComboBox
        Me.lblSelectedFile = New System.Windows.Forms.Label
        Me.lblDorvaDex = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.CommonDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.lblComment = New System.Windows.Forms.Label
        Me.MainMenu2 = New System.Windows.Forms.MainMenu
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSharedPath = New System.Windows.Forms.Label
        Me.lblCRFolder = New System.Windows.Forms.Label
        Me.lblReportSettings = New System.Windows.Forms.Label
        Me.cmdOpenFile = New System.Windows.Forms.Button
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.imgFSI = New System.Windows.Forms.PictureBox
        Me.cmdWord = New System.Windows.Forms.Button
        Me.cmdExcelCr = New System.Windows.Forms.Button
        Me.cmdPDF = New System.Windows.Forms.Button
        Me.cmdXMLandXSLT = New System.Windows.Forms.Button
        Me.cmdXMLOutput = New System.Windows.Forms.Button
        Me.cmdHTML = New System.Windows.Forms.Button
        Me.cmdProcess = New System.Windows.Forms.Button
        Me.cmdViewTextFile = New System.Windows.Forms.Button
        Me.lblFSIVersion = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbTitles
        '
        Me.cmbTitles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTitles.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmbTitles.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbTitles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTitles.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTitles.ForeColor = System.Drawing.Color.Navy
        Me.cmbTitles.Location = New System.Drawing.Point(200, 48)
        Me.cmbTitles.Name = "cmbTitles"
        Me.cmbTitles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbTitles.Size = New System.Drawing.Size(424, 23)
        Me.cmbTitles.TabIndex = 3
        '
        'lblSelectedFile
        '
        Me.lblSelectedFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectedFile.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectedFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectedFile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedFile.ForeColor = System.Drawing.Color.Navy
        Me.lblSelectedFile.Location = New System.Drawing.Point(208, 8)
        Me.lblSelectedFile.Name = "lblSelectedFile"
        Me.lblSelectedFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectedFile.Size = New System.Drawing.Size(472, 64)
        Me.lblSelectedFile.TabIndex = 5
        '
        'lblDorvaDex
        '
        Me.lblDorvaDex.Font = New System.Drawing.Font("Arial", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDorvaDex.ForeColor = System.Drawing.Color.Navy
        Me.lblDorvaDex.Location = New System.Drawing.Point(296, 8)
        Me.lblDorvaDex.Name = "lblDorvaDex"
        Me.lblDorvaDex.Size = New System.Drawing.Size(312, 24)
        Me.lblDorvaDex.TabIndex = 14
        Me.lblDorvaDex.Text = "ZenneNor"
        Me.lblDorvaDex.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.LinkColor = System.Drawing.Color.Blue
        Me.LinkLabel1.Location = New System.Drawing.Point(24, 104)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(152, 24)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.reportco.example"
        '
        'lblComment
        '
        Me.lblComment.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComment.ForeColor = System.Drawing.Color.Navy
        Me.lblComment.Location = New System.Drawing.Point(256, 72)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(448, 40)
        Me.lblComment.TabIndex = 20
        Me.lblComment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "C:\HelpFiles\Dorvitia Stream Help\Dorvitia Stream Reports Help.chm"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.Controls.Add(Me.lblSharedPath)
        Me.Panel1.Controls.Add(Me.lblCRFolder)
        Me.Panel1.Controls.Add(Me.lblReportSettings)
        Me.Panel1.Controls.Add(Me.cmdOpenFile)
        Me.Panel1.Controls.Add(Me.cmbTitles)
        Me.Panel1.Controls.Add(Me.lblSelectedFile)
        Me.Panel1.Location = New System.Drawing.Point(16, 120)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 112)
        Me.Panel1.TabIndex = 22
        '
        'lblSharedPath
        '
        Me.lblSharedPath.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSharedPath.ForeColor = System.Drawing.Color.Navy
        Me.lblSharedPath.Location = New System.Drawing.Point(200, 80)
        Me.lblSharedPath.Name = "lblSharedPath"
        Me.lblSharedPath.Size = New System.Drawing.Size(520, 16)
        Me.lblSharedPath.TabIndex = 40
        '
        'lblCRFolder
        '
        Me.lblCRFolder.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCRFolder.ForeColor = System.Drawing.Color.Navy
        Me.lblCRFolder.Location = New System.Drawing.Point(56, 80)
        Me.lblCRFolder.Name = "lblCRFolder"
        Me.lblCRFolder.Size = New System.Drawing.Size(128, 24)
        Me.lblCRFolder.TabIndex = 39
        Me.lblCRFolder.Text = "Shared Folder"
        '
        'lblReportSettings
        '
        Me.lblReportSettings.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportSettings.ForeColor = System.Drawing.Color.Navy
        Me.lblReportSettings.Location = New System.Drawing.Point(56, 48)
        Me.lblReportSettings.Name = "lblReportSettings"
        Me.lblReportSettings.Size = New System.Drawing.Size(128, 24)
        Me.lblReportSettings.TabIndex = 9
        Me.lblReportSettings.Text = "Report Settings"
        '
        'cmdOpenFile
        '
        Me.cmdOpenFile.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdOpenFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpenFile.ForeColor = System.Drawing.Color.White
        Me.cmdOpenFile.Image = CType(resources.GetObject("cmdOpenFile.Image"), System.Drawing.Image)
        Me.cmdOpenFile.Location = New System.Drawing.Point(16, 8)
        Me.cmdOpenFile.Name = "cmdOpenFile"
        Me.cmdOpenFile.Size = New System.Drawing.Size(144, 32)
        Me.cmdOpenFile.TabIndex = 8
        Me.cmdOpenFile.Text = "Select a text report"
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(0, 8)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(248, 96)
        Me.PictureBox6.TabIndex = 34
        Me.PictureBox6.TabStop = False
        '
        'imgFSI
        '
        Me.imgFSI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgFSI.Image = CType(resources.GetObject("imgFSI.Image"), System.Drawing.Image)
        Me.imgFSI.Location = New System.Drawing.Point(16, 248)
        Me.imgFSI.Name = "imgFSI"
        Me.imgFSI.Size = New System.Drawing.Size(768, 456)
        Me.imgFSI.TabIndex = 35
        Me.imgFSI.TabStop = False
        '
        'cmdWord
        '
        Me.cmdWord.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWord.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWord.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdWord.ForeColor = System.Drawing.Color.White
        Me.cmdWord.Image = CType(resources.GetObject("cmdWord.Image"), System.Drawing.Image)
        Me.cmdWord.Location = New System.Drawing.Point(32, 528)
        Me.cmdWord.Name = "cmdWord"
        Me.cmdWord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdWord.Size = New System.Drawing.Size(144, 32)
        Me.cmdWord.TabIndex = 44
        Me.cmdWord.Text = "MS Word"
        '
        'cmdExcelCr
        '
        Me.cmdExcelCr.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdExcelCr.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExcelCr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExcelCr.ForeColor = System.Drawing.Color.White
        Me.cmdExcelCr.Image = CType(resources.GetObject("cmdExcelCr.Image"), System.Drawing.Image)
        Me.cmdExcelCr.Location = New System.Drawing.Point(32, 488)
        Me.cmdExcelCr.Name = "cmdExcelCr"
        Me.cmdExcelCr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExcelCr.Size = New System.Drawing.Size(144, 32)
        Me.cmdExcelCr.TabIndex = 43
        Me.cmdExcelCr.Text = "MS Excel"
        '
        'cmdPDF
        '
        Me.cmdPDF.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdPDF.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPDF.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPDF.ForeColor = System.Drawing.Color.White
        Me.cmdPDF.Image = CType(resources.GetObject("cmdPDF.Image"), System.Drawing.Image)
        Me.cmdPDF.Location = New System.Drawing.Point(32, 448)
        Me.cmdPDF.Name = "cmdPDF"
        Me.cmdPDF.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPDF.Size = New System.Drawing.Size(144, 32)
        Me.cmdPDF.TabIndex = 42
        Me.cmdPDF.Text = "PDF"
        '
        'cmdXMLandXSLT
        '
        Me.cmdXMLandXSLT.BackColor = System.Drawing.Color.White
        Me.cmdXMLandXSLT.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdXMLandXSLT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdXMLandXSLT.ForeColor = System.Drawing.Color.White
        Me.cmdXMLandXSLT.Image = CType(resources.GetObject("cmdXMLandXSLT.Image"), System.Drawing.Image)
        Me.cmdXMLandXSLT.Location = New System.Drawing.Point(32, 328)
        Me.cmdXMLandXSLT.Name = "cmdXMLandXSLT"
        Me.cmdXMLandXSLT.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdXMLandXSLT.Size = New System.Drawing.Size(144, 32)
        Me.cmdXMLandXSLT.TabIndex = 41
        Me.cmdXMLandXSLT.Text = "XML - Style Sheets"
        '
        'cmdXMLOutput
        '
        Me.cmdXMLOutput.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdXMLOutput.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdXMLOutput.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdXMLOutput.ForeColor = System.Drawing.Color.White
        Me.cmdXMLOutput.Image = CType(resources.GetObject("cmdXMLOutput.Image"), System.Drawing.Image)
        Me.cmdXMLOutput.Location = New System.Drawing.Point(32, 408)
        Me.cmdXMLOutput.Name = "cmdXMLOutput"
        Me.cmdXMLOutput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdXMLOutput.Size = New System.Drawing.Size(144, 32)
        Me.cmdXMLOutput.TabIndex = 40
        Me.cmdXMLOutput.Text = "XML"
        '
        'cmdHTML
        '
        Me.cmdHTML.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdHTML.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHTML.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHTML.ForeColor = System.Drawing.Color.White
        Me.cmdHTML.Image = CType(resources.GetObject("cmdHTML.Image"), System.Drawing.Image)
        Me.cmdHTML.Location = New System.Drawing.Point(32, 368)
        Me.cmdHTML.Name = "cmdHTML"
        Me.cmdHTML.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHTML.Size = New System.Drawing.Size(144, 32)
        Me.cmdHTML.TabIndex = 39
        Me.cmdHTML.Text = "HTML"
        '
        'cmdProcess
        '
        Me.cmdProcess.BackColor = System.Drawing.Color.White
        Me.cmdProcess.BackgroundImage = CType(resources.GetObject("cmdProcess.BackgroundImage"), System.Drawing.Image)
        Me.cmdProcess.CausesValidation = False
        Me.cmdProcess.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdProcess.Enabled = False
        Me.cmdProcess.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProcess.ForeColor = System.Drawing.Color.White
        Me.cmdProcess.Image = CType(resources.GetObject("cmdProcess.Image"), System.Drawing.Image)
        Me.cmdProcess.Location = New System.Drawing.Point(32, 288)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdProcess.Size = New System.Drawing.Size(144, 32)
        Me.cmdProcess.TabIndex = 38
        Me.cmdProcess.Text = "CSV Excel"
        '
        'cmdViewTextFile
        '
        Me.cmdViewTextFile.BackColor = System.Drawing.Color.White
        Me.cmdViewTextFile.BackgroundImage = CType(resources.GetObject("cmdViewTextFile.BackgroundImage"), System.Drawing.Image)
        Me.cmdViewTextFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdViewTextFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdViewTextFile.ForeColor = System.Drawing.Color.White
        Me.cmdViewTextFile.Image = CType(resources.GetObject("cmdViewTextFile.Image"), System.Drawing.Image)
        Me.cmdViewTextFile.Location = New System.Drawing.Point(32, 248)
        Me.cmdViewTextFile.Name = "cmdViewTextFile"
        Me.cmdViewTextFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdViewTextFile.Size = New System.Drawing.Size(144, 32)
        Me.cmdViewTextFile.TabIndex = 37
        Me.cmdViewTextFile.Text = "Text "
        '
        'lblFSIVersion
        '
        Me.lblFSIVersion.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFSIVersion.ForeColor = System.Drawing.Color.Navy
        Me.lblFSIVersion.Location = New System.Drawing.Point(280, 40)
        Me.lblFSIVersion.Name = "lblFSIVersion"
        Me.lblFSIVersion.Size = New System.Drawing.Size(352, 24)
        Me.lblFSIVersion.TabIndex = 45
        Me.lblFSIVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmStart
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(848, 726)
        Me.Controls.Add(Me.lblFSIVersion)
        Me.Controls.Add(Me.cmdWord)
        Me.Controls.Add(Me.cmdExcelCr)
        Me.Controls.Add(Me.cmdPDF)
        Me.Controls.Add(Me.cmdXMLandXSLT)
        Me.Controls.Add(Me.cmdXMLOutput)
        Me.Controls.Add(Me.cmdHTML)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.cmdViewTextFile)
        Me.Controls.Add(Me.imgFSI)
        Me.Controls.Add(Me.PictureBox6)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblDorvaDex)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(500, 500)
        Me.Menu = Me.MainMenu2
        Me.Name = "frmStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
