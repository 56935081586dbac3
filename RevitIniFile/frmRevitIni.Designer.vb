Partial Public Class frmRevitIni
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents UpdateGroup As System.Windows.Forms.GroupBox
    Friend WithEvents EtabsPathLabel As System.Windows.Forms.Label
    Friend WithEvents ResultTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents RevitIniPathLabel As System.Windows.Forms.Label
    Friend WithEvents RevitPathLabel As System.Windows.Forms.Label
    Friend WithEvents FileOpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnEdit2 As System.Windows.Forms.Button
    Friend WithEvents btnEdit1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.UpdateGroup = New System.Windows.Forms.GroupBox
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnEdit2 = New System.Windows.Forms.Button
        Me.btnEdit1 = New System.Windows.Forms.Button
        Me.RevitIniPathLabel = New System.Windows.Forms.Label
        Me.ResultTextBox = New System.Windows.Forms.RichTextBox
        Me.RevitPathLabel = New System.Windows.Forms.Label
        Me.EtabsPathLabel = New System.Windows.Forms.Label
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.UpdateGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'UpdateGroup
        '
        Me.UpdateGroup.Controls.Add(Me.btnStart)
        Me.UpdateGroup.Controls.Add(Me.btnOK)
        Me.UpdateGroup.Controls.Add(Me.btnEdit2)
        Me.UpdateGroup.Controls.Add(Me.btnEdit1)
        Me.UpdateGroup.Controls.Add(Me.RevitIniPathLabel)
        Me.UpdateGroup.Controls.Add(Me.ResultTextBox)
        Me.UpdateGroup.Controls.Add(Me.RevitPathLabel)
        Me.UpdateGroup.Controls.Add(Me.EtabsPathLabel)
        Me.UpdateGroup.Location = New System.Drawing.Point(8, 8)
        Me.UpdateGroup.Name = "UpdateGroup"
        Me.UpdateGroup.Size = New System.Drawing.Size(520, 336)
        Me.UpdateGroup.TabIndex = 0
        Me.UpdateGroup.TabStop = False
        Me.UpdateGroup.Text = "Updating the Revit.ini File"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(203, 304)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(50, 20)
        Me.btnStart.TabIndex = 10
        Me.btnStart.Text = "Start"
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(267, 304)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(50, 20)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        '
        'btnEdit2
        '
        Me.btnEdit2.Location = New System.Drawing.Point(454, 46)
        Me.btnEdit2.Name = "btnEdit2"
        Me.btnEdit2.Size = New System.Drawing.Size(50, 20)
        Me.btnEdit2.TabIndex = 7
        Me.btnEdit2.Text = "Edit..."
        '
        'btnEdit1
        '
        Me.btnEdit1.Location = New System.Drawing.Point(454, 23)
        Me.btnEdit1.Name = "btnEdit1"
        Me.btnEdit1.Size = New System.Drawing.Size(50, 20)
        Me.btnEdit1.TabIndex = 6
        Me.btnEdit1.Text = "Edit..."
        Me.btnEdit1.Visible = False
        '
        'RevitIniPathLabel
        '
        Me.RevitIniPathLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.RevitIniPathLabel.Location = New System.Drawing.Point(8, 72)
        Me.RevitIniPathLabel.Name = "RevitIniPathLabel"
        Me.RevitIniPathLabel.Size = New System.Drawing.Size(500, 16)
        Me.RevitIniPathLabel.TabIndex = 5
        Me.RevitIniPathLabel.Text = "Revit Ini Path:"
        '
        'ResultTextBox
        '
        Me.ResultTextBox.Location = New System.Drawing.Point(8, 96)
        Me.ResultTextBox.Name = "ResultTextBox"
        Me.ResultTextBox.Size = New System.Drawing.Size(504, 192)
        Me.ResultTextBox.TabIndex = 4
        Me.ResultTextBox.Text = ""
        '
        'RevitPathLabel
        '
        Me.RevitPathLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.RevitPathLabel.Location = New System.Drawing.Point(8, 48)
        Me.RevitPathLabel.Name = "RevitPathLabel"
        Me.RevitPathLabel.Size = New System.Drawing.Size(440, 16)
        Me.RevitPathLabel.TabIndex = 1
        Me.RevitPathLabel.Text = "Revit Path:"
        '
        'EtabsPathLabel
        '
        Me.EtabsPathLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.EtabsPathLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EtabsPathLabel.Location = New System.Drawing.Point(8, 24)
        Me.EtabsPathLabel.Name = "EtabsPathLabel"
        Me.EtabsPathLabel.Size = New System.Drawing.Size(500, 16)
        Me.EtabsPathLabel.TabIndex = 0
        Me.EtabsPathLabel.Text = "ETABS Path:"
        '
        'frmRevitIni
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(530, 352)
        Me.Controls.Add(Me.UpdateGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRevitIni"
        Me.Text = "Revit INI file Editor"
        Me.UpdateGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
