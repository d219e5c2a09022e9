<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SPM2BERM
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
        Me.lblInputFile = New System.Windows.Forms.Label()
        Me.txtInputFile = New System.Windows.Forms.TextBox()
        Me.btnInputFile = New System.Windows.Forms.Button()
        Me.rdoSingle = New System.Windows.Forms.RadioButton()
        Me.rdoSplit = New System.Windows.Forms.RadioButton()
        Me.rdoContinuous = New System.Windows.Forms.RadioButton()
        Me.lblElevation1 = New System.Windows.Forms.Label()
        Me.txtElevation1 = New System.Windows.Forms.TextBox()
        Me.lblWidth1 = New System.Windows.Forms.Label()
        Me.txtWidth1 = New System.Windows.Forms.TextBox()
        Me.lblSlope1 = New System.Windows.Forms.Label()
        Me.txtSlope1 = New System.Windows.Forms.TextBox()
        Me.lblElevation2 = New System.Windows.Forms.Label()
        Me.txtElevation2 = New System.Windows.Forms.TextBox()
        Me.lblWidth2 = New System.Windows.Forms.Label()
        Me.txtWidth2 = New System.Windows.Forms.TextBox()
        Me.lblSlope2 = New System.Windows.Forms.Label()
        Me.txtSlope2 = New System.Windows.Forms.TextBox()
        Me.lblOutputFile = New System.Windows.Forms.Label()
        Me.txtOutputFile = New System.Windows.Forms.TextBox()
        Me.btnOutputFile = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInputFile
        '
        Me.lblInputFile.AutoSize = True
        Me.lblInputFile.Location = New System.Drawing.Point(15, 15)
        Me.lblInputFile.Name = "lblInputFile"
        Me.lblInputFile.TabIndex = 0
        Me.lblInputFile.Text = "SPM File:"
        '
        'txtInputFile
        '
        Me.txtInputFile.Location = New System.Drawing.Point(110, 12)
        Me.txtInputFile.Name = "txtInputFile"
        Me.txtInputFile.Size = New System.Drawing.Size(340, 20)
        Me.txtInputFile.TabIndex = 1
        '
        'btnInputFile
        '
        Me.btnInputFile.Location = New System.Drawing.Point(460, 10)
        Me.btnInputFile.Name = "btnInputFile"
        Me.btnInputFile.Size = New System.Drawing.Size(35, 23)
        Me.btnInputFile.TabIndex = 2
        Me.btnInputFile.Text = "..."
        Me.btnInputFile.UseVisualStyleBackColor = True
        '
        'rdoSingle
        '
        Me.rdoSingle.Location = New System.Drawing.Point(110, 45)
        Me.rdoSingle.Name = "rdoSingle"
        Me.rdoSingle.Size = New System.Drawing.Size(0, 23)
        Me.rdoSingle.TabIndex = 3
        Me.rdoSingle.AutoSize = True
        Me.rdoSingle.Text = "Single"
        '
        'rdoSplit
        '
        Me.rdoSplit.Location = New System.Drawing.Point(200, 45)
        Me.rdoSplit.Name = "rdoSplit"
        Me.rdoSplit.Size = New System.Drawing.Size(0, 23)
        Me.rdoSplit.TabIndex = 4
        Me.rdoSplit.AutoSize = True
        Me.rdoSplit.Text = "Split"
        '
        'rdoContinuous
        '
        Me.rdoContinuous.Location = New System.Drawing.Point(290, 45)
        Me.rdoContinuous.Name = "rdoContinuous"
        Me.rdoContinuous.Size = New System.Drawing.Size(0, 23)
        Me.rdoContinuous.TabIndex = 5
        Me.rdoContinuous.AutoSize = True
        Me.rdoContinuous.Text = "Continuous"
        '
        'lblElevation1
        '
        Me.lblElevation1.AutoSize = True
        Me.lblElevation1.Location = New System.Drawing.Point(15, 83)
        Me.lblElevation1.Name = "lblElevation1"
        Me.lblElevation1.TabIndex = 6
        Me.lblElevation1.Text = "Elevation 1:"
        '
        'txtElevation1
        '
        Me.txtElevation1.Location = New System.Drawing.Point(90, 80)
        Me.txtElevation1.Name = "txtElevation1"
        Me.txtElevation1.Size = New System.Drawing.Size(75, 20)
        Me.txtElevation1.TabIndex = 7
        '
        'lblWidth1
        '
        Me.lblWidth1.AutoSize = True
        Me.lblWidth1.Location = New System.Drawing.Point(180, 83)
        Me.lblWidth1.Name = "lblWidth1"
        Me.lblWidth1.TabIndex = 8
        Me.lblWidth1.Text = "Width 1:"
        '
        'txtWidth1
        '
        Me.txtWidth1.Location = New System.Drawing.Point(255, 80)
        Me.txtWidth1.Name = "txtWidth1"
        Me.txtWidth1.Size = New System.Drawing.Size(75, 20)
        Me.txtWidth1.TabIndex = 9
        '
        'lblSlope1
        '
        Me.lblSlope1.AutoSize = True
        Me.lblSlope1.Location = New System.Drawing.Point(345, 83)
        Me.lblSlope1.Name = "lblSlope1"
        Me.lblSlope1.TabIndex = 10
        Me.lblSlope1.Text = "Slope 1:"
        '
        'txtSlope1
        '
        Me.txtSlope1.Location = New System.Drawing.Point(420, 80)
        Me.txtSlope1.Name = "txtSlope1"
        Me.txtSlope1.Size = New System.Drawing.Size(75, 20)
        Me.txtSlope1.TabIndex = 11
        '
        'lblElevation2
        '
        Me.lblElevation2.AutoSize = True
        Me.lblElevation2.Location = New System.Drawing.Point(15, 113)
        Me.lblElevation2.Name = "lblElevation2"
        Me.lblElevation2.TabIndex = 12
        Me.lblElevation2.Text = "Elevation 2:"
        '
        'txtElevation2
        '
        Me.txtElevation2.Location = New System.Drawing.Point(90, 110)
        Me.txtElevation2.Name = "txtElevation2"
        Me.txtElevation2.Size = New System.Drawing.Size(75, 20)
        Me.txtElevation2.TabIndex = 13
        '
        'lblWidth2
        '
        Me.lblWidth2.AutoSize = True
        Me.lblWidth2.Location = New System.Drawing.Point(180, 113)
        Me.lblWidth2.Name = "lblWidth2"
        Me.lblWidth2.TabIndex = 14
        Me.lblWidth2.Text = "Width 2:"
        '
        'txtWidth2
        '
        Me.txtWidth2.Location = New System.Drawing.Point(255, 110)
        Me.txtWidth2.Name = "txtWidth2"
        Me.txtWidth2.Size = New System.Drawing.Size(75, 20)
        Me.txtWidth2.TabIndex = 15
        '
        'lblSlope2
        '
        Me.lblSlope2.AutoSize = True
        Me.lblSlope2.Location = New System.Drawing.Point(345, 113)
        Me.lblSlope2.Name = "lblSlope2"
        Me.lblSlope2.TabIndex = 16
        Me.lblSlope2.Text = "Slope 2:"
        '
        'txtSlope2
        '
        Me.txtSlope2.Location = New System.Drawing.Point(420, 110)
        Me.txtSlope2.Name = "txtSlope2"
        Me.txtSlope2.Size = New System.Drawing.Size(75, 20)
        Me.txtSlope2.TabIndex = 17
        '
        'lblOutputFile
        '
        Me.lblOutputFile.AutoSize = True
        Me.lblOutputFile.Location = New System.Drawing.Point(15, 153)
        Me.lblOutputFile.Name = "lblOutputFile"
        Me.lblOutputFile.TabIndex = 18
        Me.lblOutputFile.Text = "UPL File:"
        '
        'txtOutputFile
        '
        Me.txtOutputFile.Location = New System.Drawing.Point(110, 150)
        Me.txtOutputFile.Name = "txtOutputFile"
        Me.txtOutputFile.Size = New System.Drawing.Size(340, 20)
        Me.txtOutputFile.TabIndex = 19
        '
        'btnOutputFile
        '
        Me.btnOutputFile.Location = New System.Drawing.Point(460, 148)
        Me.btnOutputFile.Name = "btnOutputFile"
        Me.btnOutputFile.Size = New System.Drawing.Size(35, 23)
        Me.btnOutputFile.TabIndex = 20
        Me.btnOutputFile.Text = "..."
        Me.btnOutputFile.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(340, 185)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 21
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(420, 185)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 22
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'SPM2BERM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 220)
        Me.Controls.Add(Me.lblInputFile)
        Me.Controls.Add(Me.txtInputFile)
        Me.Controls.Add(Me.btnInputFile)
        Me.Controls.Add(Me.rdoSingle)
        Me.Controls.Add(Me.rdoSplit)
        Me.Controls.Add(Me.rdoContinuous)
        Me.Controls.Add(Me.lblElevation1)
        Me.Controls.Add(Me.txtElevation1)
        Me.Controls.Add(Me.lblWidth1)
        Me.Controls.Add(Me.txtWidth1)
        Me.Controls.Add(Me.lblSlope1)
        Me.Controls.Add(Me.txtSlope1)
        Me.Controls.Add(Me.lblElevation2)
        Me.Controls.Add(Me.txtElevation2)
        Me.Controls.Add(Me.lblWidth2)
        Me.Controls.Add(Me.txtWidth2)
        Me.Controls.Add(Me.lblSlope2)
        Me.Controls.Add(Me.txtSlope2)
        Me.Controls.Add(Me.lblOutputFile)
        Me.Controls.Add(Me.txtOutputFile)
        Me.Controls.Add(Me.btnOutputFile)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnExit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SPM2BERM"
        Me.Text = "Add Berm to SPM File"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInputFile As System.Windows.Forms.Label
    Friend WithEvents txtInputFile As System.Windows.Forms.TextBox
    Friend WithEvents btnInputFile As System.Windows.Forms.Button
    Friend WithEvents rdoSingle As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSplit As System.Windows.Forms.RadioButton
    Friend WithEvents rdoContinuous As System.Windows.Forms.RadioButton
    Friend WithEvents lblElevation1 As System.Windows.Forms.Label
    Friend WithEvents txtElevation1 As System.Windows.Forms.TextBox
    Friend WithEvents lblWidth1 As System.Windows.Forms.Label
    Friend WithEvents txtWidth1 As System.Windows.Forms.TextBox
    Friend WithEvents lblSlope1 As System.Windows.Forms.Label
    Friend WithEvents txtSlope1 As System.Windows.Forms.TextBox
    Friend WithEvents lblElevation2 As System.Windows.Forms.Label
    Friend WithEvents txtElevation2 As System.Windows.Forms.TextBox
    Friend WithEvents lblWidth2 As System.Windows.Forms.Label
    Friend WithEvents txtWidth2 As System.Windows.Forms.TextBox
    Friend WithEvents lblSlope2 As System.Windows.Forms.Label
    Friend WithEvents txtSlope2 As System.Windows.Forms.TextBox
    Friend WithEvents lblOutputFile As System.Windows.Forms.Label
    Friend WithEvents txtOutputFile As System.Windows.Forms.TextBox
    Friend WithEvents btnOutputFile As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
