<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegional
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnSave As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtXSLTPath As System.Windows.Forms.TextBox
    Friend WithEvents lblXSLTPath As System.Windows.Forms.Label
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Friend WithEvents txtCSV As System.Windows.Forms.TextBox
    Friend WithEvents lblCSV As System.Windows.Forms.Label
    Friend WithEvents lblCSVOptions As System.Windows.Forms.Label
    Friend WithEvents lblSlash As System.Windows.Forms.Label
    Friend WithEvents lbldot As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents txtDecimal As System.Windows.Forms.TextBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblDecimal As System.Windows.Forms.Label
    Friend WithEvents lblRegional As System.Windows.Forms.Label
    Friend WithEvents txtDTD As System.Windows.Forms.TextBox
    Friend WithEvents lblDTD As System.Windows.Forms.Label
    Friend WithEvents txtCreateLog As System.Windows.Forms.TextBox
    Friend WithEvents lblCreateLog As System.Windows.Forms.Label
    Friend WithEvents txtCrystal As System.Windows.Forms.TextBox
    Friend WithEvents lblCrystal As System.Windows.Forms.Label
    Friend WithEvents txtDatagridRows As System.Windows.Forms.TextBox
    Friend WithEvents lblDatagrid_Rows As System.Windows.Forms.Label
    Friend WithEvents txtEncoding As System.Windows.Forms.TextBox
    Friend WithEvents lblEncoding As System.Windows.Forms.Label
    Friend WithEvents txtRealTime As System.Windows.Forms.TextBox
    Friend WithEvents lblRealTime As System.Windows.Forms.Label
    Friend WithEvents txtCsvSep As System.Windows.Forms.TextBox
    Friend WithEvents lblCsvSep As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmRegional))
        Me.btnSave = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.txtXSLTPath = New System.Windows.Forms.TextBox
        Me.lblXSLTPath = New System.Windows.Forms.Label
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.txtCSV = New System.Windows.Forms.TextBox
        Me.lblCSV = New System.Windows.Forms.Label
        Me.lblCSVOptions = New System.Windows.Forms.Label
        Me.lblSlash = New System.Windows.Forms.Label
        Me.lbldot = New System.Windows.Forms.Label
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.txtDecimal = New System.Windows.Forms.TextBox
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblDecimal = New System.Windows.Forms.Label
        Me.lblRegional = New System.Windows.Forms.Label
        Me.txtDTD = New System.Windows.Forms.TextBox
        Me.lblDTD = New System.Windows.Forms.Label
        Me.txtCreateLog = New System.Windows.Forms.TextBox
        Me.lblCreateLog = New System.Windows.Forms.Label
        Me.txtCrystal = New System.Windows.Forms.TextBox
        Me.lblCrystal = New System.Windows.Forms.Label
        Me.txtDatagridRows = New System.Windows.Forms.TextBox
        Me.lblDatagrid_Rows = New System.Windows.Forms.Label
        Me.txtEncoding = New System.Windows.Forms.TextBox
        Me.lblEncoding = New System.Windows.Forms.Label
        Me.txtRealTime = New System.Windows.Forms.TextBox
        Me.lblRealTime = New System.Windows.Forms.Label
        Me.txtCsvSep = New System.Windows.Forms.TextBox
        Me.lblCsvSep = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.Gainsboro
        Me.btnSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.Navy
        Me.btnSave.Location = New System.Drawing.Point(584, 416)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(80, 24)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Save"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.Color.Navy
        Me.cmdClose.Location = New System.Drawing.Point(8, 8)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(56, 32)
        Me.cmdClose.TabIndex = 23
        Me.cmdClose.Text = "Close"
        '
        'txtXSLTPath
        '
        Me.txtXSLTPath.BackColor = System.Drawing.Color.White
        Me.txtXSLTPath.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtXSLTPath.Location = New System.Drawing.Point(16, 328)
        Me.txtXSLTPath.Name = "txtXSLTPath"
        Me.txtXSLTPath.Size = New System.Drawing.Size(648, 20)
        Me.txtXSLTPath.TabIndex = 53
        Me.txtXSLTPath.Text = "C:\Program Files\Dorvitia Stream\ZenneNor\XMLOutput\XSLT"
        '
        'lblXSLTPath
        '
        Me.lblXSLTPath.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXSLTPath.ForeColor = System.Drawing.Color.Navy
        Me.lblXSLTPath.Location = New System.Drawing.Point(16, 304)
        Me.lblXSLTPath.Name = "lblXSLTPath"
        Me.lblXSLTPath.Size = New System.Drawing.Size(176, 24)
        Me.lblXSLTPath.TabIndex = 52
        Me.lblXSLTPath.Text = "Runtime XSLT Path:"
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(232, 16)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(144, 24)
        Me.lblFormTitle.TabIndex = 51
        Me.lblFormTitle.Text = "Options"
        '
        'txtCSV
        '
        Me.txtCSV.BackColor = System.Drawing.Color.White
        Me.txtCSV.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCSV.Location = New System.Drawing.Point(240, 184)
        Me.txtCSV.Name = "txtCSV"
        Me.txtCSV.Size = New System.Drawing.Size(40, 22)
        Me.txtCSV.TabIndex = 50
        Me.txtCSV.Text = ""
        Me.txtCSV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCSV
        '
        Me.lblCSV.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCSV.ForeColor = System.Drawing.Color.Navy
        Me.lblCSV.Location = New System.Drawing.Point(80, 176)
        Me.lblCSV.Name = "lblCSV"
        Me.lblCSV.Size = New System.Drawing.Size(152, 32)
        Me.lblCSV.TabIndex = 49
        Me.lblCSV.Text = "Apostrophe for leading zeroes (yes/no):"
        '
        'lblCSVOptions
        '
        Me.lblCSVOptions.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCSVOptions.ForeColor = System.Drawing.Color.Navy
        Me.lblCSVOptions.Location = New System.Drawing.Point(16, 128)
        Me.lblCSVOptions.Name = "lblCSVOptions"
        Me.lblCSVOptions.Size = New System.Drawing.Size(144, 24)
        Me.lblCSVOptions.TabIndex = 48
        Me.lblCSVOptions.Text = "CSV Options:"
        '
        'lblSlash
        '
        Me.lblSlash.Location = New System.Drawing.Point(296, 112)
        Me.lblSlash.Name = "lblSlash"
        Me.lblSlash.Size = New System.Drawing.Size(120, 24)
        Me.lblSlash.TabIndex = 47
        '
        'lbldot
        '
        Me.lbldot.Location = New System.Drawing.Point(296, 80)
        Me.lbldot.Name = "lbldot"
        Me.lbldot.Size = New System.Drawing.Size(120, 24)
        Me.lbldot.TabIndex = 46
        '
        'txtDate
        '
        Me.txtDate.BackColor = System.Drawing.Color.White
        Me.txtDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDate.Location = New System.Drawing.Point(240, 104)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(40, 22)
        Me.txtDate.TabIndex = 45
        Me.txtDate.Text = ""
        Me.txtDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDecimal
        '
        Me.txtDecimal.BackColor = System.Drawing.Color.White
        Me.txtDecimal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDecimal.Location = New System.Drawing.Point(240, 72)
        Me.txtDecimal.Name = "txtDecimal"
        Me.txtDecimal.Size = New System.Drawing.Size(40, 22)
        Me.txtDecimal.TabIndex = 44
        Me.txtDecimal.Text = ""
        Me.txtDecimal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.ForeColor = System.Drawing.Color.Navy
        Me.lblDate.Location = New System.Drawing.Point(80, 104)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(128, 24)
        Me.lblDate.TabIndex = 43
        Me.lblDate.Text = "Date Separator:"
        '
        'lblDecimal
        '
        Me.lblDecimal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDecimal.ForeColor = System.Drawing.Color.Navy
        Me.lblDecimal.Location = New System.Drawing.Point(80, 72)
        Me.lblDecimal.Name = "lblDecimal"
        Me.lblDecimal.Size = New System.Drawing.Size(128, 24)
        Me.lblDecimal.TabIndex = 42
        Me.lblDecimal.Text = "Decimal Separator:"
        '
        'lblRegional
        '
        Me.lblRegional.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegional.ForeColor = System.Drawing.Color.Navy
        Me.lblRegional.Location = New System.Drawing.Point(16, 48)
        Me.lblRegional.Name = "lblRegional"
        Me.lblRegional.Size = New System.Drawing.Size(160, 24)
        Me.lblRegional.TabIndex = 41
        Me.lblRegional.Text = "Regional Options:"
        '
        'txtDTD
        '
        Me.txtDTD.BackColor = System.Drawing.Color.White
        Me.txtDTD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDTD.Location = New System.Drawing.Point(240, 224)
        Me.txtDTD.Name = "txtDTD"
        Me.txtDTD.Size = New System.Drawing.Size(40, 22)
        Me.txtDTD.TabIndex = 56
        Me.txtDTD.Text = ""
        Me.txtDTD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDTD
        '
        Me.lblDTD.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDTD.ForeColor = System.Drawing.Color.Navy
        Me.lblDTD.Location = New System.Drawing.Point(16, 232)
        Me.lblDTD.Name = "lblDTD"
        Me.lblDTD.Size = New System.Drawing.Size(200, 24)
        Me.lblDTD.TabIndex = 54
        Me.lblDTD.Text = "Create DTD for XML file:"
        '
        'txtCreateLog
        '
        Me.txtCreateLog.BackColor = System.Drawing.Color.White
        Me.txtCreateLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCreateLog.Location = New System.Drawing.Point(240, 264)
        Me.txtCreateLog.Name = "txtCreateLog"
        Me.txtCreateLog.Size = New System.Drawing.Size(40, 22)
        Me.txtCreateLog.TabIndex = 58
        Me.txtCreateLog.Text = "no"
        Me.txtCreateLog.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCreateLog
        '
        Me.lblCreateLog.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCreateLog.ForeColor = System.Drawing.Color.Navy
        Me.lblCreateLog.Location = New System.Drawing.Point(16, 264)
        Me.lblCreateLog.Name = "lblCreateLog"
        Me.lblCreateLog.Size = New System.Drawing.Size(176, 24)
        Me.lblCreateLog.TabIndex = 57
        Me.lblCreateLog.Text = "Generate Activity Log"
        '
        'txtCrystal
        '
        Me.txtCrystal.BackColor = System.Drawing.Color.White
        Me.txtCrystal.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCrystal.Location = New System.Drawing.Point(16, 384)
        Me.txtCrystal.Name = "txtCrystal"
        Me.txtCrystal.Size = New System.Drawing.Size(648, 20)
        Me.txtCrystal.TabIndex = 60
        Me.txtCrystal.Text = "C:\FSI"
        '
        'lblCrystal
        '
        Me.lblCrystal.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCrystal.ForeColor = System.Drawing.Color.Navy
        Me.lblCrystal.Location = New System.Drawing.Point(16, 360)
        Me.lblCrystal.Name = "lblCrystal"
        Me.lblCrystal.Size = New System.Drawing.Size(312, 24)
        Me.lblCrystal.TabIndex = 59
        Me.lblCrystal.Text = "Shared Folder"
        '
        'txtDatagridRows
        '
        Me.txtDatagridRows.BackColor = System.Drawing.Color.White
        Me.txtDatagridRows.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatagridRows.Location = New System.Drawing.Point(600, 192)
        Me.txtDatagridRows.Name = "txtDatagridRows"
        Me.txtDatagridRows.Size = New System.Drawing.Size(48, 22)
        Me.txtDatagridRows.TabIndex = 62
        Me.txtDatagridRows.Text = "150"
        Me.txtDatagridRows.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDatagrid_Rows
        '
        Me.lblDatagrid_Rows.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatagrid_Rows.ForeColor = System.Drawing.Color.Navy
        Me.lblDatagrid_Rows.Location = New System.Drawing.Point(344, 192)
        Me.lblDatagrid_Rows.Name = "lblDatagrid_Rows"
        Me.lblDatagrid_Rows.Size = New System.Drawing.Size(240, 24)
        Me.lblDatagrid_Rows.TabIndex = 61
        Me.lblDatagrid_Rows.Text = "Number of Rows in Datagrid"
        '
        'txtEncoding
        '
        Me.txtEncoding.BackColor = System.Drawing.Color.White
        Me.txtEncoding.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEncoding.Location = New System.Drawing.Point(448, 224)
        Me.txtEncoding.Name = "txtEncoding"
        Me.txtEncoding.Size = New System.Drawing.Size(200, 22)
        Me.txtEncoding.TabIndex = 64
        Me.txtEncoding.Text = ""
        '
        'lblEncoding
        '
        Me.lblEncoding.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEncoding.ForeColor = System.Drawing.Color.Navy
        Me.lblEncoding.Location = New System.Drawing.Point(344, 224)
        Me.lblEncoding.Name = "lblEncoding"
        Me.lblEncoding.Size = New System.Drawing.Size(88, 24)
        Me.lblEncoding.TabIndex = 63
        Me.lblEncoding.Text = "Encoding"
        '
        'txtRealTime
        '
        Me.txtRealTime.BackColor = System.Drawing.Color.White
        Me.txtRealTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRealTime.Location = New System.Drawing.Point(600, 256)
        Me.txtRealTime.Name = "txtRealTime"
        Me.txtRealTime.Size = New System.Drawing.Size(48, 22)
        Me.txtRealTime.TabIndex = 66
        Me.txtRealTime.Text = "no"
        Me.txtRealTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblRealTime
        '
        Me.lblRealTime.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRealTime.ForeColor = System.Drawing.Color.Navy
        Me.lblRealTime.Location = New System.Drawing.Point(344, 256)
        Me.lblRealTime.Name = "lblRealTime"
        Me.lblRealTime.Size = New System.Drawing.Size(240, 24)
        Me.lblRealTime.TabIndex = 65
        Me.lblRealTime.Text = "Real Time Processing"
        '
        'txtCsvSep
        '
        Me.txtCsvSep.BackColor = System.Drawing.Color.White
        Me.txtCsvSep.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCsvSep.Location = New System.Drawing.Point(240, 152)
        Me.txtCsvSep.Name = "txtCsvSep"
        Me.txtCsvSep.Size = New System.Drawing.Size(40, 22)
        Me.txtCsvSep.TabIndex = 68
        Me.txtCsvSep.Text = ","
        Me.txtCsvSep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCsvSep
        '
        Me.lblCsvSep.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCsvSep.ForeColor = System.Drawing.Color.Navy
        Me.lblCsvSep.Location = New System.Drawing.Point(80, 152)
        Me.lblCsvSep.Name = "lblCsvSep"
        Me.lblCsvSep.Size = New System.Drawing.Size(128, 24)
        Me.lblCsvSep.TabIndex = 67
        Me.lblCsvSep.Text = "CSV Separator:"
        '
        'frmRegional
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(680, 454)
        Me.Controls.Add(Me.txtCsvSep)
        Me.Controls.Add(Me.lblCsvSep)
        Me.Controls.Add(Me.txtRealTime)
        Me.Controls.Add(Me.lblRealTime)
        Me.Controls.Add(Me.txtEncoding)
        Me.Controls.Add(Me.lblEncoding)
        Me.Controls.Add(Me.txtDatagridRows)
        Me.Controls.Add(Me.lblDatagrid_Rows)
        Me.Controls.Add(Me.txtCrystal)
        Me.Controls.Add(Me.lblCrystal)
        Me.Controls.Add(Me.txtCreateLog)
        Me.Controls.Add(Me.lblCreateLog)
        Me.Controls.Add(Me.txtDTD)
        Me.Controls.Add(Me.lblDTD)
        Me.Controls.Add(Me.txtXSLTPath)
        Me.Controls.Add(Me.lblXSLTPath)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Controls.Add(Me.txtCSV)
        Me.Controls.Add(Me.lblCSV)
        Me.Controls.Add(Me.lblCSVOptions)
        Me.Controls.Add(Me.lblSlash)
        Me.Controls.Add(Me.lbldot)
        Me.Controls.Add(Me.txtDate)
        Me.Controls.Add(Me.txtDecimal)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblDecimal)
        Me.Controls.Add(Me.lblRegional)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmRegional"
        Me.Text = "Options"
        Me.ResumeLayout(False)

    End Sub

End Class
