Imports C1.Win.C1Input
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSubstituteColumns
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents cboSubstitution2 As System.Windows.Forms.ComboBox
	Public WithEvents cboSubstitution1 As System.Windows.Forms.ComboBox
	Public WithEvents lblInstructions As System.Windows.Forms.Label
	Public WithEvents lblDirections2 As System.Windows.Forms.Label
	Public WithEvents lblDirections1 As System.Windows.Forms.Label
	Public WithEvents framePersonalize As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSubstituteColumns))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.framePersonalize = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New C1.Win.C1Input.C1Button()
        Me.cboSubstitution2 = New System.Windows.Forms.ComboBox()
        Me.cboSubstitution1 = New System.Windows.Forms.ComboBox()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.lblDirections2 = New System.Windows.Forms.Label()
        Me.lblDirections1 = New System.Windows.Forms.Label()
        Me.framePersonalize.SuspendLayout()
        Me.SuspendLayout()
        '
        'framePersonalize
        '
        Me.framePersonalize.AutoSize = True
        Me.framePersonalize.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.framePersonalize.Controls.Add(Me.cmdOK)
        Me.framePersonalize.Controls.Add(Me.cboSubstitution2)
        Me.framePersonalize.Controls.Add(Me.cboSubstitution1)
        Me.framePersonalize.Controls.Add(Me.lblInstructions)
        Me.framePersonalize.Controls.Add(Me.lblDirections2)
        Me.framePersonalize.Controls.Add(Me.lblDirections1)
        Me.framePersonalize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.framePersonalize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.framePersonalize.Location = New System.Drawing.Point(4, 6)
        Me.framePersonalize.Margin = New System.Windows.Forms.Padding(2)
        Me.framePersonalize.Name = "framePersonalize"
        Me.framePersonalize.Padding = New System.Windows.Forms.Padding(0)
        Me.framePersonalize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.framePersonalize.Size = New System.Drawing.Size(324, 257)
        Me.framePersonalize.TabIndex = 0
        Me.framePersonalize.TabStop = False
        Me.framePersonalize.Text = "Personalize Your Emails"
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.Location = New System.Drawing.Point(217, 215)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 24)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&Ok"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cboSubstitution2
        '
        Me.cboSubstitution2.BackColor = System.Drawing.SystemColors.Window
        Me.cboSubstitution2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSubstitution2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSubstitution2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboSubstitution2.Location = New System.Drawing.Point(10, 151)
        Me.cboSubstitution2.Margin = New System.Windows.Forms.Padding(2)
        Me.cboSubstitution2.Name = "cboSubstitution2"
        Me.cboSubstitution2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboSubstitution2.Size = New System.Drawing.Size(159, 22)
        Me.cboSubstitution2.TabIndex = 1
        Me.cboSubstitution2.Text = "Leave it blank"
        '
        'cboSubstitution1
        '
        Me.cboSubstitution1.BackColor = System.Drawing.SystemColors.Window
        Me.cboSubstitution1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSubstitution1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSubstitution1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboSubstitution1.Location = New System.Drawing.Point(10, 60)
        Me.cboSubstitution1.Margin = New System.Windows.Forms.Padding(2)
        Me.cboSubstitution1.Name = "cboSubstitution1"
        Me.cboSubstitution1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboSubstitution1.Size = New System.Drawing.Size(159, 22)
        Me.cboSubstitution1.TabIndex = 0
        Me.cboSubstitution1.Text = "Company Name"
        '
        'lblInstructions
        '
        Me.lblInstructions.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblInstructions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstructions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInstructions.Location = New System.Drawing.Point(6, 189)
        Me.lblInstructions.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInstructions.Size = New System.Drawing.Size(136, 55)
        Me.lblInstructions.TabIndex = 6
        Me.lblInstructions.Text = "Note: You can choose a value from the dropdowns above or you can just type a valu" & _
    "e in."
        '
        'lblDirections2
        '
        Me.lblDirections2.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblDirections2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDirections2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirections2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDirections2.Location = New System.Drawing.Point(5, 114)
        Me.lblDirections2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDirections2.Name = "lblDirections2"
        Me.lblDirections2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDirections2.Size = New System.Drawing.Size(269, 33)
        Me.lblDirections2.TabIndex = 3
        Me.lblDirections2.Text = "If the above field cannot be found then use this value instead:"
        '
        'lblDirections1
        '
        Me.lblDirections1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblDirections1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDirections1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirections1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDirections1.Location = New System.Drawing.Point(7, 18)
        Me.lblDirections1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDirections1.Name = "lblDirections1"
        Me.lblDirections1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDirections1.Size = New System.Drawing.Size(308, 43)
        Me.lblDirections1.TabIndex = 2
        Me.lblDirections1.Text = "If the <substituted name> cannot be be found for some reason, then substitute the" & _
    " following text instead:"
        '
        'frmSubstituteColumns
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(333, 266)
        Me.Controls.Add(Me.framePersonalize)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSubstituteColumns"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Insert"
        Me.framePersonalize.ResumeLayout(False)
        Me.framePersonalize.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
#End Region 
End Class
