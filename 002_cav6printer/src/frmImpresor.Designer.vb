<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImpresor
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
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.Button2 = New System.Windows.Forms.Button
        Me.rdbColor = New System.Windows.Forms.RadioButton
        Me.rdbGray = New System.Windows.Forms.RadioButton
        Me.rdbMono = New System.Windows.Forms.RadioButton
        Me.btninstall = New System.Windows.Forms.Button
        Me.btnuninstall = New System.Windows.Forms.Button
        Me.btnProcess = New System.Windows.Forms.Button
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(164, 55)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "imprimir"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'rdbColor
        '
        Me.rdbColor.AutoSize = True
        Me.rdbColor.Checked = True
        Me.rdbColor.Location = New System.Drawing.Point(75, 111)
        Me.rdbColor.Name = "rdbColor"
        Me.rdbColor.Size = New System.Drawing.Size(49, 17)
        Me.rdbColor.TabIndex = 2
        Me.rdbColor.TabStop = True
        Me.rdbColor.Text = "Color"
        Me.rdbColor.UseVisualStyleBackColor = True
        '
        'rdbGray
        '
        Me.rdbGray.AutoSize = True
        Me.rdbGray.Location = New System.Drawing.Point(75, 134)
        Me.rdbGray.Name = "rdbGray"
        Me.rdbGray.Size = New System.Drawing.Size(72, 17)
        Me.rdbGray.TabIndex = 3
        Me.rdbGray.Text = "Grayscale"
        Me.rdbGray.UseVisualStyleBackColor = True
        '
        'rdbMono
        '
        Me.rdbMono.AutoSize = True
        Me.rdbMono.Location = New System.Drawing.Point(75, 162)
        Me.rdbMono.Name = "rdbMono"
        Me.rdbMono.Size = New System.Drawing.Size(92, 17)
        Me.rdbMono.TabIndex = 4
        Me.rdbMono.Text = "Monocromatic"
        Me.rdbMono.UseVisualStyleBackColor = True
        '
        'btninstall
        '
        Me.btninstall.Location = New System.Drawing.Point(25, 13)
        Me.btninstall.Name = "btninstall"
        Me.btninstall.Size = New System.Drawing.Size(75, 23)
        Me.btninstall.TabIndex = 5
        Me.btninstall.Text = "install"
        Me.btninstall.UseVisualStyleBackColor = True
        '
        'btnuninstall
        '
        Me.btnuninstall.Location = New System.Drawing.Point(25, 43)
        Me.btnuninstall.Name = "btnuninstall"
        Me.btnuninstall.Size = New System.Drawing.Size(75, 23)
        Me.btnuninstall.TabIndex = 6
        Me.btnuninstall.Text = "uninstall"
        Me.btnuninstall.UseVisualStyleBackColor = True
        '
        'btnProcess
        '
        Me.btnProcess.Location = New System.Drawing.Point(25, 205)
        Me.btnProcess.Name = "btnProcess"
        Me.btnProcess.Size = New System.Drawing.Size(75, 23)
        Me.btnProcess.TabIndex = 7
        Me.btnProcess.Text = "Process"
        Me.btnProcess.UseVisualStyleBackColor = True
        '
        'txtInput
        '
        Me.txtInput.AllowDrop = True
        Me.txtInput.Location = New System.Drawing.Point(106, 208)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(166, 20)
        Me.txtInput.TabIndex = 8
        Me.txtInput.Text = "c:\temp\ca\caprn_25.xps"
        '
        'frmImpresor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 262)
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.btnProcess)
        Me.Controls.Add(Me.btnuninstall)
        Me.Controls.Add(Me.btninstall)
        Me.Controls.Add(Me.rdbMono)
        Me.Controls.Add(Me.rdbGray)
        Me.Controls.Add(Me.rdbColor)
        Me.Controls.Add(Me.Button2)
        Me.Name = "frmImpresor"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents rdbColor As System.Windows.Forms.RadioButton
    Friend WithEvents rdbGray As System.Windows.Forms.RadioButton
    Friend WithEvents rdbMono As System.Windows.Forms.RadioButton
    Friend WithEvents btninstall As System.Windows.Forms.Button
    Friend WithEvents btnuninstall As System.Windows.Forms.Button
    Friend WithEvents btnProcess As System.Windows.Forms.Button
    Friend WithEvents txtInput As System.Windows.Forms.TextBox

End Class
