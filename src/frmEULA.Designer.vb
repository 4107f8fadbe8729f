<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEULA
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
        Me.txtEULA = New System.Windows.Forms.RichTextBox
        Me.btnAccept = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnRefuse = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtEULA
        '
        Me.txtEULA.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEULA.Location = New System.Drawing.Point(25, 25)
        Me.txtEULA.Name = "txtEULA"
        Me.txtEULA.ReadOnly = True
        Me.txtEULA.Size = New System.Drawing.Size(968, 560)
        Me.txtEULA.TabIndex = 0
        Me.txtEULA.Text = ""
        '
        'btnAccept
        '
        Me.btnAccept.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAccept.Location = New System.Drawing.Point(25, 615)
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.Size = New System.Drawing.Size(280, 45)
        Me.btnAccept.TabIndex = 1
        Me.btnAccept.Text = "btnAccept"
        Me.btnAccept.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.Location = New System.Drawing.Point(369, 615)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(280, 45)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnRefuse
        '
        Me.btnRefuse.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnRefuse.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefuse.Location = New System.Drawing.Point(713, 615)
        Me.btnRefuse.Name = "btnRefuse"
        Me.btnRefuse.Size = New System.Drawing.Size(280, 45)
        Me.btnRefuse.TabIndex = 3
        Me.btnRefuse.Text = "btnRefuse"
        Me.btnRefuse.UseVisualStyleBackColor = True
        '
        'frmEULA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnRefuse
        Me.ClientSize = New System.Drawing.Size(1018, 675)
        Me.Controls.Add(Me.btnRefuse)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnAccept)
        Me.Controls.Add(Me.txtEULA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmEULA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmEULA"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtEULA As System.Windows.Forms.RichTextBox
    Friend WithEvents btnAccept As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnRefuse As System.Windows.Forms.Button
End Class
