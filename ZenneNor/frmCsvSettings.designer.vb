<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmCsvSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

    End Sub


    'Required by the Windows Form designer
    Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code "
    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCsvSettings))
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.cmdSaveSettings = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.Grid1 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
        Me.txtCSVTitle = New System.Windows.Forms.TextBox
        Me.lblCSVTitle = New System.Windows.Forms.Label
        Me.txtTextSelection = New System.Windows.Forms.TextBox
        Me.lblFileType = New System.Windows.Forms.Label
        Me.cmbDelimiter = New System.Windows.Forms.ComboBox
        Me.cmdChangeOrder = New System.Windows.Forms.Button
        Me.cmdViewCSV = New System.Windows.Forms.Button
        Me.cmdCSV_XML = New System.Windows.Forms.Button
        Me.cmdCSV_HTML = New System.Windows.Forms.Button
        Me.cmdCSV_XMLXSL = New System.Windows.Forms.Button
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.cmdAddFields = New System.Windows.Forms.Button
        Me.cmdSearchCriteria = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblNbr1 = New System.Windows.Forms.Label
        Me.lblNbr2 = New System.Windows.Forms.Label
        Me.lblNbr3 = New System.Windows.Forms.Label
        Me.lblNbr4 = New System.Windows.Forms.Label
        Me.lblNbr5 = New System.Windows.Forms.Label
        Me.lblNbr6 = New System.Windows.Forms.Label
        Me.lblNbr7 = New System.Windows.Forms.Label
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(200, 8)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(568, 24)
        Me.lblFormTitle.TabIndex = 21
        Me.lblFormTitle.Text = "CSV and Delimited files Transformation Settings"
        '
        'cmdSaveSettings
        '
        Me.cmdSaveSettings.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSaveSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSaveSettings.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveSettings.ForeColor = System.Drawing.Color.Navy
        Me.cmdSaveSettings.Location = New System.Drawing.Point(40, 224)
        Me.cmdSaveSettings.Name = "cmdSaveSettings"
        Me.cmdSaveSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSaveSettings.Size = New System.Drawing.Size(152, 32)
        Me.cmdSaveSettings.TabIndex = 14
        Me.cmdSaveSettings.Text = "Save Settings"
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.Color.Navy
        Me.cmdAdd.Location = New System.Drawing.Point(40, 184)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(152, 32)
        Me.cmdAdd.TabIndex = 13
        Me.cmdAdd.Text = "Validate  Settings"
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
        Me.cmdClose.Size = New System.Drawing.Size(72, 32)
        Me.cmdClose.TabIndex = 16
        Me.cmdClose.Text = "Close"
        '
        'Grid1
        '
        Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.Location = New System.Drawing.Point(16, 320)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.OcxState = CType(resources.GetObject("Grid1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.Grid1.Size = New System.Drawing.Size(904, 304)
        Me.Grid1.TabIndex = 22
        '
        'txtCSVTitle
        '
        Me.txtCSVTitle.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCSVTitle.Location = New System.Drawing.Point(200, 56)
        Me.txtCSVTitle.Name = "txtCSVTitle"
        Me.txtCSVTitle.Size = New System.Drawing.Size(312, 22)
        Me.txtCSVTitle.TabIndex = 23
        Me.txtCSVTitle.Text = ""
        '
        'lblCSVTitle
        '
        Me.lblCSVTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCSVTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblCSVTitle.Location = New System.Drawing.Point(48, 56)
        Me.lblCSVTitle.Name = "lblCSVTitle"
        Me.lblCSVTitle.Size = New System.Drawing.Size(104, 24)
        Me.lblCSVTitle.TabIndex = 24
        Me.lblCSVTitle.Text = "Title:"
        Me.lblCSVTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTextSelection
        '
        Me.txtTextSelection.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTextSelection.Location = New System.Drawing.Point(200, 120)
        Me.txtTextSelection.Name = "txtTextSelection"
        Me.txtTextSelection.Size = New System.Drawing.Size(728, 22)
        Me.txtTextSelection.TabIndex = 25
        Me.txtTextSelection.Text = ""
        '
        'lblFileType
        '
        Me.lblFileType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileType.ForeColor = System.Drawing.Color.Navy
        Me.lblFileType.Location = New System.Drawing.Point(48, 88)
        Me.lblFileType.Name = "lblFileType"
        Me.lblFileType.Size = New System.Drawing.Size(104, 24)
        Me.lblFileType.TabIndex = 28
        Me.lblFileType.Text = "Delimiter:"
        Me.lblFileType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbDelimiter
        '
        Me.cmbDelimiter.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDelimiter.Items.AddRange(New Object() {"Comma", "Space", "Semicolon", "Tab"})
        Me.cmbDelimiter.Location = New System.Drawing.Point(200, 88)
        Me.cmbDelimiter.Name = "cmbDelimiter"
        Me.cmbDelimiter.Size = New System.Drawing.Size(152, 23)
        Me.cmbDelimiter.TabIndex = 29
        '
        'cmdChangeOrder
        '
        Me.cmdChangeOrder.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdChangeOrder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdChangeOrder.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChangeOrder.ForeColor = System.Drawing.Color.Navy
        Me.cmdChangeOrder.Location = New System.Drawing.Point(200, 184)
        Me.cmdChangeOrder.Name = "cmdChangeOrder"
        Me.cmdChangeOrder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdChangeOrder.Size = New System.Drawing.Size(152, 32)
        Me.cmdChangeOrder.TabIndex = 30
        Me.cmdChangeOrder.Text = "Change Fields Order"
        '
        'cmdViewCSV
        '
        Me.cmdViewCSV.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdViewCSV.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdViewCSV.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdViewCSV.ForeColor = System.Drawing.Color.Navy
        Me.cmdViewCSV.Location = New System.Drawing.Point(160, 8)
        Me.cmdViewCSV.Name = "cmdViewCSV"
        Me.cmdViewCSV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdViewCSV.Size = New System.Drawing.Size(152, 32)
        Me.cmdViewCSV.TabIndex = 31
        Me.cmdViewCSV.Text = "View CSV"
        '
        'cmdCSV_XML
        '
        Me.cmdCSV_XML.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdCSV_XML.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCSV_XML.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCSV_XML.ForeColor = System.Drawing.Color.Navy
        Me.cmdCSV_XML.Location = New System.Drawing.Point(480, 8)
        Me.cmdCSV_XML.Name = "cmdCSV_XML"
        Me.cmdCSV_XML.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCSV_XML.Size = New System.Drawing.Size(152, 32)
        Me.cmdCSV_XML.TabIndex = 32
        Me.cmdCSV_XML.Text = "View XML"
        '
        'cmdCSV_HTML
        '
        Me.cmdCSV_HTML.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdCSV_HTML.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCSV_HTML.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCSV_HTML.ForeColor = System.Drawing.Color.Navy
        Me.cmdCSV_HTML.Location = New System.Drawing.Point(320, 8)
        Me.cmdCSV_HTML.Name = "cmdCSV_HTML"
        Me.cmdCSV_HTML.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCSV_HTML.Size = New System.Drawing.Size(152, 32)
        Me.cmdCSV_HTML.TabIndex = 33
        Me.cmdCSV_HTML.Text = "View HTML"
        '
        'cmdCSV_XMLXSL
        '
        Me.cmdCSV_XMLXSL.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdCSV_XMLXSL.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCSV_XMLXSL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCSV_XMLXSL.ForeColor = System.Drawing.Color.Navy
        Me.cmdCSV_XMLXSL.Location = New System.Drawing.Point(640, 8)
        Me.cmdCSV_XMLXSL.Name = "cmdCSV_XMLXSL"
        Me.cmdCSV_XMLXSL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCSV_XMLXSL.Size = New System.Drawing.Size(152, 32)
        Me.cmdCSV_XMLXSL.TabIndex = 34
        Me.cmdCSV_XMLXSL.Text = "View XML + XSL"
        '
        'txtSearch
        '
        Me.txtSearch.Enabled = False
        Me.txtSearch.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.Location = New System.Drawing.Point(200, 152)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(312, 22)
        Me.txtSearch.TabIndex = 35
        Me.txtSearch.Text = ""
        '
        'cmdAddFields
        '
        Me.cmdAddFields.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdAddFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAddFields.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFields.ForeColor = System.Drawing.Color.Navy
        Me.cmdAddFields.Location = New System.Drawing.Point(40, 120)
        Me.cmdAddFields.Name = "cmdAddFields"
        Me.cmdAddFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAddFields.Size = New System.Drawing.Size(152, 24)
        Me.cmdAddFields.TabIndex = 36
        Me.cmdAddFields.Text = "Add Fields Labels"
        '
        'cmdSearchCriteria
        '
        Me.cmdSearchCriteria.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSearchCriteria.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSearchCriteria.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSearchCriteria.ForeColor = System.Drawing.Color.Navy
        Me.cmdSearchCriteria.Location = New System.Drawing.Point(40, 152)
        Me.cmdSearchCriteria.Name = "cmdSearchCriteria"
        Me.cmdSearchCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSearchCriteria.Size = New System.Drawing.Size(152, 24)
        Me.cmdSearchCriteria.TabIndex = 37
        Me.cmdSearchCriteria.Text = "File Identifier"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.cmdViewCSV, Me.cmdCSV_XML, Me.cmdCSV_XMLXSL, Me.cmdCSV_HTML})
        Me.Panel1.Location = New System.Drawing.Point(40, 264)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(872, 48)
        Me.Panel1.TabIndex = 38
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Navy
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 24)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "Output:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNbr1
        '
        Me.lblNbr1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr1.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr1.Location = New System.Drawing.Point(8, 56)
        Me.lblNbr1.Name = "lblNbr1"
        Me.lblNbr1.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr1.TabIndex = 39
        Me.lblNbr1.Text = "1"
        Me.lblNbr1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr2
        '
        Me.lblNbr2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr2.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr2.Location = New System.Drawing.Point(8, 88)
        Me.lblNbr2.Name = "lblNbr2"
        Me.lblNbr2.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr2.TabIndex = 40
        Me.lblNbr2.Text = "2"
        Me.lblNbr2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr3
        '
        Me.lblNbr3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr3.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr3.Location = New System.Drawing.Point(8, 120)
        Me.lblNbr3.Name = "lblNbr3"
        Me.lblNbr3.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr3.TabIndex = 41
        Me.lblNbr3.Text = "3"
        Me.lblNbr3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr4
        '
        Me.lblNbr4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr4.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr4.Location = New System.Drawing.Point(8, 152)
        Me.lblNbr4.Name = "lblNbr4"
        Me.lblNbr4.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr4.TabIndex = 42
        Me.lblNbr4.Text = "4"
        Me.lblNbr4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr5
        '
        Me.lblNbr5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr5.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr5.Location = New System.Drawing.Point(8, 184)
        Me.lblNbr5.Name = "lblNbr5"
        Me.lblNbr5.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr5.TabIndex = 43
        Me.lblNbr5.Text = "5"
        Me.lblNbr5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr6
        '
        Me.lblNbr6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr6.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr6.Location = New System.Drawing.Point(8, 224)
        Me.lblNbr6.Name = "lblNbr6"
        Me.lblNbr6.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr6.TabIndex = 44
        Me.lblNbr6.Text = "6"
        Me.lblNbr6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNbr7
        '
        Me.lblNbr7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbr7.ForeColor = System.Drawing.Color.Navy
        Me.lblNbr7.Location = New System.Drawing.Point(8, 280)
        Me.lblNbr7.Name = "lblNbr7"
        Me.lblNbr7.Size = New System.Drawing.Size(32, 24)
        Me.lblNbr7.TabIndex = 45
        Me.lblNbr7.Text = "7"
        Me.lblNbr7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmCsvSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(968, 662)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblNbr7, Me.lblNbr6, Me.lblNbr5, Me.lblNbr4, Me.lblNbr3, Me.lblNbr2, Me.lblNbr1, Me.Panel1, Me.cmdSearchCriteria, Me.cmdAddFields, Me.txtSearch, Me.cmdChangeOrder, Me.cmbDelimiter, Me.lblFileType, Me.txtTextSelection, Me.lblCSVTitle, Me.txtCSVTitle, Me.Grid1, Me.lblFormTitle, Me.cmdSaveSettings, Me.cmdAdd, Me.cmdClose})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCsvSettings"
        Me.Text = "CSV and Delimited files Settings"
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Public WithEvents cmdSaveSettings As System.Windows.Forms.Button
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Grid1 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
    Friend WithEvents lblNbr3 As System.Windows.Forms.Label
    Friend WithEvents txtCSVTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblCSVTitle As System.Windows.Forms.Label
    Friend WithEvents txtTextSelection As System.Windows.Forms.TextBox
    Friend WithEvents lblNbr4 As System.Windows.Forms.Label
    Friend WithEvents lblFileType As System.Windows.Forms.Label
    Friend WithEvents cmbDelimiter As System.Windows.Forms.ComboBox
    Public WithEvents cmdChangeOrder As System.Windows.Forms.Button
    Public WithEvents cmdViewCSV As System.Windows.Forms.Button
    Public WithEvents cmdCSV_XML As System.Windows.Forms.Button
    Public WithEvents cmdCSV_HTML As System.Windows.Forms.Button
    Friend WithEvents lblNbr1 As System.Windows.Forms.Label
    Friend WithEvents lblNbr2 As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Public WithEvents cmdCSV_XMLXSL As System.Windows.Forms.Button
    Public WithEvents cmdAddFields As System.Windows.Forms.Button
    Public WithEvents cmdSearchCriteria As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblNbr7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblNbr5 As System.Windows.Forms.Label
    Friend WithEvents lblNbr6 As System.Windows.Forms.Label
#End Region 
'End of Form
End Class
