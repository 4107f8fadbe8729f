<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartup_V2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartup_V2))
        Me.lblRegNeeded = New System.Windows.Forms.Label
        Me.lblDaysRemaining = New System.Windows.Forms.Label
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnRegisterNow = New System.Windows.Forms.Button
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnPrint = New System.Windows.Forms.Button
        Me.txtEULA = New System.Windows.Forms.RichTextBox
        Me.CheckBoxEULA = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblRegNeeded
        '
        Me.lblRegNeeded.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegNeeded.Location = New System.Drawing.Point(25, 10)
        Me.lblRegNeeded.Name = "lblRegNeeded"
        Me.lblRegNeeded.Size = New System.Drawing.Size(975, 43)
        Me.lblRegNeeded.TabIndex = 0
        Me.lblRegNeeded.Text = "lblRegNeeded"
        '
        'lblDaysRemaining
        '
        Me.lblDaysRemaining.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblDaysRemaining.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDaysRemaining.Location = New System.Drawing.Point(25, 60)
        Me.lblDaysRemaining.Name = "lblDaysRemaining"
        Me.lblDaysRemaining.Size = New System.Drawing.Size(975, 49)
        Me.lblDaysRemaining.TabIndex = 1
        Me.lblDaysRemaining.Text = "lblDaysRemaining"
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnContinue.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnContinue.Location = New System.Drawing.Point(720, 615)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(280, 45)
        Me.btnContinue.TabIndex = 2
        Me.btnContinue.Text = "btnContinue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'btnRegisterNow
        '
        Me.btnRegisterNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRegisterNow.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegisterNow.Location = New System.Drawing.Point(25, 615)
        Me.btnRegisterNow.Name = "btnRegisterNow"
        Me.btnRegisterNow.Size = New System.Drawing.Size(280, 45)
        Me.btnRegisterNow.TabIndex = 3
        Me.btnRegisterNow.Text = "btnRegisterNow"
        Me.btnRegisterNow.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = My.Resources.Resources.RENTADEX
        Me.PictureBox2.Location = New System.Drawing.Point(780, 248)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(147, 87)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = My.Resources.Resources.RSA
        Me.PictureBox1.Location = New System.Drawing.Point(780, 145)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(147, 58)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.Location = New System.Drawing.Point(720, 380)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(280, 45)
        Me.btnPrint.TabIndex = 7
        Me.btnPrint.Text = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'txtEULA
        '
        Me.txtEULA.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEULA.Location = New System.Drawing.Point(25, 110)
        Me.txtEULA.Name = "txtEULA"
        Me.txtEULA.Size = New System.Drawing.Size(679, 455)
        Me.txtEULA.TabIndex = 12
        Me.txtEULA.Text = resources.GetString("txtEULA.Text")
        '
        'CheckBoxEULA
        '
        Me.CheckBoxEULA.AutoSize = True
        Me.CheckBoxEULA.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxEULA.Location = New System.Drawing.Point(25, 574)
        Me.CheckBoxEULA.Name = "CheckBoxEULA"
        Me.CheckBoxEULA.Size = New System.Drawing.Size(225, 27)
        Me.CheckBoxEULA.TabIndex = 13
        Me.CheckBoxEULA.Text = "chkBox Accept EULA"
        Me.CheckBoxEULA.UseVisualStyleBackColor = True
        '
        'frmStartup_V2
        '
        Me.AcceptButton = Me.btnRegisterNow
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnContinue
        Me.ClientSize = New System.Drawing.Size(1018, 675)
        Me.Controls.Add(Me.CheckBoxEULA)
        Me.Controls.Add(Me.txtEULA)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnRegisterNow)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.lblDaysRemaining)
        Me.Controls.Add(Me.lblRegNeeded)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmStartup_V2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMain_V2"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRegNeeded As System.Windows.Forms.Label
    Friend WithEvents lblDaysRemaining As System.Windows.Forms.Label
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnRegisterNow As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents txtEULA As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckBoxEULA As System.Windows.Forms.CheckBox
End Class
