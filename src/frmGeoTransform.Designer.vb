<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGeoTransform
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
        Me.lstGCS = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMapGCS = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbGeoTransform = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblMethod = New System.Windows.Forms.Label
        Me.cmdNewComposite = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdPulkovoToGoogle = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lstGCS
        '
        Me.lstGCS.FormattingEnabled = True
        Me.lstGCS.Location = New System.Drawing.Point(22, 25)
        Me.lstGCS.Name = "lstGCS"
        Me.lstGCS.Size = New System.Drawing.Size(410, 173)
        Me.lstGCS.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Convert from"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 211)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(25, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Into"
        '
        'txtMapGCS
        '
        Me.txtMapGCS.Enabled = False
        Me.txtMapGCS.Location = New System.Drawing.Point(22, 227)
        Me.txtMapGCS.Name = "txtMapGCS"
        Me.txtMapGCS.Size = New System.Drawing.Size(411, 20)
        Me.txtMapGCS.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 259)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Using"
        '
        'cmbGeoTransform
        '
        Me.cmbGeoTransform.FormattingEnabled = True
        Me.cmbGeoTransform.Location = New System.Drawing.Point(22, 279)
        Me.cmbGeoTransform.Name = "cmbGeoTransform"
        Me.cmbGeoTransform.Size = New System.Drawing.Size(409, 21)
        Me.cmbGeoTransform.Sorted = True
        Me.cmbGeoTransform.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 316)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Method"
        '
        'lblMethod
        '
        Me.lblMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMethod.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMethod.Location = New System.Drawing.Point(22, 337)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(408, 134)
        Me.lblMethod.TabIndex = 6
        '
        'cmdNewComposite
        '
        Me.cmdNewComposite.Location = New System.Drawing.Point(447, 281)
        Me.cmdNewComposite.Name = "cmdNewComposite"
        Me.cmdNewComposite.Size = New System.Drawing.Size(117, 26)
        Me.cmdNewComposite.TabIndex = 7
        Me.cmdNewComposite.Text = "New Composite ..."
        Me.cmdNewComposite.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(447, 424)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 26)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(447, 451)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 26)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdPulkovoToGoogle
        '
        Me.cmdPulkovoToGoogle.Location = New System.Drawing.Point(447, 309)
        Me.cmdPulkovoToGoogle.Name = "cmdPulkovoToGoogle"
        Me.cmdPulkovoToGoogle.Size = New System.Drawing.Size(117, 35)
        Me.cmdPulkovoToGoogle.TabIndex = 7
        Me.cmdPulkovoToGoogle.Text = "New GoogleToPulkovo"
        Me.cmdPulkovoToGoogle.UseVisualStyleBackColor = True
        '
        'frmGeoTransform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 480)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdPulkovoToGoogle)
        Me.Controls.Add(Me.cmdNewComposite)
        Me.Controls.Add(Me.lblMethod)
        Me.Controls.Add(Me.cmbGeoTransform)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtMapGCS)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstGCS)
        Me.Name = "frmGeoTransform"
        Me.Text = "Geographic coordinate system transformation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstGCS As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMapGCS As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbGeoTransform As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblMethod As System.Windows.Forms.Label
    Friend WithEvents cmdNewComposite As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdPulkovoToGoogle As System.Windows.Forms.Button
End Class
