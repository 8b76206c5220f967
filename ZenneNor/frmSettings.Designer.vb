<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSettings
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
        Me.lblFormTitle = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdSelection = New System.Windows.Forms.Button
        Me.cmdDelChgOrd = New System.Windows.Forms.Button
        Me.cmdFldOrder = New System.Windows.Forms.Button
        Me.cmdSaveSettings = New System.Windows.Forms.Button
        Me.Grid1 = New AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.lblFormTitle.Text = "Text Reports Transformation Settings"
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
        'cmdSelection
        '
        Me.cmdSelection.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSelection.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelection.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelection.ForeColor = System.Drawing.Color.Navy
        Me.cmdSelection.Location = New System.Drawing.Point(40, 56)
        Me.cmdSelection.Name = "cmdSelection"
        Me.cmdSelection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelection.Size = New System.Drawing.Size(152, 32)
        Me.cmdSelection.TabIndex = 13
        Me.cmdSelection.Text = "Add Selection"
        '
        'cmdDelChgOrd
        '
        Me.cmdDelChgOrd.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdDelChgOrd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDelChgOrd.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelChgOrd.ForeColor = System.Drawing.Color.Navy
        Me.cmdDelChgOrd.Location = New System.Drawing.Point(200, 56)
        Me.cmdDelChgOrd.Name = "cmdDelChgOrd"
        Me.cmdDelChgOrd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDelChgOrd.Size = New System.Drawing.Size(152, 32)
        Me.cmdDelChgOrd.TabIndex = 14
        Me.cmdDelChgOrd.Text = "Delete Selections"
        '
        'cmdFldOrder
        '
        Me.cmdFldOrder.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdFldOrder.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFldOrder.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFldOrder.ForeColor = System.Drawing.Color.Navy
        Me.cmdFldOrder.Location = New System.Drawing.Point(360, 56)
        Me.cmdFldOrder.Name = "cmdFldOrder"
        Me.cmdFldOrder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFldOrder.Size = New System.Drawing.Size(152, 32)
        Me.cmdFldOrder.TabIndex = 15
        Me.cmdFldOrder.Text = "Change Fields Order"
        '
        'cmdSaveSettings
        '
        Me.cmdSaveSettings.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdSaveSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSaveSettings.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveSettings.ForeColor = System.Drawing.Color.Navy
        Me.cmdSaveSettings.Location = New System.Drawing.Point(520, 56)
        Me.cmdSaveSettings.Name = "cmdSaveSettings"
        Me.cmdSaveSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSaveSettings.Size = New System.Drawing.Size(152, 32)
        Me.cmdSaveSettings.TabIndex = 17
        Me.cmdSaveSettings.Text = "Save Settings"
        '
        'Grid1
        '
        Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.Location = New System.Drawing.Point(16, 104)
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Size = New System.Drawing.Size(904, 520)
        Me.Grid1.TabIndex = 22
        '
        'frmSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(936, 638)
        Me.Controls.Add(Me.Grid1)
        Me.Controls.Add(Me.cmdSaveSettings)
        Me.Controls.Add(Me.cmdFldOrder)
        Me.Controls.Add(Me.cmdDelChgOrd)
        Me.Controls.Add(Me.cmdSelection)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblFormTitle)
        Me.Name = "frmSettings"
        Me.Text = "Settings"
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblFormTitle As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdSelection As System.Windows.Forms.Button
    Public WithEvents cmdDelChgOrd As System.Windows.Forms.Button
    Public WithEvents cmdFldOrder As System.Windows.Forms.Button
    Public WithEvents cmdSaveSettings As System.Windows.Forms.Button
    Public WithEvents Grid1 As AxMSHierarchicalFlexGridLib.AxMSHFlexGrid
#End Region
End Class
