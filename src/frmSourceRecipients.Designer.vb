<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSourceRecipients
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSourceRecipients))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOutlookContacts = New System.Windows.Forms.Button()
        Me.btnExcelSpreadsheet = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(295, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Will you be using Outlook Contacts or an Excel spreadsheet?"
        '
        'btnOutlookContacts
        '
        Me.btnOutlookContacts.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnOutlookContacts.Location = New System.Drawing.Point(29, 73)
        Me.btnOutlookContacts.Name = "btnOutlookContacts"
        Me.btnOutlookContacts.Size = New System.Drawing.Size(122, 23)
        Me.btnOutlookContacts.TabIndex = 1
        Me.btnOutlookContacts.Text = "&Outlook Contacts"
        Me.btnOutlookContacts.UseVisualStyleBackColor = True
        '
        'btnExcelSpreadsheet
        '
        Me.btnExcelSpreadsheet.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnExcelSpreadsheet.Location = New System.Drawing.Point(171, 73)
        Me.btnExcelSpreadsheet.Name = "btnExcelSpreadsheet"
        Me.btnExcelSpreadsheet.Size = New System.Drawing.Size(122, 23)
        Me.btnExcelSpreadsheet.TabIndex = 2
        Me.btnExcelSpreadsheet.Text = "&Excel Spreadsheet"
        Me.btnExcelSpreadsheet.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(313, 73)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(122, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmSourceRecipients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(456, 140)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExcelSpreadsheet)
        Me.Controls.Add(Me.btnOutlookContacts)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSourceRecipients"
        Me.Text = "Where To Get Recipients"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOutlookContacts As System.Windows.Forms.Button
    Friend WithEvents btnExcelSpreadsheet As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
