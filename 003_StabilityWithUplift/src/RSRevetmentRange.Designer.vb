<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RSRevetmentRange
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
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.groupBox1 = New System.Windows.Forms.GroupBox
        Me.rtb1 = New System.Windows.Forms.RichTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtBankAWOffset = New System.Windows.Forms.TextBox
        Me.rdoBank = New System.Windows.Forms.RadioButton
        Me.rdoLevee = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnOutputFolder = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabPageCI = New System.Windows.Forms.TabPage
        Me.cboRiver = New System.Windows.Forms.ComboBox
        Me.cboRevetName = New System.Windows.Forms.ComboBox
        Me.cboSurveyYear = New System.Windows.Forms.ComboBox
        Me.cboLowerRange = New System.Windows.Forms.ComboBox
        Me.cboRevetCode = New System.Windows.Forms.ComboBox
        Me.cboUpperRange = New System.Windows.Forms.ComboBox
        Me.tabPageLmn830 = New System.Windows.Forms.TabPage
        Me.cboLowerRange2 = New System.Windows.Forms.ComboBox
        Me.cboUpperRange2 = New System.Windows.Forms.ComboBox
        Me.cboName = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnLmn830FileName = New System.Windows.Forms.Button
        Me.txtLmn830FileName = New System.Windows.Forms.TextBox
        Me.tabPageScanCurrent = New System.Windows.Forms.TabPage
        Me.cboScanCurrentSingleStratum = New System.Windows.Forms.ComboBox
        Me.txtScanCurrentPWStart = New System.Windows.Forms.TextBox
        Me.txtScanCurrentAWStart = New System.Windows.Forms.TextBox
        Me.cbScanCurrentSingleSetPWStart = New System.Windows.Forms.CheckBox
        Me.cbScanCurrentSingleSetAWStart = New System.Windows.Forms.CheckBox
        Me.rdoScanCurrentSingle = New System.Windows.Forms.RadioButton
        Me.rdoScanCurrentAll = New System.Windows.Forms.RadioButton
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnLmn830File = New System.Windows.Forms.Button
        Me.txtInputFile = New System.Windows.Forms.TextBox
        Me.txtOutputFolder = New System.Windows.Forms.TextBox
        Me.groupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabPageCI.SuspendLayout()
        Me.tabPageLmn830.SuspendLayout()
        Me.tabPageScanCurrent.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(40, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "River:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(40, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Revetment:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 130)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Revetment Code:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 180)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Upper Range:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(100, 560)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 80
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(200, 560)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 81
        Me.btnExit.Text = "Cancel"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 230)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Lower Range:"
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.rtb1)
        Me.groupBox1.Controls.Add(Me.Label7)
        Me.groupBox1.Controls.Add(Me.txtBankAWOffset)
        Me.groupBox1.Controls.Add(Me.rdoBank)
        Me.groupBox1.Controls.Add(Me.rdoLevee)
        Me.groupBox1.Location = New System.Drawing.Point(30, 400)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(340, 90)
        Me.groupBox1.TabIndex = 32
        Me.groupBox1.TabStop = False
        '
        'rtb1
        '
        Me.rtb1.BackColor = System.Drawing.SystemColors.Control
        Me.rtb1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb1.Location = New System.Drawing.Point(200, 50)
        Me.rtb1.Name = "rtb1"
        Me.rtb1.ReadOnly = True
        Me.rtb1.Size = New System.Drawing.Size(131, 30)
        Me.rtb1.TabIndex = 36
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
        Me.txtBankAWOffset.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.StabilityWithUplift.My.MySettings.Default, "txtBankAWOffset_Text", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtBankAWOffset.Location = New System.Drawing.Point(110, 50)
        Me.txtBankAWOffset.Name = "txtBankAWOffset"
        Me.txtBankAWOffset.Size = New System.Drawing.Size(75, 20)
        Me.txtBankAWOffset.TabIndex = 62
        Me.txtBankAWOffset.Text = Global.StabilityWithUplift.My.MySettings.Default.txtBankAWOffset_Text
        '
        'rdoBank
        '
        Me.rdoBank.AutoSize = True
        Me.rdoBank.Location = New System.Drawing.Point(20, 50)
        Me.rdoBank.Name = "rdoBank"
        Me.rdoBank.Size = New System.Drawing.Size(50, 17)
        Me.rdoBank.TabIndex = 61
        Me.rdoBank.TabStop = True
        Me.rdoBank.Text = "Bank"
        Me.rdoBank.UseVisualStyleBackColor = True
        '
        'rdoLevee
        '
        Me.rdoLevee.AutoSize = True
        Me.rdoLevee.Location = New System.Drawing.Point(20, 20)
        Me.rdoLevee.Name = "rdoLevee"
        Me.rdoLevee.Size = New System.Drawing.Size(55, 17)
        Me.rdoLevee.TabIndex = 60
        Me.rdoLevee.TabStop = True
        Me.rdoLevee.Text = "Levee"
        Me.rdoLevee.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(40, 280)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Survey Year:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(50, 500)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 13)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Output Folder:"
        '
        'btnOutputFolder
        '
        Me.btnOutputFolder.Location = New System.Drawing.Point(345, 520)
        Me.btnOutputFolder.Name = "btnOutputFolder"
        Me.btnOutputFolder.Size = New System.Drawing.Size(29, 23)
        Me.btnOutputFolder.TabIndex = 71
        Me.btnOutputFolder.Text = "..."
        Me.btnOutputFolder.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabPageCI)
        Me.TabControl1.Controls.Add(Me.tabPageLmn830)
        Me.TabControl1.Controls.Add(Me.tabPageScanCurrent)
        Me.TabControl1.Location = New System.Drawing.Point(30, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(340, 380)
        Me.TabControl1.TabIndex = 1
        '
        'tabPageCI
        '
        Me.tabPageCI.BackColor = System.Drawing.SystemColors.Control
        Me.tabPageCI.Controls.Add(Me.Label5)
        Me.tabPageCI.Controls.Add(Me.cboRiver)
        Me.tabPageCI.Controls.Add(Me.Label4)
        Me.tabPageCI.Controls.Add(Me.cboRevetName)
        Me.tabPageCI.Controls.Add(Me.cboSurveyYear)
        Me.tabPageCI.Controls.Add(Me.cboLowerRange)
        Me.tabPageCI.Controls.Add(Me.Label6)
        Me.tabPageCI.Controls.Add(Me.cboRevetCode)
        Me.tabPageCI.Controls.Add(Me.cboUpperRange)
        Me.tabPageCI.Controls.Add(Me.Label1)
        Me.tabPageCI.Controls.Add(Me.Label3)
        Me.tabPageCI.Controls.Add(Me.Label2)
        Me.tabPageCI.Location = New System.Drawing.Point(4, 22)
        Me.tabPageCI.Name = "tabPageCI"
        Me.tabPageCI.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageCI.Size = New System.Drawing.Size(332, 354)
        Me.tabPageCI.TabIndex = 0
        Me.tabPageCI.Text = "CI Database"
        '
        'cboRiver
        '
        Me.cboRiver.FormattingEnabled = True
        Me.cboRiver.Location = New System.Drawing.Point(140, 30)
        Me.cboRiver.Name = "cboRiver"
        Me.cboRiver.Size = New System.Drawing.Size(150, 21)
        Me.cboRiver.TabIndex = 1
        '
        'cboRevetName
        '
        Me.cboRevetName.FormattingEnabled = True
        Me.cboRevetName.Location = New System.Drawing.Point(140, 80)
        Me.cboRevetName.Name = "cboRevetName"
        Me.cboRevetName.Size = New System.Drawing.Size(150, 21)
        Me.cboRevetName.TabIndex = 2
        '
        'cboSurveyYear
        '
        Me.cboSurveyYear.FormattingEnabled = True
        Me.cboSurveyYear.Location = New System.Drawing.Point(140, 280)
        Me.cboSurveyYear.Name = "cboSurveyYear"
        Me.cboSurveyYear.Size = New System.Drawing.Size(150, 21)
        Me.cboSurveyYear.TabIndex = 6
        '
        'cboLowerRange
        '
        Me.cboLowerRange.FormattingEnabled = True
        Me.cboLowerRange.Location = New System.Drawing.Point(140, 230)
        Me.cboLowerRange.Name = "cboLowerRange"
        Me.cboLowerRange.Size = New System.Drawing.Size(150, 21)
        Me.cboLowerRange.TabIndex = 5
        '
        'cboRevetCode
        '
        Me.cboRevetCode.FormattingEnabled = True
        Me.cboRevetCode.Location = New System.Drawing.Point(140, 130)
        Me.cboRevetCode.Name = "cboRevetCode"
        Me.cboRevetCode.Size = New System.Drawing.Size(150, 21)
        Me.cboRevetCode.TabIndex = 3
        '
        'cboUpperRange
        '
        Me.cboUpperRange.FormattingEnabled = True
        Me.cboUpperRange.Location = New System.Drawing.Point(140, 180)
        Me.cboUpperRange.Name = "cboUpperRange"
        Me.cboUpperRange.Size = New System.Drawing.Size(150, 21)
        Me.cboUpperRange.TabIndex = 4
        '
        'tabPageLmn830
        '
        Me.tabPageLmn830.BackColor = System.Drawing.SystemColors.Control
        Me.tabPageLmn830.Controls.Add(Me.cboLowerRange2)
        Me.tabPageLmn830.Controls.Add(Me.cboUpperRange2)
        Me.tabPageLmn830.Controls.Add(Me.cboName)
        Me.tabPageLmn830.Controls.Add(Me.Label12)
        Me.tabPageLmn830.Controls.Add(Me.Label11)
        Me.tabPageLmn830.Controls.Add(Me.Label10)
        Me.tabPageLmn830.Controls.Add(Me.Label9)
        Me.tabPageLmn830.Controls.Add(Me.btnLmn830FileName)
        Me.tabPageLmn830.Controls.Add(Me.txtLmn830FileName)
        Me.tabPageLmn830.Location = New System.Drawing.Point(4, 22)
        Me.tabPageLmn830.Name = "tabPageLmn830"
        Me.tabPageLmn830.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageLmn830.Size = New System.Drawing.Size(332, 354)
        Me.tabPageLmn830.TabIndex = 1
        Me.tabPageLmn830.Text = "LMN830"
        '
        'cboLowerRange2
        '
        Me.cboLowerRange2.FormattingEnabled = True
        Me.cboLowerRange2.Location = New System.Drawing.Point(140, 130)
        Me.cboLowerRange2.Name = "cboLowerRange2"
        Me.cboLowerRange2.Size = New System.Drawing.Size(150, 21)
        Me.cboLowerRange2.TabIndex = 43
        '
        'cboUpperRange2
        '
        Me.cboUpperRange2.FormattingEnabled = True
        Me.cboUpperRange2.Location = New System.Drawing.Point(140, 80)
        Me.cboUpperRange2.Name = "cboUpperRange2"
        Me.cboUpperRange2.Size = New System.Drawing.Size(150, 21)
        Me.cboUpperRange2.TabIndex = 42
        '
        'cboName
        '
        Me.cboName.FormattingEnabled = True
        Me.cboName.Location = New System.Drawing.Point(140, 180)
        Me.cboName.Name = "cboName"
        Me.cboName.Size = New System.Drawing.Size(150, 21)
        Me.cboName.TabIndex = 44
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(40, 130)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 13)
        Me.Label12.TabIndex = 40
        Me.Label12.Text = "Lower Range:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(40, 80)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(74, 13)
        Me.Label11.TabIndex = 39
        Me.Label11.Text = "Upper Range:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(40, 180)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(38, 13)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "Name:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(15, 20)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 13)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "Input File:"
        '
        'btnLmn830FileName
        '
        Me.btnLmn830FileName.Location = New System.Drawing.Point(295, 40)
        Me.btnLmn830FileName.Name = "btnLmn830FileName"
        Me.btnLmn830FileName.Size = New System.Drawing.Size(29, 23)
        Me.btnLmn830FileName.TabIndex = 11
        Me.btnLmn830FileName.Text = "..."
        Me.btnLmn830FileName.UseVisualStyleBackColor = True
        '
        'txtLmn830FileName
        '
        Me.txtLmn830FileName.Location = New System.Drawing.Point(15, 40)
        Me.txtLmn830FileName.Name = "txtLmn830FileName"
        Me.txtLmn830FileName.Size = New System.Drawing.Size(275, 20)
        Me.txtLmn830FileName.TabIndex = 10
        '
        'tabPageScanCurrent
        '
        Me.tabPageScanCurrent.Controls.Add(Me.cboScanCurrentSingleStratum)
        Me.tabPageScanCurrent.Controls.Add(Me.txtScanCurrentPWStart)
        Me.tabPageScanCurrent.Controls.Add(Me.txtScanCurrentAWStart)
        Me.tabPageScanCurrent.Controls.Add(Me.cbScanCurrentSingleSetPWStart)
        Me.tabPageScanCurrent.Controls.Add(Me.cbScanCurrentSingleSetAWStart)
        Me.tabPageScanCurrent.Controls.Add(Me.rdoScanCurrentSingle)
        Me.tabPageScanCurrent.Controls.Add(Me.rdoScanCurrentAll)
        Me.tabPageScanCurrent.Location = New System.Drawing.Point(4, 22)
        Me.tabPageScanCurrent.Name = "tabPageScanCurrent"
        Me.tabPageScanCurrent.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageScanCurrent.Size = New System.Drawing.Size(332, 354)
        Me.tabPageScanCurrent.TabIndex = 2
        Me.tabPageScanCurrent.Text = "Scan Current"
        Me.tabPageScanCurrent.UseVisualStyleBackColor = True
        '
        'cboScanCurrentSingleStratum
        '
        Me.cboScanCurrentSingleStratum.FormattingEnabled = True
        Me.cboScanCurrentSingleStratum.Items.AddRange(New Object() {"1", "2", "3", "4", "5"})
        Me.cboScanCurrentSingleStratum.Location = New System.Drawing.Point(147, 51)
        Me.cboScanCurrentSingleStratum.Name = "cboScanCurrentSingleStratum"
        Me.cboScanCurrentSingleStratum.Size = New System.Drawing.Size(121, 21)
        Me.cboScanCurrentSingleStratum.TabIndex = 6
        '
        'txtScanCurrentPWStart
        '
        Me.txtScanCurrentPWStart.Location = New System.Drawing.Point(185, 125)
        Me.txtScanCurrentPWStart.Name = "txtScanCurrentPWStart"
        Me.txtScanCurrentPWStart.Size = New System.Drawing.Size(100, 20)
        Me.txtScanCurrentPWStart.TabIndex = 5
        '
        'txtScanCurrentAWStart
        '
        Me.txtScanCurrentAWStart.Location = New System.Drawing.Point(185, 95)
        Me.txtScanCurrentAWStart.Name = "txtScanCurrentAWStart"
        Me.txtScanCurrentAWStart.Size = New System.Drawing.Size(100, 20)
        Me.txtScanCurrentAWStart.TabIndex = 4
        '
        'cbScanCurrentSingleSetPWStart
        '
        Me.cbScanCurrentSingleSetPWStart.AutoSize = True
        Me.cbScanCurrentSingleSetPWStart.Location = New System.Drawing.Point(35, 125)
        Me.cbScanCurrentSingleSetPWStart.Name = "cbScanCurrentSingleSetPWStart"
        Me.cbScanCurrentSingleSetPWStart.Size = New System.Drawing.Size(148, 17)
        Me.cbScanCurrentSingleSetPWStart.TabIndex = 3
        Me.cbScanCurrentSingleSetPWStart.Text = "Set Passive Wedge Start:"
        Me.cbScanCurrentSingleSetPWStart.UseVisualStyleBackColor = True
        '
        'cbScanCurrentSingleSetAWStart
        '
        Me.cbScanCurrentSingleSetAWStart.AutoSize = True
        Me.cbScanCurrentSingleSetAWStart.Location = New System.Drawing.Point(35, 95)
        Me.cbScanCurrentSingleSetAWStart.Name = "cbScanCurrentSingleSetAWStart"
        Me.cbScanCurrentSingleSetAWStart.Size = New System.Drawing.Size(141, 17)
        Me.cbScanCurrentSingleSetAWStart.TabIndex = 2
        Me.cbScanCurrentSingleSetAWStart.Text = "Set Active Wedge Start:"
        Me.cbScanCurrentSingleSetAWStart.UseVisualStyleBackColor = True
        '
        'rdoScanCurrentSingle
        '
        Me.rdoScanCurrentSingle.AutoSize = True
        Me.rdoScanCurrentSingle.Location = New System.Drawing.Point(20, 55)
        Me.rdoScanCurrentSingle.Name = "rdoScanCurrentSingle"
        Me.rdoScanCurrentSingle.Size = New System.Drawing.Size(121, 17)
        Me.rdoScanCurrentSingle.TabIndex = 1
        Me.rdoScanCurrentSingle.Text = "Scan Single Stratum"
        Me.rdoScanCurrentSingle.UseVisualStyleBackColor = True
        '
        'rdoScanCurrentAll
        '
        Me.rdoScanCurrentAll.AutoSize = True
        Me.rdoScanCurrentAll.Checked = True
        Me.rdoScanCurrentAll.Location = New System.Drawing.Point(20, 20)
        Me.rdoScanCurrentAll.Name = "rdoScanCurrentAll"
        Me.rdoScanCurrentAll.Size = New System.Drawing.Size(95, 17)
        Me.rdoScanCurrentAll.TabIndex = 0
        Me.rdoScanCurrentAll.TabStop = True
        Me.rdoScanCurrentAll.Text = "Scan All Strata"
        Me.rdoScanCurrentAll.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(297, 75)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(29, 23)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = "..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnLmn830File
        '
        Me.btnLmn830File.Location = New System.Drawing.Point(297, 75)
        Me.btnLmn830File.Name = "btnLmn830File"
        Me.btnLmn830File.Size = New System.Drawing.Size(29, 23)
        Me.btnLmn830File.TabIndex = 22
        Me.btnLmn830File.Text = "..."
        Me.btnLmn830File.UseVisualStyleBackColor = True
        '
        'txtInputFile
        '
        Me.txtInputFile.Location = New System.Drawing.Point(15, 75)
        Me.txtInputFile.Name = "txtInputFile"
        Me.txtInputFile.Size = New System.Drawing.Size(275, 20)
        Me.txtInputFile.TabIndex = 21
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(35, 520)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(305, 20)
        Me.txtOutputFolder.TabIndex = 70
        '
        'RSRevetmentRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 597)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnOutputFolder)
        Me.Controls.Add(Me.txtOutputFolder)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "RSRevetmentRange"
        Me.Text = "Range Scan"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tabPageCI.ResumeLayout(False)
        Me.tabPageCI.PerformLayout()
        Me.tabPageLmn830.ResumeLayout(False)
        Me.tabPageLmn830.PerformLayout()
        Me.tabPageScanCurrent.ResumeLayout(False)
        Me.tabPageScanCurrent.PerformLayout()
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
    Friend WithEvents cboUpperRange As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboLowerRange As System.Windows.Forms.ComboBox
    Friend WithEvents rdoLevee As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBank As System.Windows.Forms.RadioButton
    Friend WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboSurveyYear As System.Windows.Forms.ComboBox
    Friend WithEvents rtb1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtBankAWOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Private WithEvents btnOutputFolder As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabPageCI As System.Windows.Forms.TabPage
    Friend WithEvents tabPageLmn830 As System.Windows.Forms.TabPage
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents btnLmn830FileName As System.Windows.Forms.Button
    Friend WithEvents txtLmn830FileName As System.Windows.Forms.TextBox
    Private WithEvents Button1 As System.Windows.Forms.Button
    Private WithEvents btnLmn830File As System.Windows.Forms.Button
    Friend WithEvents txtInputFile As System.Windows.Forms.TextBox
    Friend WithEvents tabPageScanCurrent As System.Windows.Forms.TabPage
    Friend WithEvents txtScanCurrentPWStart As System.Windows.Forms.TextBox
    Friend WithEvents txtScanCurrentAWStart As System.Windows.Forms.TextBox
    Friend WithEvents cbScanCurrentSingleSetPWStart As System.Windows.Forms.CheckBox
    Friend WithEvents cbScanCurrentSingleSetAWStart As System.Windows.Forms.CheckBox
    Friend WithEvents rdoScanCurrentSingle As System.Windows.Forms.RadioButton
    Friend WithEvents rdoScanCurrentAll As System.Windows.Forms.RadioButton
    Friend WithEvents cboScanCurrentSingleStratum As System.Windows.Forms.ComboBox
    Friend WithEvents cboLowerRange2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboUpperRange2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboName As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
