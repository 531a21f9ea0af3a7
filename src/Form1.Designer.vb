Partial Class Form1

#Region " Windows Form Designer generated code "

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
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents OutputPicture As System.Windows.Forms.PictureBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents buttonWSQtoStream As System.Windows.Forms.Button
    Friend WithEvents ButtonStreamToWSQ As System.Windows.Forms.Button
    Friend WithEvents AuthorizationCodeLabel As System.Windows.Forms.Label
    Friend WithEvents SerialNumberLabel As System.Windows.Forms.Label
    Friend WithEvents AuthorizationCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SerialNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ButtonGenerateSerialNumber As System.Windows.Forms.Button
    Friend WithEvents ButtonUnlockProgram As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonOpen = New System.Windows.Forms.Button
        Me.ButtonSave = New System.Windows.Forms.Button
        Me.OutputPicture = New System.Windows.Forms.PictureBox
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.buttonWSQtoStream = New System.Windows.Forms.Button
        Me.ButtonStreamToWSQ = New System.Windows.Forms.Button
        Me.AuthorizationCodeLabel = New System.Windows.Forms.Label
        Me.SerialNumberLabel = New System.Windows.Forms.Label
        Me.AuthorizationCodeTextBox = New System.Windows.Forms.TextBox
        Me.SerialNumberTextBox = New System.Windows.Forms.TextBox
        Me.ButtonGenerateSerialNumber = New System.Windows.Forms.Button
        Me.ButtonUnlockProgram = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Location = New System.Drawing.Point(16, 272)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.Size = New System.Drawing.Size(104, 32)
        Me.ButtonOpen.TabIndex = 2
        Me.ButtonOpen.Text = "Open"
        '
        'ButtonSave
        '
        Me.ButtonSave.Enabled = False
        Me.ButtonSave.Location = New System.Drawing.Point(136, 272)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(104, 32)
        Me.ButtonSave.TabIndex = 3
        Me.ButtonSave.Text = "Save"
        '
        'OutputPicture
        '
        Me.OutputPicture.Location = New System.Drawing.Point(8, 8)
        Me.OutputPicture.Name = "OutputPicture"
        Me.OutputPicture.Size = New System.Drawing.Size(368, 256)
        Me.OutputPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.OutputPicture.TabIndex = 4
        Me.OutputPicture.TabStop = False
        '
        'buttonWSQtoStream
        '
        Me.buttonWSQtoStream.Location = New System.Drawing.Point(16, 320)
        Me.buttonWSQtoStream.Name = "buttonWSQtoStream"
        Me.buttonWSQtoStream.Size = New System.Drawing.Size(104, 32)
        Me.buttonWSQtoStream.TabIndex = 5
        Me.buttonWSQtoStream.Text = "WSQ -> stream"
        '
        'ButtonStreamToWSQ
        '
        Me.ButtonStreamToWSQ.Enabled = False
        Me.ButtonStreamToWSQ.Location = New System.Drawing.Point(136, 320)
        Me.ButtonStreamToWSQ.Name = "ButtonStreamToWSQ"
        Me.ButtonStreamToWSQ.Size = New System.Drawing.Size(104, 32)
        Me.ButtonStreamToWSQ.TabIndex = 6
        Me.ButtonStreamToWSQ.Text = "Stream -> WSQ"
        '
        'AuthorizationCodeLabel
        '
        Me.AuthorizationCodeLabel.Location = New System.Drawing.Point(8, 221)
        Me.AuthorizationCodeLabel.Name = "AuthorizationCodeLabel"
        Me.AuthorizationCodeLabel.Size = New System.Drawing.Size(176, 16)
        Me.AuthorizationCodeLabel.TabIndex = 14
        Me.AuthorizationCodeLabel.Text = "Authorization code"
        Me.AuthorizationCodeLabel.Visible = False
        '
        'SerialNumberLabel
        '
        Me.SerialNumberLabel.Location = New System.Drawing.Point(8, 173)
        Me.SerialNumberLabel.Name = "SerialNumberLabel"
        Me.SerialNumberLabel.Size = New System.Drawing.Size(176, 16)
        Me.SerialNumberLabel.TabIndex = 13
        Me.SerialNumberLabel.Text = "Serial number"
        '
        'AuthorizationCodeTextBox
        '
        Me.AuthorizationCodeTextBox.Location = New System.Drawing.Point(8, 237)
        Me.AuthorizationCodeTextBox.Name = "AuthorizationCodeTextBox"
        Me.AuthorizationCodeTextBox.Size = New System.Drawing.Size(360, 20)
        Me.AuthorizationCodeTextBox.TabIndex = 12
        Me.AuthorizationCodeTextBox.Text = ""
        Me.AuthorizationCodeTextBox.Visible = False
        '
        'SerialNumberTextBox
        '
        Me.SerialNumberTextBox.Location = New System.Drawing.Point(8, 189)
        Me.SerialNumberTextBox.Name = "SerialNumberTextBox"
        Me.SerialNumberTextBox.Size = New System.Drawing.Size(360, 20)
        Me.SerialNumberTextBox.TabIndex = 11
        Me.SerialNumberTextBox.Text = ""
        '
        'ButtonGenerateSerialNumber
        '
        Me.ButtonGenerateSerialNumber.Location = New System.Drawing.Point(256, 272)
        Me.ButtonGenerateSerialNumber.Name = "ButtonGenerateSerialNumber"
        Me.ButtonGenerateSerialNumber.Size = New System.Drawing.Size(104, 32)
        Me.ButtonGenerateSerialNumber.TabIndex = 10
        Me.ButtonGenerateSerialNumber.Text = "Generate Serial Number"
        '
        'ButtonUnlockProgram
        '
        Me.ButtonUnlockProgram.Enabled = False
        Me.ButtonUnlockProgram.Location = New System.Drawing.Point(256, 320)
        Me.ButtonUnlockProgram.Name = "ButtonUnlockProgram"
        Me.ButtonUnlockProgram.Size = New System.Drawing.Size(104, 32)
        Me.ButtonUnlockProgram.TabIndex = 9
        Me.ButtonUnlockProgram.Text = "Unlock Program"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(376, 374)
        Me.Controls.Add(Me.AuthorizationCodeLabel)
        Me.Controls.Add(Me.SerialNumberLabel)
        Me.Controls.Add(Me.AuthorizationCodeTextBox)
        Me.Controls.Add(Me.SerialNumberTextBox)
        Me.Controls.Add(Me.ButtonGenerateSerialNumber)
        Me.Controls.Add(Me.ButtonUnlockProgram)
        Me.Controls.Add(Me.ButtonStreamToWSQ)
        Me.Controls.Add(Me.buttonWSQtoStream)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonOpen)
        Me.Controls.Add(Me.OutputPicture)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WSQ Library Demo"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
