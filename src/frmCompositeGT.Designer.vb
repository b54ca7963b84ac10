<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompositeGT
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
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDescription1 = New System.Windows.Forms.Label
        Me.cmbDirection1 = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblDescription2 = New System.Windows.Forms.Label
        Me.cmbDirection2 = New System.Windows.Forms.ComboBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lblErr = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbGT1 = New System.Windows.Forms.ComboBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbGT2 = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Transformation 1"
        '
        'lblDescription1
        '
        Me.lblDescription1.AutoSize = True
        Me.lblDescription1.Location = New System.Drawing.Point(12, 63)
        Me.lblDescription1.Name = "lblDescription1"
        Me.lblDescription1.Size = New System.Drawing.Size(67, 13)
        Me.lblDescription1.TabIndex = 2
        Me.lblDescription1.Text = "description 1"
        '
        'cmbDirection1
        '
        Me.cmbDirection1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDirection1.FormattingEnabled = True
        Me.cmbDirection1.Items.AddRange(New Object() {"Forward", "Reverse"})
        Me.cmbDirection1.Location = New System.Drawing.Point(219, 30)
        Me.cmbDirection1.Name = "cmbDirection1"
        Me.cmbDirection1.Size = New System.Drawing.Size(165, 21)
        Me.cmbDirection1.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Transformation 2"
        '
        'lblDescription2
        '
        Me.lblDescription2.AutoSize = True
        Me.lblDescription2.Location = New System.Drawing.Point(12, 144)
        Me.lblDescription2.Name = "lblDescription2"
        Me.lblDescription2.Size = New System.Drawing.Size(67, 13)
        Me.lblDescription2.TabIndex = 2
        Me.lblDescription2.Text = "description 2"
        '
        'cmbDirection2
        '
        Me.cmbDirection2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDirection2.FormattingEnabled = True
        Me.cmbDirection2.Items.AddRange(New Object() {"Forward", "Reverse"})
        Me.cmbDirection2.Location = New System.Drawing.Point(222, 111)
        Me.cmbDirection2.Name = "cmbDirection2"
        Me.cmbDirection2.Size = New System.Drawing.Size(165, 21)
        Me.cmbDirection2.TabIndex = 3
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(366, 221)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(49, 25)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(421, 221)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(51, 25)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(12, 189)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(321, 26)
        Me.lblMessage.TabIndex = 5
        '
        'lblErr
        '
        Me.lblErr.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblErr.Location = New System.Drawing.Point(12, 224)
        Me.lblErr.Name = "lblErr"
        Me.lblErr.Size = New System.Drawing.Size(321, 26)
        Me.lblErr.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 167)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(129, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Composite Transformation"
        '
        'cmbGT1
        '
        Me.cmbGT1.FormattingEnabled = True
        Me.cmbGT1.Location = New System.Drawing.Point(12, 30)
        Me.cmbGT1.Name = "cmbGT1"
        Me.cmbGT1.Size = New System.Drawing.Size(201, 21)
        Me.cmbGT1.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.cmbGT1, "Enter geotransformation code or select from list")
        '
        'cmbGT2
        '
        Me.cmbGT2.FormattingEnabled = True
        Me.cmbGT2.Location = New System.Drawing.Point(15, 111)
        Me.cmbGT2.Name = "cmbGT2"
        Me.cmbGT2.Size = New System.Drawing.Size(201, 21)
        Me.cmbGT2.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmbGT2, "Enter geotransformation code or select from list")
        '
        'frmCompositeGT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 258)
        Me.Controls.Add(Me.cmbGT2)
        Me.Controls.Add(Me.cmbGT1)
        Me.Controls.Add(Me.lblErr)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmbDirection2)
        Me.Controls.Add(Me.cmbDirection1)
        Me.Controls.Add(Me.lblDescription2)
        Me.Controls.Add(Me.lblDescription1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmCompositeGT"
        Me.Text = "frmCompositeGT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDescription1 As System.Windows.Forms.Label
    Friend WithEvents cmbDirection1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDescription2 As System.Windows.Forms.Label
    Friend WithEvents cmbDirection2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblErr As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbGT1 As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmbGT2 As System.Windows.Forms.ComboBox
End Class
