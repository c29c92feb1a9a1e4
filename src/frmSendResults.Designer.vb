<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSendResults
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.llViewInWindowsExplorer = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnUploadFile = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(301, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Data collection was successful and stored in the following file. "
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(16, 29)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.ReadOnly = True
        Me.txtFileName.Size = New System.Drawing.Size(380, 20)
        Me.txtFileName.TabIndex = 2
        '
        'llViewInWindowsExplorer
        '
        Me.llViewInWindowsExplorer.AutoSize = True
        Me.llViewInWindowsExplorer.Location = New System.Drawing.Point(402, 32)
        Me.llViewInWindowsExplorer.Name = "llViewInWindowsExplorer"
        Me.llViewInWindowsExplorer.Size = New System.Drawing.Size(129, 13)
        Me.llViewInWindowsExplorer.TabIndex = 3
        Me.llViewInWindowsExplorer.TabStop = True
        Me.llViewInWindowsExplorer.Text = "View in Windows Explorer"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(518, 37)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Please go to http://fenratra.com/upload-diagnostics-file/ and upload the abov" & _
            "e file.  You will receive customized SQL tuning instructions within 24 hours."
        '
        'btnUploadFile
        '
        Me.btnUploadFile.Location = New System.Drawing.Point(11, 122)
        Me.btnUploadFile.Name = "btnUploadFile"
        Me.btnUploadFile.Size = New System.Drawing.Size(239, 23)
        Me.btnUploadFile.TabIndex = 5
        Me.btnUploadFile.Text = "Go to FenraTra.com now to upload file"
        Me.btnUploadFile.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(256, 124)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(127, 23)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close Data Collector"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmSendResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 159)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnUploadFile)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.llViewInWindowsExplorer)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmSendResults"
        Me.Text = "Data Collection Successful!"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents llViewInWindowsExplorer As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnUploadFile As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
