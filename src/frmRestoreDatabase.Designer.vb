<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestoreDatabase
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRestoreDatabase))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.lblDbName = New System.Windows.Forms.Label
        Me.cmdSelectPath = New System.Windows.Forms.Button
        Me.cmdBackupDB = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.tmrBDB = New System.Windows.Forms.Timer(Me.components)
        Me.rdMainDatabase = New System.Windows.Forms.RadioButton
        Me.rdArchiveDatabase = New System.Windows.Forms.RadioButton
        Me.lblRestoreType = New System.Windows.Forms.Label
        Me.tmrEDB = New System.Windows.Forms.Timer(Me.components)
        Me.rdValidation = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.AutoSize = True
        Me.cmdClose.BackColor = System.Drawing.Color.Transparent
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.FlatAppearance.BorderSize = 0
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.Color.Navy
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(268, 97)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(107, 74)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "Close"
        Me.cmdClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtPath
        '
        Me.txtPath.BackColor = System.Drawing.Color.White
        Me.txtPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPath.Location = New System.Drawing.Point(29, 45)
        Me.txtPath.Multiline = True
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(377, 45)
        Me.txtPath.TabIndex = 16
        Me.txtPath.TabStop = False
        '
        'lblDbName
        '
        Me.lblDbName.BackColor = System.Drawing.Color.Transparent
        Me.lblDbName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDbName.ForeColor = System.Drawing.Color.Navy
        Me.lblDbName.Location = New System.Drawing.Point(30, 15)
        Me.lblDbName.Name = "lblDbName"
        Me.lblDbName.Size = New System.Drawing.Size(342, 27)
        Me.lblDbName.TabIndex = 15
        Me.lblDbName.Text = "DATABASE PATH"
        Me.lblDbName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSelectPath
        '
        Me.cmdSelectPath.AutoSize = True
        Me.cmdSelectPath.BackColor = System.Drawing.Color.Transparent
        Me.cmdSelectPath.FlatAppearance.BorderSize = 0
        Me.cmdSelectPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSelectPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelectPath.ForeColor = System.Drawing.Color.Navy
        Me.cmdSelectPath.Image = CType(resources.GetObject("cmdSelectPath.Image"), System.Drawing.Image)
        Me.cmdSelectPath.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSelectPath.Location = New System.Drawing.Point(52, 97)
        Me.cmdSelectPath.Name = "cmdSelectPath"
        Me.cmdSelectPath.Size = New System.Drawing.Size(97, 74)
        Me.cmdSelectPath.TabIndex = 0
        Me.cmdSelectPath.Text = "Select Path"
        Me.cmdSelectPath.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSelectPath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdSelectPath.UseVisualStyleBackColor = False
        '
        'cmdBackupDB
        '
        Me.cmdBackupDB.AutoSize = True
        Me.cmdBackupDB.BackColor = System.Drawing.Color.Transparent
        Me.cmdBackupDB.FlatAppearance.BorderSize = 0
        Me.cmdBackupDB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBackupDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBackupDB.ForeColor = System.Drawing.Color.Navy
        Me.cmdBackupDB.Image = CType(resources.GetObject("cmdBackupDB.Image"), System.Drawing.Image)
        Me.cmdBackupDB.Location = New System.Drawing.Point(155, 97)
        Me.cmdBackupDB.Name = "cmdBackupDB"
        Me.cmdBackupDB.Size = New System.Drawing.Size(110, 74)
        Me.cmdBackupDB.TabIndex = 1
        Me.cmdBackupDB.Text = "Restore Data"
        Me.cmdBackupDB.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdBackupDB.UseVisualStyleBackColor = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.Color.Azure
        Me.ProgressBar1.Location = New System.Drawing.Point(24, 202)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(382, 13)
        Me.ProgressBar1.TabIndex = 20
        '
        'tmrBDB
        '
        Me.tmrBDB.Interval = 10
        '
        'rdMainDatabase
        '
        Me.rdMainDatabase.AutoSize = True
        Me.rdMainDatabase.Checked = True
        Me.rdMainDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdMainDatabase.ForeColor = System.Drawing.Color.Red
        Me.rdMainDatabase.Location = New System.Drawing.Point(25, 176)
        Me.rdMainDatabase.Name = "rdMainDatabase"
        Me.rdMainDatabase.Size = New System.Drawing.Size(131, 20)
        Me.rdMainDatabase.TabIndex = 21
        Me.rdMainDatabase.TabStop = True
        Me.rdMainDatabase.Text = "Main Database"
        Me.rdMainDatabase.UseVisualStyleBackColor = True
        '
        'rdArchiveDatabase
        '
        Me.rdArchiveDatabase.AutoSize = True
        Me.rdArchiveDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdArchiveDatabase.ForeColor = System.Drawing.Color.Red
        Me.rdArchiveDatabase.Location = New System.Drawing.Point(158, 176)
        Me.rdArchiveDatabase.Name = "rdArchiveDatabase"
        Me.rdArchiveDatabase.Size = New System.Drawing.Size(150, 20)
        Me.rdArchiveDatabase.TabIndex = 22
        Me.rdArchiveDatabase.Text = "Archive Database"
        Me.rdArchiveDatabase.UseVisualStyleBackColor = True
        '
        'lblRestoreType
        '
        Me.lblRestoreType.AutoSize = True
        Me.lblRestoreType.Location = New System.Drawing.Point(315, 15)
        Me.lblRestoreType.Name = "lblRestoreType"
        Me.lblRestoreType.Size = New System.Drawing.Size(78, 13)
        Me.lblRestoreType.TabIndex = 23
        Me.lblRestoreType.Text = "lblRestoreType"
        Me.lblRestoreType.Visible = False
        '
        'tmrEDB
        '
        Me.tmrEDB.Interval = 10
        '
        'rdValidation
        '
        Me.rdValidation.AutoSize = True
        Me.rdValidation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdValidation.ForeColor = System.Drawing.Color.Red
        Me.rdValidation.Location = New System.Drawing.Point(310, 176)
        Me.rdValidation.Name = "rdValidation"
        Me.rdValidation.Size = New System.Drawing.Size(96, 20)
        Me.rdValidation.TabIndex = 24
        Me.rdValidation.Text = "Validation"
        Me.rdValidation.UseVisualStyleBackColor = True
        '
        'frmRestoreDatabase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Honeydew
        Me.ClientSize = New System.Drawing.Size(416, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.rdValidation)
        Me.Controls.Add(Me.lblRestoreType)
        Me.Controls.Add(Me.rdArchiveDatabase)
        Me.Controls.Add(Me.rdMainDatabase)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.lblDbName)
        Me.Controls.Add(Me.cmdSelectPath)
        Me.Controls.Add(Me.cmdBackupDB)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRestoreDatabase"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RESTORE DATABASE"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents lblDbName As System.Windows.Forms.Label
    Friend WithEvents cmdSelectPath As System.Windows.Forms.Button
    Friend WithEvents cmdBackupDB As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents tmrBDB As System.Windows.Forms.Timer
    Friend WithEvents rdMainDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents rdArchiveDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents lblRestoreType As System.Windows.Forms.Label
    Friend WithEvents tmrEDB As System.Windows.Forms.Timer
    Friend WithEvents rdValidation As System.Windows.Forms.RadioButton
End Class
