' A Windows Forms dialog that gathers range-scan inputs and passes them to a Geotech RangeScanner.
' Each of the three constructors shows a single tab page and sets up one mode: river-based, LMN830
' survey file, or current survey with an existing StabilityAnalyzer. In river mode, picking a
' river fills the revetment lists through cboRiverChanged, and picking a revetment fills the range
' lists through cboRevetChanged. btnOK_Click checks the inputs and branches on Limit_Type to one
' of four scan paths. Trace lines that arrive through consoleTraceListener are buffered with a
' colour and only written to the caller's RichTextBox when UpdateTextDisplay runs.
Imports Geotech
Imports System.Windows.Forms
Imports System.IO
Imports System.Data.OleDb
Imports System.Environment
Imports System.Configuration
Imports System.Collections.Specialized
Imports System.Diagnostics

Public Class RSRevetmentRange
    ''' <summary>
    ''' These fields are filled from AppSettings by the constructors, and each constructor reads a
    ''' different subset of them.
    ''' </summary>
    Private connStringGeotech As String
    Private connStringCI As String
    Private connStringMiss As String
    Private connStringAtch As String
    ''' <summary>
    ''' cboRiverChanged sets this to the Mississippi or Atchafalaya string according to
    ''' cboRiver.Text, and it is then passed on to RangeScanner.
    ''' </summary>
    Private connStringRiverData As String
    Private subSurfaceFileDirectory As String
    Private connStringSafetyFactors As String

    ''' <summary>
    ''' These constants are both the river combo's display text and the dictionary keys, so
    ''' cboRiver.Text must match one exactly for the River_Codes and Baseline_Years lookups to
    ''' succeed.
    ''' </summary>
    Private Const Miss As String = "Mississippi"
    Private Const Atch As String = "Atchafalaya"
    Private River_Codes As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Gives the END_POINTS YEAR filter for each river, so range lists always come from the
    ''' baseline year and never from the chosen survey year.
    ''' </summary>
    Private Baseline_Years As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Drives both the LIMITS.TYPE filter in the revetment queries and the branch taken in
    ''' btnOK_Click. "TEST", "OTHLIMIT" and "CURRENT" are special, and any unrecognised value falls
    ''' through to the search branch.
    ''' </summary>
    Private Limit_Type As String = ""
    ''' <summary>
    ''' This field and the public fields below are written in btnOK_Click just before a scan, so
    ''' they hold the inputs of the last scan started.
    ''' </summary>
    Public River_Code As Integer
    Public Baseline_Year As String
    Public Revet_Code As String
    Public Revet_Name As String
    Public Upper_Range As String
    Public Lower_Range As String
    Public Survey_Year As String
    Enum ScanType
        Levee = 1
        Bank = 2
    End Enum
    Private Scan_Type As ScanType
    ''' <summary>
    ''' Defaults to 150.0. btnOK_Click replaces non-numeric text with "0.0" before assigning it
    ''' here.
    ''' </summary>
    Public AW_Offset As Double
    Private revetNameChanged As Boolean
    Private revetCodeChanged As Boolean
    Private Analyzer As StabilityAnalyzer
    Private Scanner As RangeScanner
    Private ReadOnly ts As New TraceSource("StabilityWithUplift")
    Private TextDisplay As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Parallel lists: entry i of TextColor is the colour for line i of TextBuffer.
    ''' TraceListener_Receive appends to both, and UpdateTextDisplay reads both by the same index.
    ''' </summary>
    Private TextBuffer, TextColor As ArrayList
    ''' <summary>
    ''' Declared WithEvents so that assigning a listener to this field wires its Receive event to
    ''' TraceListener_Receive.
    ''' </summary>
    Public WithEvents consoleTraceListener As StabilityTraceListener


    ''' <summary>
    ''' River mode: shows only the CI tab, fixes the river from riverCode and locks that combo, and
    ''' presets bank or levee from the limit type. A riverCode other than 1 or 300 leaves cboRiver
    ''' blank.
    ''' </summary>
    Public Sub New(ByVal riverCode As Integer, ByVal type As String, ByRef TextBox As System.Windows.Forms.RichTextBox)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim config As NameValueCollection = ConfigurationManager.AppSettings
        Me.connStringGeotech = config("ConnStringGeotech")
        Me.connStringCI = config("ConnStringCI")
        Me.connStringMiss = config("ConnStringMiss")
        Me.connStringAtch = config("ConnStringAtch")
        Me.subSurfaceFileDirectory = config("SubSurfaceFileDirectory")
        Me.connStringSafetyFactors = config("ConnStringSafetyFactors")
        txtOutputFolder.Text = config("RangeScanOutputFolder")

        ' Initialize Tabs
        TabControl1.TabPages.Clear()
        TabControl1.TabPages.Add(tabPageCI)

        Me.River_Code = riverCode
        Me.Limit_Type = type
        Me.TextDisplay = TextBox

        ' The river table must be filled before Load runs, because Load builds the cboRiver items
        ' from it.
        River_Codes.Add(Miss, 1)
        River_Codes.Add(Atch, 300)

        Baseline_Years.Add(Miss, "2004")
        Baseline_Years.Add(Atch, "1998")

        Me.River_Code = riverCode
        Me.Limit_Type = type

        ' Set River
        Select Case Me.River_Code
            Case 1
                ' No items exist yet at this point, so Load sets the text again after adding the
                ' items.
                Me.cboRiver.Text = Miss
            Case 300
                Me.cboRiver.Text = Atch
        End Select
        Me.cboRiver.Enabled = False

        ' Set Survey Year
        Dim dt As Date
        Dim theYear As Integer
        dt = Date.Now
        theYear = dt.Year
        ' If the current year is Y, the items run from Y+1 down to 1980, giving Y-1978 entries,
        ' newest first.
        For iyear As Integer = theYear + 1 To 1980 Step -1
            Me.cboSurveyYear.Items.Add(iyear.ToString)
        Next iyear

        ' Set AW Offset
        Me.AW_Offset = 150.0
        Me.txtBankAWOffset.Text = Me.AW_Offset.ToString

        ' Set Scan Type
        If Me.Limit_Type = "MRRLIMIT" Or Me.Limit_Type = "ATCRLMIT" Then 'Bank Revetment
            Me.rdoLevee.Checked = False
            Me.rdoBank.Checked = True
            Me.Scan_Type = ScanType.Bank
            Me.txtBankAWOffset.Enabled = True
        ElseIf Me.Limit_Type = "MRLLIMIT" Or Me.Limit_Type = "ATCBLMIT" Then 'Levee
            Me.rdoLevee.Checked = True
            Me.rdoBank.Checked = False
            Me.Scan_Type = ScanType.Levee
            Me.txtBankAWOffset.Enabled = False
        Else 'Revetment not yet specified or Search
            ' "SEARCH" is appended with no separator, so a setting ending in "\" gives a SEARCH
            ' subfolder, while one without the slash just lengthens the folder name.
            Me.txtOutputFolder.Text = Me.txtOutputFolder.Text & "SEARCH"
            Me.rdoLevee.Checked = False
            Me.rdoBank.Checked = True
            Me.Scan_Type = ScanType.Bank
            Me.txtBankAWOffset.Enabled = True
        End If

        ' Initialize Text Buffers
        TextBuffer = New ArrayList
        TextColor = New ArrayList

    End Sub

    ' Get Revetment Names and Codes for Selected River
    Private Sub RSRevetmentRange_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Load River List
        For Each KeyValue As KeyValuePair(Of String, Integer) In Me.River_Codes
            cboRiver.Items.Add(KeyValue.Key)
        Next KeyValue

        ' Flags used to check for changes in revetment name or code
        revetNameChanged = False
        revetCodeChanged = False
        If Me.River_Code <> 0 Then
            Select Case Me.River_Code
                Case 1
                    Me.cboRiver.Text = Miss
                Case 300
                    Me.cboRiver.Text = Atch
            End Select
            Me.cboRiverChanged(sender, e)
        End If

    End Sub

    ' Get Revetment Names and Codes for Selected River
    Private Sub cboRiver_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRiver.SelectedIndexChanged
        Me.cboRiverChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Clears both revetment combos, chooses the river-data connection string, and then lists
    ''' revetments of the current limit type on the selected river. Name and code are added from the
    ''' same row, so index i in cboRevetName pairs with index i in cboRevetCode. Any error,
    ''' including an unknown river text, is shown in a message box.
    ''' </summary>
    Private Sub cboRiverChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sql As String
        Dim command As OleDbCommand
        Dim dataReader As OleDbDataReader

        Try

            ' Clear Revetment Name and Code
            cboRevetName.Text = ""
            cboRevetName.Items.Clear()
            cboRevetCode.Text = ""
            cboRevetCode.Items.Clear()

            ' Get Database Connection Strings for River Data
            If cboRiver.Text = Miss Then
                Me.connStringRiverData = Me.connStringMiss
            ElseIf cboRiver.Text = Atch Then
                Me.connStringRiverData = Me.connStringAtch
            End If
            ' TEST mode stops before any query, so the revetment and range combos stay empty.
            If Me.Limit_Type = "TEST" Then
                Return
            End If

            ' Load Revetment Names and Codes
            Using conn As OleDbConnection = New OleDbConnection(Me.connStringGeotech)
                ' OleDb binds parameters by position and not by name, so the AddWithValue calls
                ' must follow the order of the placeholders: @type first, then @riverCode.
                sql = "Select A.REVETMENT_NAME, A.REVETMENT_CODE from LIMITS A, LOCATIONS B Where A.TYPE=@type And A.REVETMENT_CODE=B.LOCATION_CODE And B.RIVER=@riverCode Order By A.REVETMENT_CODE" ' Rev 1.0.1 01/16/08
                command = New OleDbCommand(sql, conn)
                command.Parameters.AddWithValue("@type", Me.Limit_Type)
                command.Parameters.AddWithValue("@riverCode", River_Codes.Item(Me.cboRiver.Text))
                conn.Open()
                dataReader = command.ExecuteReader()
                While dataReader.Read()
                    cboRevetName.Items.Add(dataReader("REVETMENT_NAME"))
                    cboRevetCode.Items.Add(dataReader("REVETMENT_CODE"))
                End While
                dataReader.Close()
            End Using

            ' Set Upper and Lower Range Dropdowns
            Me.cboRevetChanged(sender, e)

        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ' Set Revet Code to a revetment name selected from a dropdown
    Private Sub cboRevetName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRevetName.SelectedIndexChanged
        ' Relies on both combos being filled in the same row order, so copying the index selects
        ' the code belonging to the chosen name.
        Me.cboRevetCode.SelectedIndex = Me.cboRevetName.SelectedIndex
        Me.cboRevetChanged(sender, e)
    End Sub

    ' Set Revet Name to a revet code selected from a dropdown
    Private Sub cboRevetCode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRevetCode.SelectedIndexChanged
        Me.cboRevetName.SelectedIndex = Me.cboRevetCode.SelectedIndex
        Me.cboRevetChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Clears both range combos, then adds every active END_POINTS range for the river, baseline
    ''' year and revetment code in SEQ_ID order. The upper and lower lists end up identical. There
    ''' is no Try here: errors reach cboRiverChanged's handler when called from there, and otherwise
    ''' propagate out of the selection event.
    ''' </summary>
    Private Sub cboRevetChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim sql As String
        Dim command As OleDbCommand
        Dim dataReader As OleDbDataReader

        Me.cboUpperRange.Text = ""
        Me.cboUpperRange.Items.Clear()
        Me.cboLowerRange.Text = ""
        Me.cboLowerRange.Items.Clear()

        Using conn As OleDbConnection = New OleDbConnection(Me.connStringCI)
            sql = "Select RANGE from END_POINTS Where STATUS='A' And RIVER_CODE=@riverCode And YEAR=@year And REVET_LOCATION=@locationCode Order By SEQ_ID" ' Rev 1.0.1 01/16/08

            command = New OleDbCommand(sql, conn)
            ' The Integer river code is converted to a String implicitly and sent as a string
            ' parameter.
            Dim parm As String = River_Codes.Item(Me.cboRiver.Text)
            command.Parameters.AddWithValue("@riverCode", parm)
            parm = Baseline_Years.Item(Me.cboRiver.Text)
            command.Parameters.AddWithValue("@year", parm)
            parm = Me.cboRevetCode.Text
            command.Parameters.AddWithValue("@locationCode", parm)
            conn.Open()
            dataReader = command.ExecuteReader()
            While dataReader.Read()
                Me.cboUpperRange.Items.Add(dataReader("RANGE"))
                Me.cboLowerRange.Items.Add(dataReader("RANGE"))
            End While
            dataReader.Close()

        End Using

    End Sub

    ''' <summary>
    ''' LMN830 mode: shows only the LMN830 tab, loads revetment names of the given type, and builds
    ''' the shared Scanner. Any error is reported in a message box, and the constructor then stops,
    ''' so later steps such as creating Scanner may not happen.
    ''' </summary>
    Public Sub New(ByVal type As String, ByRef TextBox As System.Windows.Forms.RichTextBox)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            'Add any initialization after the InitializeComponent() call.
            ' Initialize Tabs
            TabControl1.TabPages.Clear()
            TabControl1.TabPages.Add(tabPageLmn830)

            Me.River_Code = 0
            Me.Limit_Type = type
            Me.TextDisplay = TextBox

            ' Read App Config Settings
            Dim config As NameValueCollection = ConfigurationManager.AppSettings
            txtOutputFolder.Text = config("RangeScanOutputFolder")
            Me.connStringGeotech = config("ConnStringGeotech")
            Me.subSurfaceFileDirectory = config("SubSurfaceFileDirectory")
            Me.connStringSafetyFactors = config("ConnStringSafetyFactors")

            ' Load Revetment Names and IDs
            cboName.Text = ""
            cboName.Items.Clear()
            Using conn As OleDbConnection = New OleDbConnection(Me.connStringGeotech)
                ' There is no LOCATIONS join, so names from every river are listed.
                Dim sql As String = "Select A.REVETMENT_NAME from LIMITS A Where A.TYPE=@type Order By A.REVETMENT_NAME"
                Dim command As OleDbCommand = New OleDbCommand(sql, conn)
                command.Parameters.AddWithValue("@type", Me.Limit_Type)
                conn.Open()
                Dim dataReader As OleDbDataReader = command.ExecuteReader()

                While dataReader.Read
                    cboName.Items.Add(dataReader("REVETMENT_NAME"))
                End While
                dataReader.Close()
            End Using

            ' Set AW Offset
            Me.AW_Offset = 150.0
            Me.txtBankAWOffset.Text = Me.AW_Offset.ToString

            ' Set Scan Type
            Me.rdoLevee.Checked = False
            Me.rdoBank.Checked = True
            Me.Scan_Type = ScanType.Bank
            Me.txtBankAWOffset.Enabled = True

            ' Initialize Text Buffers
            Me.TextBuffer = New ArrayList
            Me.TextColor = New ArrayList

            ' Initialize Range Scanner
            Me.Scanner = New Geotech.RangeScanner(Me.connStringCI, Me.connStringGeotech, Me.connStringRiverData, Me.subSurfaceFileDirectory, Me.connStringSafetyFactors)

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ' Load Surveys Based On Input File
    Private Sub txtLmn830FileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLmn830FileName.TextChanged

        cboName.Text = ""
        cboUpperRange2.Text = ""
        cboUpperRange2.Items.Clear()
        cboLowerRange2.Text = ""
        cboLowerRange2.Items.Clear()
        If txtLmn830FileName.Text = "" Then Return

        ' Read LMN830 File
        Me.Scanner.ReadSurveyFile(txtLmn830FileName.Text)

        ' Load ranges to combo boxes
        For Each KeyValue As KeyValuePair(Of Integer, String) In Me.Scanner.Ranges
            cboUpperRange2.Items.Add(KeyValue.Value)
            cboLowerRange2.Items.Add(KeyValue.Value)
        Next KeyValue

    End Sub

    Private Sub cboName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboName.SelectedIndexChanged

    End Sub

    Private Sub btnLmn830FileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLmn830FileName.Click
        Dim openFileDialogLMN830 As New OpenFileDialog()

        openFileDialogLMN830 = New OpenFileDialog()
        openFileDialogLMN830.Filter = "LMN830 Files (*.830)|*.830|All Files (*.*)|*.*"
        openFileDialogLMN830.FilterIndex = 1
        openFileDialogLMN830.RestoreDirectory = True

        ' Writing the chosen file name into the text box raises TextChanged, and that handler
        ' reads the file.
        If openFileDialogLMN830.ShowDialog() = DialogResult.OK Then txtLmn830FileName.Text = openFileDialogLMN830.FileName
    End Sub

    ''' <summary>
    ''' Current-survey mode: uses the caller's analyzer and offers strata 1 to NumberOfStrata for a
    ''' single-stratum scan, so zero strata leaves the list empty. No connection strings are read in
    ''' this mode.
    ''' </summary>
    Public Sub New(ByRef analyzer As StabilityAnalyzer, ByVal type As String, ByRef TextBox As System.Windows.Forms.RichTextBox)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        ' Initialize Tabs
        TabControl1.TabPages.Clear()
        TabControl1.TabPages.Add(tabPageScanCurrent)

        ' Set Scan type
        rdoScanCurrentAll.Checked = True
        Me.cboScanCurrentSingleStratum.Items.Clear()
        For i As Integer = 1 To analyzer.NumberOfStrata
            Me.cboScanCurrentSingleStratum.Items.Add(i)
        Next
        cbScanCurrentSingleSetAWStart.Checked = False
        cbScanCurrentSingleSetPWStart.Checked = False

        Me.River_Code = 0
        Me.Analyzer = analyzer
        Me.Limit_Type = type
        Me.TextDisplay = TextBox

        ' Read App Config Settings
        Dim config As NameValueCollection = ConfigurationManager.AppSettings
        Me.txtOutputFolder.Text = config("RangeScanOutputFolder")

        ' Set AW Offset and Scan Type
        Me.AW_Offset = 150.0
        Me.txtBankAWOffset.Text = Me.AW_Offset.ToString
        Me.rdoLevee.Checked = False
        Me.rdoBank.Checked = True
        Me.Scan_Type = ScanType.Bank
        Me.txtBankAWOffset.Enabled = True

        ' Initialize Text Buffers
        Me.TextBuffer = New ArrayList
        Me.TextColor = New ArrayList

    End Sub

    ''' <summary>
    ''' The single-stratum controls are enabled only when the all-strata option is off. Each start
    ''' box follows its checkbox, so this handler never enables a start box whose override is
    ''' unchecked.
    ''' </summary>
    Private Sub rdoScanCurrentAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoScanCurrentAll.CheckedChanged

        If rdoScanCurrentAll.Checked Then
            cboScanCurrentSingleStratum.Enabled = False
            cbScanCurrentSingleSetAWStart.Enabled = False
            cbScanCurrentSingleSetPWStart.Enabled = False
            txtScanCurrentAWStart.Enabled = False
            txtScanCurrentPWStart.Enabled = False
        Else
            cboScanCurrentSingleStratum.Enabled = True
            cbScanCurrentSingleSetAWStart.Enabled = True
            cbScanCurrentSingleSetPWStart.Enabled = True
            txtScanCurrentAWStart.Enabled = cbScanCurrentSingleSetAWStart.Checked
            txtScanCurrentPWStart.Enabled = cbScanCurrentSingleSetPWStart.Checked
        End If

    End Sub

    Private Sub cbScanCurrentSingleSetAWStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbScanCurrentSingleSetAWStart.CheckedChanged
        txtScanCurrentAWStart.Enabled = cbScanCurrentSingleSetAWStart.Checked
    End Sub

    Private Sub cbScanCurrentSingleSetPWStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbScanCurrentSingleSetPWStart.CheckedChanged
        txtScanCurrentPWStart.Enabled = cbScanCurrentSingleSetPWStart.Checked
    End Sub

    ''' <summary>
    ''' Checks for an output folder, takes the scan type from the radio buttons and parses the AW
    ''' offset, then branches on Limit_Type. Each branch checks its own inputs and returns early
    ''' with a message when one is missing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Check for Output Folder
        If txtOutputFolder.Text.Length = 0 Then
            MessageBox.Show("Please Specify Output Folder")
            Return
        End If

        ' Set Scan Type
        If rdoBank.Checked = True Then
            Scan_Type = ScanType.Bank
        Else
            Scan_Type = ScanType.Levee
        End If

        ' Set variables 
        Dim strMessage As String
        Dim AWOffset As String = txtBankAWOffset.Text
        ' For example, "150" gives 150.0 and "abc" gives 0.0. The string is converted to Double
        ' implicitly on the next line.
        If IsNumeric(AWOffset) = False Then AWOffset = "0.0"
        Me.AW_Offset = AWOffset
        Dim outputFolder As String = txtOutputFolder.Text

        ' Perform scan
        If Me.Limit_Type = "MRRLIMIT" Or Me.Limit_Type = "MRLLIMIT" Or Me.Limit_Type = "ATCRLMIT" Or Me.Limit_Type = "ATCBLMIT" Then 'Primary limit types

            ' Check for Completeness
            If Me.cboRiver.Text.Length = 0 Or Me.cboRevetCode.Text.Length = 0 Or Me.cboRevetName.Text.Length = 0 Or Me.cboUpperRange.Text.Length = 0 Or Me.cboLowerRange.Text.Length = 0 Or Me.cboSurveyYear.Text.Length = 0 Then
                MessageBox.Show("Please Fully Specify Range")
                Return
            End If

            ' Load Data
            Me.River_Code = Me.River_Codes.Item(Me.cboRiver.Text)
            Me.Baseline_Year = Me.Baseline_Years.Item(Me.cboRiver.Text)
            Me.Revet_Code = Me.cboRevetCode.Text
            Me.Revet_Name = Me.cboRevetName.Text
            Me.Upper_Range = Me.cboUpperRange.Text
            Me.Lower_Range = Me.cboLowerRange.Text
            Me.Survey_Year = Me.cboSurveyYear.Text

            ' This branch builds a new scanner on each click instead of using the Scanner field.
            Dim objScanner As New Geotech.RangeScanner(connStringCI, connStringGeotech, connStringRiverData, subSurfaceFileDirectory, connStringSafetyFactors)
            ' A False result from ScanRanges means no data was found. The upper and lower ranges
            ' are passed exactly as selected.
            If Not objScanner.ScanRanges(Me.River_Code, Me.Baseline_Year, Me.Revet_Name, Me.Revet_Code, Me.Upper_Range, Me.Lower_Range, Me.Survey_Year, Me.Scan_Type, Me.AW_Offset, outputFolder) Then
                MessageBox.Show("No Data Found.")
                Return
            Else
                MessageBox.Show("Range Scan Complete.")
            End If
            Return

        ElseIf Me.Limit_Type = "OTHLIMIT" Then ' OTHER Revetment

            ' Perform Scan
            Me.Scanner.ScanSurvey(Me.cboName.Text, Scan_Type, AW_Offset, outputFolder)

            ' Success Message
            MessageBox.Show("OTHER RangeScan Complete...")
            Return

        ElseIf Me.Limit_Type = "CURRENT" Then ' SPM CURRENT Survey

            ' Set Variables
            Dim strStratum_ID As Integer = 0
            Dim strBaseline_Year As String = "2004"
            Dim strSurveyType As String = "CURRENT"
            Dim strRevetLocation As String = "TEST"
            Dim strRevetName As String = "TEST"
            Dim strRange As String = ""
            Dim strScanSheetLabel As String = "SPM_CURRENT"
            Dim objDataWriter As StreamWriter = Nothing
            Dim strSurveyOutputFolder As String = Nothing
            Dim objRangeScanner As New RangeScanner()

            ' Perform Scan
            Dim bolSurveyScanned As Boolean = False
            If Me.rdoScanCurrentSingle.Checked Then

                'Check to see that a stratum ID has been entered
                If cboScanCurrentSingleStratum.Text.Length = 0 Then
                    MessageBox.Show("Please Specify Stratum")
                    Return
                End If

                'Verify and Set stratum ID text box value
                Dim intStratumID As Integer = CType(cboScanCurrentSingleStratum.Text, Integer)

                'Calculate aw start and pw start
                Dim dblAWStart As Double = -9999
                Dim dblPWstart As Double = -9999
                If Me.cbScanCurrentSingleSetAWStart.Checked Then
                    ' In this single-line If, both the message and the Return run only when the
                    ' text is non-numeric.
                    If Not IsNumeric(txtScanCurrentAWStart.Text) Then MessageBox.Show("Please Specify AW Start") : Return
                    dblAWStart = CType(txtScanCurrentAWStart.Text, Double)
                End If
                If cbScanCurrentSingleSetPWStart.Checked Then
                    If Not IsNumeric(txtScanCurrentPWStart.Text) Then MessageBox.Show("Please Specify PW Start") : Return
                    dblPWstart = CType(txtScanCurrentPWStart.Text, Double)
                End If

                'Perform scan
                bolSurveyScanned = objRangeScanner.ScanRange_3(Analyzer, strStratum_ID, strSurveyType, strRevetLocation, strRange, strRevetName, Scan_Type, AW_Offset, outputFolder, strScanSheetLabel, objDataWriter, strSurveyOutputFolder, strRange, intStratumID, dblAWStart, dblPWstart)
            Else

                ' Perform regular RangeCurrentScan which scans all strata
                bolSurveyScanned = objRangeScanner.ScanRange_2(Analyzer, strStratum_ID, strSurveyType, strRevetLocation, strRange, strRevetName, Scan_Type, AW_Offset, outputFolder, strScanSheetLabel, objDataWriter, strSurveyOutputFolder, strRange)
            End If

            ' Update text display
            UpdateTextDisplay()

            strMessage = If(bolSurveyScanned, "Cross Section Scanned.", "Cross Section Not Scanned.")
            MessageBox.Show(strMessage)
            Return

        Else

            ' Search
            If Me.cboRiver.Text.Length = 0 Or Me.cboSurveyYear.Text.Length = 0 Then
                MessageBox.Show("Please Specify Survey Year")
                Return
            End If

            ' Output Message to Console
            strMessage = "RangeScan: SEARCH"
            Console.WriteLine(strMessage)
            ts.TraceEvent(TraceEventType.Information, 1, strMessage)

            ' Set Variables
            Me.River_Code = Me.River_Codes.Item(Me.cboRiver.Text)
            Me.Baseline_Year = Me.Baseline_Years.Item(Me.cboRiver.Text)
            Me.Survey_Year = Me.cboSurveyYear.Text
            Dim dataReader As OleDbDataReader
            Dim Revet_Names As New ArrayList
            Dim Revet_Codes As New ArrayList
            Dim Revet_Types As New ArrayList

            ' Set AW Offset
            AWOffset = Me.txtBankAWOffset.Text
            If IsNumeric(AWOffset) = False Then AWOffset = "0.0"
            Me.AW_Offset = AWOffset

            ' Get List of Revetments 
            Using conn As OleDbConnection = New OleDbConnection(Me.connStringGeotech)
                Dim sql As String = "Select A.REVETMENT_NAME, A.REVETMENT_CODE, A.TYPE from LIMITS A, LOCATIONS B Where A.REVETMENT_CODE=B.LOCATION_CODE And B.RIVER=@riverCode Order By A.REVETMENT_CODE" ' Rev 1.0.1 01/16/08
                Dim command As OleDbCommand = New OleDbCommand(sql, conn)
                command.Parameters.AddWithValue("@riverCode", River_Codes.Item(Me.cboRiver.Text))
                conn.Open()
                dataReader = command.ExecuteReader()
                While dataReader.Read()
                    Revet_Codes.Add(dataReader("REVETMENT_CODE"))
                    Revet_Names.Add(dataReader("REVETMENT_NAME"))
                    Revet_Types.Add(dataReader("TYPE"))
                End While
                dataReader.Close()
                conn.Close()
            End Using

            ' Get Ranges Revetment By Revetment 
            Using conn As OleDbConnection = New OleDbConnection(Me.connStringCI)
                ' Runs one END_POINTS query per revetment. Rows come in SEQ_ID order, so the first
                ' RANGE becomes Upper_Range and the last becomes Lower_Range. For rows R1, R2, R3
                ' that gives R1 and R3, and a single row gives the same value for both. With no
                ' rows, the values from the previous revetment remain.
                For revetCount As Integer = 0 To Revet_Names.Count - 1
                    Dim sql As String = "Select RANGE from END_POINTS Where STATUS='A' And RIVER_CODE=@riverCode And YEAR=@year And REVET_LOCATION=@locationCode Order By SEQ_ID" ' Rev 1.0.1 01/16/08
                    Dim command As OleDbCommand = New OleDbCommand(sql, conn)
                    Dim parm As String = River_Codes.Item(Me.cboRiver.Text)
                    command.Parameters.AddWithValue("@riverCode", parm)
                    parm = Me.Baseline_Years.Item(Me.cboRiver.Text)
                    command.Parameters.AddWithValue("@year", parm)
                    parm = Revet_Codes(revetCount)
                    command.Parameters.AddWithValue("@locationCode", parm)
                    Dim rowCount As Integer = 0
                    ' A single connection serves the whole loop, so it is opened and closed again
                    ' on each pass.
                    conn.Open()
                    dataReader = command.ExecuteReader
                    While dataReader.Read()
                        If rowCount = 0 Then
                            Upper_Range = CStr(dataReader("RANGE"))
                        End If
                        rowCount = rowCount + 1
                        Lower_Range = CStr(dataReader("RANGE"))
                    End While
                    dataReader.Close()
                    conn.Close()

                    ' Set Scan Type & Create Output Folder
                    Dim R_B As String = ""
                    ' Only MRLLIMIT and MRRLIMIT are handled here. Any other type skips to the
                    ' next revetment without creating a folder.
                    If (Revet_Types(revetCount) = "MRLLIMIT") Then
                        Me.Scan_Type = ScanType.Levee
                        R_B = "L"
                    ElseIf (Revet_Types(revetCount) = "MRRLIMIT") Then
                        Me.Scan_Type = ScanType.Bank
                        R_B = "B"
                    Else
                        Continue For
                    End If
                    ' The folder is the output folder plus "\" plus the code plus L or B. For
                    ' example, code 123 as a levee gives "<output>\123L".
                    Dim Revet_Output_Folder As String = Me.txtOutputFolder.Text & "\" & Revet_Codes.Item(revetCount) & R_B
                    ' CreateDirectory also creates any missing parent folders.
                    If Not Directory.Exists(Revet_Output_Folder) Then
                        Directory.CreateDirectory(Revet_Output_Folder)
                    End If
                Next revetCount
            End Using

            MessageBox.Show("END OF TEST")
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Checking rdoLevee clears rdoBank within the group and raises this handler, so the offset box
    ''' is disabled for levee scans.
    ''' </summary>
    Private Sub rdoBank_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBank.CheckedChanged

        If Me.rdoBank.Checked Then
            Me.txtBankAWOffset.Enabled = True
        Else
            Me.txtBankAWOffset.Enabled = False
        End If

    End Sub

    Private Sub btnOutputFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputFolder.Click

        Dim objFolderBrowser As New FolderBrowserDialog
        ' The browser opens at the folder currently in the text box.
        objFolderBrowser.SelectedPath = txtOutputFolder.Text
        objFolderBrowser.Description = "Select Output Folder"

        If objFolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtOutputFolder.Text = objFolderBrowser.SelectedPath
        End If

    End Sub

    ' Prints text buffer to UserText Rich Text Box
    Private Sub UpdateTextDisplay()
        ' Redraws the whole history each time, because the buffers are never cleared.
        ' SelectionColor is set before AppendText so that each appended line takes its own colour.
        TextDisplay.Clear()
        For i As Integer = 0 To TextBuffer.Count - 1
            TextDisplay.SelectionColor = TextColor.Item(i)
            TextDisplay.AppendText(TextBuffer.Item(i) + Environment.NewLine)
        Next
        TextDisplay.ScrollToCaret()
    End Sub

    ' Console Trace Listener Receive Event Handler; Handles .NET output
    Public Sub TraceListener_Receive(ByVal sender As Object, ByVal e As ReceiveEventArgs) Handles consoleTraceListener.Receive
        ' Every received line is stored in black. It reaches the screen only on the next
        ' UpdateTextDisplay call.
        TextBuffer.Add(e.Text)
        TextColor.Add(Color.Black)
    End Sub

End Class
