<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSLSimilarItems
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgItems = New System.Windows.Forms.DataGridView()
        Me.cboFilter = New System.Windows.Forms.ComboBox()
        Me.rdoLike = New System.Windows.Forms.RadioButton()
        Me.rdoEqual = New System.Windows.Forms.RadioButton()
        Me.txtCriteria = New System.Windows.Forms.TextBox()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgItems
        '
        Me.dgItems.AllowUserToAddRows = False
        Me.dgItems.AllowUserToDeleteRows = False
        Me.dgItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgItems.Location = New System.Drawing.Point(12, 41)
        Me.dgItems.Name = "dgItems"
        Me.dgItems.ReadOnly = True
        Me.dgItems.Size = New System.Drawing.Size(860, 267)
        Me.dgItems.TabIndex = 0
        '
        'cboFilter
        '
        Me.cboFilter.FormattingEnabled = True
        Me.cboFilter.Location = New System.Drawing.Point(12, 14)
        Me.cboFilter.Name = "cboFilter"
        Me.cboFilter.Size = New System.Drawing.Size(205, 21)
        Me.cboFilter.TabIndex = 1
        '
        'rdoLike
        '
        Me.rdoLike.AutoSize = True
        Me.rdoLike.Location = New System.Drawing.Point(235, 15)
        Me.rdoLike.Name = "rdoLike"
        Me.rdoLike.Size = New System.Drawing.Size(45, 17)
        Me.rdoLike.TabIndex = 2
        Me.rdoLike.TabStop = True
        Me.rdoLike.Text = "Like"
        Me.rdoLike.UseVisualStyleBackColor = True
        '
        'rdoEqual
        '
        Me.rdoEqual.AutoSize = True
        Me.rdoEqual.Location = New System.Drawing.Point(286, 15)
        Me.rdoEqual.Name = "rdoEqual"
        Me.rdoEqual.Size = New System.Drawing.Size(52, 17)
        Me.rdoEqual.TabIndex = 3
        Me.rdoEqual.TabStop = True
        Me.rdoEqual.Text = "Equal"
        Me.rdoEqual.UseVisualStyleBackColor = True
        '
        'txtCriteria
        '
        Me.txtCriteria.Location = New System.Drawing.Point(357, 12)
        Me.txtCriteria.Name = "txtCriteria"
        Me.txtCriteria.Size = New System.Drawing.Size(100, 20)
        Me.txtCriteria.TabIndex = 4
        '
        'frmSLSimilarItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 361)
        Me.Controls.Add(Me.txtCriteria)
        Me.Controls.Add(Me.rdoEqual)
        Me.Controls.Add(Me.rdoLike)
        Me.Controls.Add(Me.cboFilter)
        Me.Controls.Add(Me.dgItems)
        Me.Name = "frmSLSimilarItems"
        Me.Text = "WelvaZo - Similar Items"
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgItems As System.Windows.Forms.DataGridView
    Friend WithEvents cboFilter As System.Windows.Forms.ComboBox
    Friend WithEvents rdoLike As System.Windows.Forms.RadioButton
    Friend WithEvents rdoEqual As System.Windows.Forms.RadioButton
    Friend WithEvents txtCriteria As System.Windows.Forms.TextBox
End Class
