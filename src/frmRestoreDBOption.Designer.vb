<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestoreDBOption
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnRestoreBlankDatabase = New System.Windows.Forms.Button
        Me.btnRestoreExistingDatabase = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnRestoreBlankDatabase
        '
        Me.btnRestoreBlankDatabase.ForeColor = System.Drawing.Color.Black
        Me.btnRestoreBlankDatabase.Location = New System.Drawing.Point(50, 31)
        Me.btnRestoreBlankDatabase.Name = "btnRestoreBlankDatabase"
        Me.btnRestoreBlankDatabase.Size = New System.Drawing.Size(196, 23)
        Me.btnRestoreBlankDatabase.TabIndex = 0
        Me.btnRestoreBlankDatabase.Text = "Restore Blank Database"
        Me.btnRestoreBlankDatabase.UseVisualStyleBackColor = True
        '
        'btnRestoreExistingDatabase
        '
        Me.btnRestoreExistingDatabase.ForeColor = System.Drawing.Color.Black
        Me.btnRestoreExistingDatabase.Location = New System.Drawing.Point(50, 69)
        Me.btnRestoreExistingDatabase.Name = "btnRestoreExistingDatabase"
        Me.btnRestoreExistingDatabase.Size = New System.Drawing.Size(196, 23)
        Me.btnRestoreExistingDatabase.TabIndex = 1
        Me.btnRestoreExistingDatabase.Text = "Restore Existing Database"
        Me.btnRestoreExistingDatabase.UseVisualStyleBackColor = True
        '
        'frmRestoreDBOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Honeydew
        Me.ClientSize = New System.Drawing.Size(292, 117)
        Me.Controls.Add(Me.btnRestoreExistingDatabase)
        Me.Controls.Add(Me.btnRestoreBlankDatabase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmRestoreDBOption"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRestoreBlankDatabase As System.Windows.Forms.Button
    Friend WithEvents btnRestoreExistingDatabase As System.Windows.Forms.Button
End Class
