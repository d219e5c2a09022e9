<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CISelectRange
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
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboRiver = New System.Windows.Forms.ComboBox
        Me.cboRevetName = New System.Windows.Forms.ComboBox
        Me.cboRevetCode = New System.Windows.Forms.ComboBox
        Me.cboRange = New System.Windows.Forms.ComboBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.cboSurveyYear = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(50, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "River:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(50, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Revetment:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(50, 150)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Revetment Code:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(50, 200)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Range:"
        '
        'cboRiver
        '
        Me.cboRiver.FormattingEnabled = True
        Me.cboRiver.Location = New System.Drawing.Point(200, 50)
        Me.cboRiver.Name = "cboRiver"
        Me.cboRiver.Size = New System.Drawing.Size(150, 21)
        Me.cboRiver.TabIndex = 17
        '
        'cboRevetName
        '
        Me.cboRevetName.FormattingEnabled = True
        Me.cboRevetName.Location = New System.Drawing.Point(200, 100)
        Me.cboRevetName.Name = "cboRevetName"
        Me.cboRevetName.Size = New System.Drawing.Size(150, 21)
        Me.cboRevetName.TabIndex = 18
        '
        'cboRevetCode
        '
        Me.cboRevetCode.FormattingEnabled = True
        Me.cboRevetCode.Location = New System.Drawing.Point(200, 150)
        Me.cboRevetCode.Name = "cboRevetCode"
        Me.cboRevetCode.Size = New System.Drawing.Size(150, 21)
        Me.cboRevetCode.TabIndex = 19
        '
        'cboRange
        '
        Me.cboRange.FormattingEnabled = True
        Me.cboRange.Location = New System.Drawing.Point(200, 200)
        Me.cboRange.Name = "cboRange"
        Me.cboRange.Size = New System.Drawing.Size(150, 21)
        Me.cboRange.TabIndex = 20
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(100, 350)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 21
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(200, 350)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 27
        Me.btnExit.Text = "Cancel"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'cboSurveyYear
        '
        Me.cboSurveyYear.FormattingEnabled = True
        Me.cboSurveyYear.Location = New System.Drawing.Point(200, 250)
        Me.cboSurveyYear.Name = "cboSurveyYear"
        Me.cboSurveyYear.Size = New System.Drawing.Size(150, 21)
        Me.cboSurveyYear.TabIndex = 35
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(50, 250)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Survey Year:"
        '
        'CISelectRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 402)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboSurveyYear)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cboRange)
        Me.Controls.Add(Me.cboRevetCode)
        Me.Controls.Add(Me.cboRevetName)
        Me.Controls.Add(Me.cboRiver)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Name = "CISelectRange"
        Me.Text = "CI Select Range"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboRiver As System.Windows.Forms.ComboBox
    Friend WithEvents cboRevetName As System.Windows.Forms.ComboBox
    Friend WithEvents cboRevetCode As System.Windows.Forms.ComboBox
    Friend WithEvents cboRange As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents cboSurveyYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
