<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHelpDesk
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHelpDesk))
    Me.lblCallHelpDeskInstructions = New System.Windows.Forms.Label
    Me.lblSerialNumber = New System.Windows.Forms.Label
    Me.btnCancelHelpDesk = New System.Windows.Forms.Button
    Me.btnValidateCode = New System.Windows.Forms.Button
    Me.textBoxSerial = New System.Windows.Forms.TextBox
    Me.lblTypeCodeHere = New System.Windows.Forms.Label
    Me.lblCallHelpDeskReason = New System.Windows.Forms.Label
    Me.WebBrowser_Contact = New System.Windows.Forms.WebBrowser
    Me.lblAuthenticationCode = New System.Windows.Forms.Label
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'lblCallHelpDeskInstructions
    '
    Me.lblCallHelpDeskInstructions.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCallHelpDeskInstructions.Location = New System.Drawing.Point(9, 12)
    Me.lblCallHelpDeskInstructions.Name = "lblCallHelpDeskInstructions"
    Me.lblCallHelpDeskInstructions.Size = New System.Drawing.Size(498, 173)
    Me.lblCallHelpDeskInstructions.TabIndex = 0
    Me.lblCallHelpDeskInstructions.Text = "lblCallHelpDeskInstructions"
    '
    'lblSerialNumber
    '
    Me.lblSerialNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblSerialNumber.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSerialNumber.Location = New System.Drawing.Point(12, 300)
    Me.lblSerialNumber.Name = "lblSerialNumber"
    Me.lblSerialNumber.Size = New System.Drawing.Size(498, 31)
    Me.lblSerialNumber.TabIndex = 1
    Me.lblSerialNumber.Text = "lblSerialNumber"
    '
    'btnCancelHelpDesk
    '
    Me.btnCancelHelpDesk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancelHelpDesk.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancelHelpDesk.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCancelHelpDesk.Location = New System.Drawing.Point(594, 628)
    Me.btnCancelHelpDesk.Name = "btnCancelHelpDesk"
    Me.btnCancelHelpDesk.Size = New System.Drawing.Size(414, 40)
    Me.btnCancelHelpDesk.TabIndex = 3
    Me.btnCancelHelpDesk.Text = "btnCancelHelpDesk"
    Me.btnCancelHelpDesk.UseVisualStyleBackColor = True
    '
    'btnValidateCode
    '
    Me.btnValidateCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.btnValidateCode.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnValidateCode.Location = New System.Drawing.Point(12, 628)
    Me.btnValidateCode.Name = "btnValidateCode"
    Me.btnValidateCode.Size = New System.Drawing.Size(576, 40)
    Me.btnValidateCode.TabIndex = 4
    Me.btnValidateCode.Text = "btnValidateCode"
    Me.btnValidateCode.UseVisualStyleBackColor = True
    '
    'textBoxSerial
    '
    Me.textBoxSerial.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.textBoxSerial.BackColor = System.Drawing.SystemColors.Control
    Me.textBoxSerial.Enabled = False
    Me.textBoxSerial.Font = New System.Drawing.Font("Consolas", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.textBoxSerial.Location = New System.Drawing.Point(146, 334)
    Me.textBoxSerial.Name = "textBoxSerial"
    Me.textBoxSerial.Size = New System.Drawing.Size(189, 30)
    Me.textBoxSerial.TabIndex = 5
    Me.textBoxSerial.Text = "textBoxSerial"
    Me.textBoxSerial.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'lblTypeCodeHere
    '
    Me.lblTypeCodeHere.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblTypeCodeHere.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblTypeCodeHere.Location = New System.Drawing.Point(10, 511)
    Me.lblTypeCodeHere.Name = "lblTypeCodeHere"
    Me.lblTypeCodeHere.Size = New System.Drawing.Size(497, 48)
    Me.lblTypeCodeHere.TabIndex = 9
    Me.lblTypeCodeHere.Text = "lblTypeCodeHere"
    '
    'lblCallHelpDeskReason
    '
    Me.lblCallHelpDeskReason.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCallHelpDeskReason.Location = New System.Drawing.Point(8, 185)
    Me.lblCallHelpDeskReason.Name = "lblCallHelpDeskReason"
    Me.lblCallHelpDeskReason.Size = New System.Drawing.Size(497, 115)
    Me.lblCallHelpDeskReason.TabIndex = 10
    Me.lblCallHelpDeskReason.Text = "lblCallHelpDeskReason"
    '
    'WebBrowser_Contact
    '
    Me.WebBrowser_Contact.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.WebBrowser_Contact.Location = New System.Drawing.Point(594, 12)
    Me.WebBrowser_Contact.Name = "WebBrowser_Contact"
    Me.WebBrowser_Contact.Size = New System.Drawing.Size(412, 610)
    Me.WebBrowser_Contact.TabIndex = 11
    Me.WebBrowser_Contact.Url = New System.Uri("", System.UriKind.Relative)
    '
    'lblAuthenticationCode
    '
    Me.lblAuthenticationCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.lblAuthenticationCode.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblAuthenticationCode.Location = New System.Drawing.Point(9, 422)
    Me.lblAuthenticationCode.Name = "lblAuthenticationCode"
    Me.lblAuthenticationCode.Size = New System.Drawing.Size(498, 28)
    Me.lblAuthenticationCode.TabIndex = 12
    Me.lblAuthenticationCode.Text = "lblAuthenticationCode"
    Me.lblAuthenticationCode.UseMnemonic = False
    '
    'PictureBox1
    '
    Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PictureBox1.Image = My.Resources.Resources.Support
    Me.PictureBox1.Location = New System.Drawing.Point(513, 12)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(60, 70)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.PictureBox1.TabIndex = 8
    Me.PictureBox1.TabStop = False
    '
    'FrmHelpDesk
    '
    Me.AcceptButton = Me.btnValidateCode
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnCancelHelpDesk
    Me.ClientSize = New System.Drawing.Size(1018, 675)
    Me.Controls.Add(Me.lblAuthenticationCode)
    Me.Controls.Add(Me.WebBrowser_Contact)
    Me.Controls.Add(Me.lblCallHelpDeskReason)
    Me.Controls.Add(Me.lblTypeCodeHere)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.textBoxSerial)
    Me.Controls.Add(Me.btnValidateCode)
    Me.Controls.Add(Me.btnCancelHelpDesk)
    Me.Controls.Add(Me.lblSerialNumber)
    Me.Controls.Add(Me.lblCallHelpDeskInstructions)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.Name = "FrmHelpDesk"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "use"
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblCallHelpDeskInstructions As System.Windows.Forms.Label
  Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
  Friend WithEvents btnCancelHelpDesk As System.Windows.Forms.Button
  Friend WithEvents btnValidateCode As System.Windows.Forms.Button
  Friend WithEvents textBoxSerial As System.Windows.Forms.TextBox
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents lblTypeCodeHere As System.Windows.Forms.Label
  Friend WithEvents lblCallHelpDeskReason As System.Windows.Forms.Label
  Friend WithEvents WebBrowser_Contact As System.Windows.Forms.WebBrowser
  Friend WithEvents lblAuthenticationCode As System.Windows.Forms.Label
End Class
