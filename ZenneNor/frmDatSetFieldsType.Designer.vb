Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatSetFieldsType
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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

    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents DataGridSel As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdOpenDataset As System.Windows.Forms.Button
    Friend WithEvents txtDataSet As System.Windows.Forms.TextBox
    Friend WithEvents lblTypeList As System.Windows.Forms.Label
    Friend WithEvents lblString As System.Windows.Forms.Label
    Friend WithEvents lblInt64 As System.Windows.Forms.Label
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents lblDouble As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDatSetFieldsType))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.DataGridSel = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.cmdSave = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.cmdOpenDataset = New System.Windows.Forms.Button
        Me.txtDataSet = New System.Windows.Forms.TextBox
        Me.lblTypeList = New System.Windows.Forms.Label
        Me.lblString = New System.Windows.Forms.Label
        Me.lblInt64 = New System.Windows.Forms.Label
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.lblDouble = New System.Windows.Forms.Label
        CType(Me.DataGridSel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.Color.Navy
        Me.cmdClose.Location = New System.Drawing.Point(464, 480)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(80, 32)
        Me.cmdClose.TabIndex = 29
        Me.cmdClose.Text = "Close"
        '
        'DataGridSel
        '
        Me.DataGridSel.DataMember = ""
        Me.DataGridSel.ForeColor = System.Drawing.Color.Navy
        Me.DataGridSel.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridSel.Location = New System.Drawing.Point(256, 128)
        Me.DataGridSel.Name = "DataGridSel"
        Me.DataGridSel.PreferredColumnWidth = 100
        Me.DataGridSel.SelectionBackColor = System.Drawing.SystemColors.Window
        Me.DataGridSel.Size = New System.Drawing.Size(288, 336)
        Me.DataGridSel.TabIndex = 24
        Me.DataGridSel.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.DataGridSel
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = ""
        Me.DataGridTableStyle1.PreferredColumnWidth = 120
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormTitle.ForeColor = System.Drawing.Color.Navy
        Me.lblFormTitle.Location = New System.Drawing.Point(16, 16)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(328, 24)
        Me.lblFormTitle.TabIndex = 30
        Me.lblFormTitle.Text = "Change DataSet Fields Types"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.Navy
        Me.cmdSave.Location = New System.Drawing.Point(256, 480)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(192, 32)
        Me.cmdSave.TabIndex = 28
        Me.cmdSave.Text = "Save Fields Types"
        '
        'cmdOpenDataset
        '
        Me.cmdOpenDataset.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdOpenDataset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpenDataset.ForeColor = System.Drawing.Color.Navy
        Me.cmdOpenDataset.Location = New System.Drawing.Point(16, 56)
        Me.cmdOpenDataset.Name = "cmdOpenDataset"
        Me.cmdOpenDataset.Size = New System.Drawing.Size(176, 32)
        Me.cmdOpenDataset.TabIndex = 31
        Me.cmdOpenDataset.Text = "Select DataSet"
        '
        'txtDataSet
        '
        Me.txtDataSet.Location = New System.Drawing.Point(16, 96)
        Me.txtDataSet.Name = "txtDataSet"
        Me.txtDataSet.Size = New System.Drawing.Size(528, 20)
        Me.txtDataSet.TabIndex = 32
        Me.txtDataSet.Text = ""
        '
        'lblTypeList
        '
        Me.lblTypeList.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTypeList.ForeColor = System.Drawing.Color.Navy
        Me.lblTypeList.Location = New System.Drawing.Point(16, 128)
        Me.lblTypeList.Name = "lblTypeList"
        Me.lblTypeList.Size = New System.Drawing.Size(176, 24)
        Me.lblTypeList.TabIndex = 33
        Me.lblTypeList.Text = "DataSet Fields Types List:"
        '
        'lblString
        '
        Me.lblString.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblString.ForeColor = System.Drawing.Color.Navy
        Me.lblString.Location = New System.Drawing.Point(40, 152)
        Me.lblString.Name = "lblString"
        Me.lblString.Size = New System.Drawing.Size(136, 21)
        Me.lblString.TabIndex = 34
        Me.lblString.Text = "String"
        '
        'lblInt64
        '
        Me.lblInt64.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInt64.ForeColor = System.Drawing.Color.Navy
        Me.lblInt64.Location = New System.Drawing.Point(40, 176)
        Me.lblInt64.Name = "lblInt64"
        Me.lblInt64.Size = New System.Drawing.Size(136, 21)
        Me.lblInt64.TabIndex = 35
        Me.lblInt64.Text = "Integer"
        '
        'lblDateTime
        '
        Me.lblDateTime.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateTime.ForeColor = System.Drawing.Color.Navy
        Me.lblDateTime.Location = New System.Drawing.Point(40, 200)
        Me.lblDateTime.Name = "lblDateTime"
        Me.lblDateTime.Size = New System.Drawing.Size(136, 21)
        Me.lblDateTime.TabIndex = 36
        Me.lblDateTime.Text = "Date"
        '
        'lblDouble
        '
        Me.lblDouble.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDouble.ForeColor = System.Drawing.Color.Navy
        Me.lblDouble.Location = New System.Drawing.Point(40, 224)
        Me.lblDouble.Name = "lblDouble"
        Me.lblDouble.Size = New System.Drawing.Size(136, 21)
        Me.lblDouble.TabIndex = 37
        Me.lblDouble.Text = "Double"
        '
        'frmDatSetFieldsType
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(576, 518)
        Me.Controls.Add(Me.lblDouble)
        Me.Controls.Add(Me.lblDateTime)
        Me.Controls.Add(Me.lblInt64)
        Me.Controls.Add(Me.lblString)
        Me.Controls.Add(Me.lblTypeList)
        Me.Controls.Add(Me.txtDataSet)
        Me.Controls.Add(Me.cmdOpenDataset)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.DataGridSel)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Controls.Add(Me.cmdSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDatSetFieldsType"
        Me.Text = "Dataset Fields Types"
        CType(Me.DataGridSel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
