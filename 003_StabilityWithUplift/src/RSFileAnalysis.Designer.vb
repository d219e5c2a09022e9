<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RSFileAnalysis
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnInputFolder = New System.Windows.Forms.Button()
        Me.btnOutputFolder = New System.Windows.Forms.Button()
        Me.btnAnalyzeFiles = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.txtBermElev1 = New System.Windows.Forms.TextBox()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.rtb1 = New System.Windows.Forms.RichTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtBankAWOffset = New System.Windows.Forms.TextBox()
        Me.rdoBank = New System.Windows.Forms.RadioButton()
        Me.rdoLevee = New System.Windows.Forms.RadioButton()
        Me.cboToFile = New System.Windows.Forms.ComboBox()
        Me.cboFromFile = New System.Windows.Forms.ComboBox()
        Me.txtOutputFolder = New System.Windows.Forms.TextBox()
        Me.txtInputFolder = New System.Windows.Forms.TextBox()
        Me.groupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Input File Path:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Output File Path:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(65, 130)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "File Limits:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(265, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(23, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "To:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(130, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(33, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "From:"
        '
        'btnInputFolder
        '
        Me.btnInputFolder.Location = New System.Drawing.Point(470, 25)
        Me.btnInputFolder.Name = "btnInputFolder"
        Me.btnInputFolder.Size = New System.Drawing.Size(29, 23)
        Me.btnInputFolder.TabIndex = 2
        Me.btnInputFolder.Text = "..."
        Me.btnInputFolder.UseVisualStyleBackColor = True
        '
        'btnOutputFolder
        '
        Me.btnOutputFolder.Location = New System.Drawing.Point(470, 75)
        Me.btnOutputFolder.Name = "btnOutputFolder"
        Me.btnOutputFolder.Size = New System.Drawing.Size(29, 23)
        Me.btnOutputFolder.TabIndex = 4
        Me.btnOutputFolder.Text = "..."
        Me.btnOutputFolder.UseVisualStyleBackColor = True
        '
        'btnAnalyzeFiles
        '
        Me.btnAnalyzeFiles.Location = New System.Drawing.Point(150, 370)
        Me.btnAnalyzeFiles.Name = "btnAnalyzeFiles"
        Me.btnAnalyzeFiles.Size = New System.Drawing.Size(177, 23)
        Me.btnAnalyzeFiles.TabIndex = 30
        Me.btnAnalyzeFiles.Text = "Analyze Files"
        Me.btnAnalyzeFiles.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(200, 400)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 31
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'txtBermElev1
        '
        Me.txtBermElev1.Location = New System.Drawing.Point(110, 30)
        Me.txtBermElev1.Name = "txtBermElev1"
        Me.txtBermElev1.Size = New System.Drawing.Size(50, 20)
        Me.txtBermElev1.TabIndex = 6
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.rtb1)
        Me.groupBox1.Controls.Add(Me.Label7)
        Me.groupBox1.Controls.Add(Me.txtBankAWOffset)
        Me.groupBox1.Controls.Add(Me.rdoBank)
        Me.groupBox1.Controls.Add(Me.rdoLevee)
        Me.groupBox1.Location = New System.Drawing.Point(88, 194)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(340, 123)
        Me.groupBox1.TabIndex = 20
        Me.groupBox1.TabStop = False
        '
        'rtb1
        '
        Me.rtb1.BackColor = System.Drawing.SystemColors.Control
        Me.rtb1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb1.Location = New System.Drawing.Point(200, 58)
        Me.rtb1.Name = "rtb1"
        Me.rtb1.ReadOnly = True
        Me.rtb1.Size = New System.Drawing.Size(131, 30)
        Me.rtb1.TabIndex = 36
        Me.rtb1.TabStop = False
        Me.rtb1.Text = "Distance From -5' Elev " & Global.Microsoft.VisualBasic.ChrW(10) & "To Begin Actve Wedge"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(200, 63)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(0, 13)
        Me.Label7.TabIndex = 35
        '
        'txtBankAWOffset
        '
        Me.txtBankAWOffset.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "txtBankAWOffset_Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtBankAWOffset.Location = New System.Drawing.Point(110, 60)
        Me.txtBankAWOffset.Name = "txtBankAWOffset"
        Me.txtBankAWOffset.Size = New System.Drawing.Size(75, 20)
        Me.txtBankAWOffset.TabIndex = 23
        Me.txtBankAWOffset.Text = My.MySettings.Default.txtBankAWOffset_Text
        '
        'rdoBank
        '
        Me.rdoBank.AutoSize = True
        Me.rdoBank.Checked = My.MySettings.Default.rdoBank_Checked
        Me.rdoBank.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "rdoBank_Checked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rdoBank.Location = New System.Drawing.Point(20, 60)
        Me.rdoBank.Name = "rdoBank"
        Me.rdoBank.Size = New System.Drawing.Size(50, 17)
        Me.rdoBank.TabIndex = 22
        Me.rdoBank.TabStop = True
        Me.rdoBank.Text = "Bank"
        Me.rdoBank.UseVisualStyleBackColor = True
        '
        'rdoLevee
        '
        Me.rdoLevee.AutoSize = True
        Me.rdoLevee.Checked = My.MySettings.Default.rdoLevee_Checked
        Me.rdoLevee.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "rdoLevee_Checked", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.rdoLevee.Location = New System.Drawing.Point(20, 30)
        Me.rdoLevee.Name = "rdoLevee"
        Me.rdoLevee.Size = New System.Drawing.Size(55, 17)
        Me.rdoLevee.TabIndex = 21
        Me.rdoLevee.TabStop = True
        Me.rdoLevee.Text = "Levee"
        Me.rdoLevee.UseVisualStyleBackColor = True
        '
        'cboToFile
        '
        Me.cboToFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ToFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboToFile.FormattingEnabled = True
        Me.cboToFile.Location = New System.Drawing.Point(260, 125)
        Me.cboToFile.Name = "cboToFile"
        Me.cboToFile.Size = New System.Drawing.Size(121, 21)
        Me.cboToFile.TabIndex = 11
        Me.cboToFile.Text = My.MySettings.Default.ToFile
        '
        'cboFromFile
        '
        Me.cboFromFile.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "FromFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cboFromFile.FormattingEnabled = True
        Me.cboFromFile.Location = New System.Drawing.Point(125, 125)
        Me.cboFromFile.Name = "cboFromFile"
        Me.cboFromFile.Size = New System.Drawing.Size(120, 21)
        Me.cboFromFile.TabIndex = 10
        Me.cboFromFile.Text = My.MySettings.Default.FromFile
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "OutputFolder", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtOutputFolder.Location = New System.Drawing.Point(12, 75)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(450, 20)
        Me.txtOutputFolder.TabIndex = 3
        Me.txtOutputFolder.Text = My.MySettings.Default.OutputFolder
        '
        'txtInputFolder
        '
        Me.txtInputFolder.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "InputFolder", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtInputFolder.Location = New System.Drawing.Point(12, 25)
        Me.txtInputFolder.Name = "txtInputFolder"
        Me.txtInputFolder.Size = New System.Drawing.Size(450, 20)
        Me.txtInputFolder.TabIndex = 1
        Me.txtInputFolder.Text = My.MySettings.Default.InputFolder
        '
        'RSFileAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 432)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnAnalyzeFiles)
        Me.Controls.Add(Me.btnOutputFolder)
        Me.Controls.Add(Me.btnInputFolder)
        Me.Controls.Add(Me.cboToFile)
        Me.Controls.Add(Me.cboFromFile)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtOutputFolder)
        Me.Controls.Add(Me.txtInputFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "RSFileAnalysis"
        Me.Text = "Analyze Files"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboFromFile As System.Windows.Forms.ComboBox
    Friend WithEvents cboToFile As System.Windows.Forms.ComboBox
    Private WithEvents btnInputFolder As System.Windows.Forms.Button
    Private WithEvents btnOutputFolder As System.Windows.Forms.Button
    Friend WithEvents btnAnalyzeFiles As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents txtBermElev1 As System.Windows.Forms.TextBox
    Friend WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rtb1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtBankAWOffset As System.Windows.Forms.TextBox
    Friend WithEvents rdoBank As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLevee As System.Windows.Forms.RadioButton
End Class
