Imports System.IO
Imports Geotech

Public Class RSFileAnalysis
    ''' <summary>
    ''' Both patterns are searched, and results are then filtered by lowercased extension.
    ''' </summary>
    Dim FileSuffixes() As String = {"*.upl", "*.UPL"}
    Dim FileSuffix As String = ".upl"
    Private ReadOnly ts As New System.Diagnostics.TraceSource("StabilityWithUplift")
    Public WithEvents consoleTraceListener As StabilityTraceListener
    Private Scan_Type As ScanType
    Public AW_Offset As Double

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AW_Offset = 150.0
        ' This replaces the offset text the designer loaded from settings, so the box shows 150 at
        ' every start.
        txtBankAWOffset.Text = AW_Offset.ToString
        Scan_Type = ScanType.Levee
        txtBankAWOffset.Enabled = False

    End Sub

    Private Sub btnInputFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInputFolder.Click
        Dim ofd As New FolderBrowserDialog

        ofd.SelectedPath = txtInputFolder.Text
        ofd.Description = "Select Input Folder"
        If ofd.ShowDialog = DialogResult.OK Then
            txtInputFolder.Text = ofd.SelectedPath

        End If
    End Sub

    Private Sub btnOutputFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOutputFolder.Click
        Dim ofd As New FolderBrowserDialog

        ofd.SelectedPath = txtOutputFolder.Text
        ofd.Description = "Select Output Folder"
        If ofd.ShowDialog = DialogResult.OK Then
            txtOutputFolder.Text = ofd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Refills both range lists with the sorted base names of the .upl files in the input folder.
    ''' </summary>
    Private Sub getInputFileList()
        cboFromFile.Items.Clear()
        cboToFile.Items.Clear()

        'collect the files in the input directory
        Dim FileList As New ArrayList
        For Each FileName In My.Computer.FileSystem.GetFiles(txtInputFolder.Text, FileIO.SearchOption.SearchTopLevelOnly, FileSuffixes)
            ' A three-letter wildcard can also match longer extensions such as .uplx. Comparing
            ' the lowercased extension keeps only .upl files.
            If Path.GetExtension(FileName.ToString.ToLower) <> FileSuffix Then
                Continue For
            End If

            Dim FS = Path.GetFileNameWithoutExtension(FileName)
            ' Each base name is listed once, so the From and To lists hold no repeats.
            If FileList.Contains(FS) = False Then
                FileList.Add(FS)
            End If
        Next

        'sort the file list
        FileList.Sort()

        'add the file list to cboFromFile and cboToFile
        For Each aFile As String In FileList
            cboFromFile.Items.Add(aFile)
            cboToFile.Items.Add(aFile)
        Next

    End Sub

    Private Sub txtInputFolder_ModifiedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInputFolder.ModifiedChanged

        If My.Computer.FileSystem.DirectoryExists(txtInputFolder.Text) = True Then
            getInputFileList()
        Else
            cboFromFile.Items.Clear()
            cboToFile.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' This runs on every keystroke. While a typed path does not yet exist, the lists stay empty.
    ''' </summary>
    Private Sub txtInputFolder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInputFolder.TextChanged

        If My.Computer.FileSystem.DirectoryExists(txtInputFolder.Text) = True Then
            getInputFileList()
        Else
            cboFromFile.Items.Clear()
            cboToFile.Items.Clear()
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Close()
    End Sub

    Private Sub btnAnalyzeFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnalyzeFiles.Click
        If txtInputFolder.Text = "" Then
            MessageBox.Show("You must enter an input folder.")
            Exit Sub
        End If
        If Directory.Exists(txtInputFolder.Text) = False Then
            MessageBox.Show("You must enter an input folder.")
            Exit Sub
        End If
        If txtOutputFolder.Text = "" Then
            MessageBox.Show("You must enter an output folder.")
            Exit Sub
        End If
        If Directory.Exists(txtOutputFolder.Text) = False Then
            MessageBox.Show("You must enter an output folder.")
            Exit Sub
        End If
        ' The From and To texts must equal a file's base name exactly to match during the range
        ' scan.
        If cboFromFile.Text = "" Then
            MessageBox.Show("You must enter a from file.")
            Exit Sub
        End If
        If cboToFile.Text = "" Then
            MessageBox.Show("You must enter a to file.")
            Exit Sub
        End If

        Dim InputFolderName As String = txtInputFolder.Text            'user input
        Dim OutputFolderName As String                                 'user input
        '-----------
        Dim ScanStartElevation As Double
        Dim ScanEndElevation As Double
        Dim ScanElevationIncrement As Double
        Dim ScanRangeIncrement As Double
        Dim levee_or_bank As Integer
        '--------------------------------
        '---------------
        Dim Max_Scan_Distance As Double
        Dim Cross_Station As String
        Dim R_Station As Double
        Dim RangeScale As Integer
        Dim ScanFile_Y_N As Char

        Dim FileExtension As String                                     'type of file, bank or levee
        '--------------
        OutputFolderName = txtOutputFolder.Text                         'user input
        Dim MaxFS_Output_File As StreamWriter
        Dim MAXFS_Filename As String
        Dim ScanType As ScanType
        Dim FileType As String
        Dim DateList As ArrayList
        '------------------------
        'Variables for create output file
        Dim z, w As String

        'Acquire the user input

        Dim xstr As String
        Dim hstr As String
        ' Levee scans keep an offset of 0, because the box is read only when Bank is checked.
        Dim AWOffset As Double = 0.0
        If rdoBank.Checked = True Then
            ScanType = ScanType.Bank
            xstr = txtBankAWOffset.Text
            ' A blank or non-numeric offset counts as 0.
            If Not IsNumeric(xstr) Then xstr = "0.0"
            AWOffset = CDbl(xstr)
        Else
            ScanType = ScanType.Levee
        End If

        Dim StartStr As String
        If ScanType = ScanType.Bank Then
            FileType = "BANK"
            hstr = "B"
            ' These codes match the ScanType values: Levee is 1 and Bank is 2.
            levee_or_bank = 2                      'levee = 1, bank = 2
        Else
            FileType = "LEVEE"
            hstr = "L"
            levee_or_bank = 1
        End If

        '---------------------------------
        '
        '------------------------------------
        Dim s_like As String

        Dim FilesToAnalyze As New ArrayList                             'contains the names of the files to analyze
        Dim FilesInDirectoryToAnalyze As New ArrayList                  'files within input directory

        '-------------------------------------------------------------------------
        'Collect the actual files with .upl extension in the input folder into the arraylist
        '-------------------------------------------------------------------------

        '  Get all the files with .upl extension
        For Each FileName In My.Computer.FileSystem.GetFiles(InputFolderName, FileIO.SearchOption.SearchTopLevelOnly, FileSuffixes)
            If Path.GetExtension(FileName.ToString.ToLower) <> FileSuffix Then
                Continue For
            End If
            'Add the file to the filesArray
            FilesInDirectoryToAnalyze.Add(FileName)
        Next

        'Sort the files in ascending order
        FilesInDirectoryToAnalyze.Sort()

        '----------------------------------------------------------------------------------
        'Filters from the files in the directory those that in the cut-list and places them
        'into the filestoanalyze arraylist
        '----------------------------------------------------------------------------------
        '  Filter the files.  Start with the first one in filesToCut and
        '   stop with the last one
        Dim BeginProcessing As Boolean = False
        ' Walks the sorted files and keeps an inclusive run: it starts at the first file whose
        ' base name equals the From box and stops after the one equal to the To box. If To sorts
        ' before From, or From matches no file, nothing is analyzed. If To matches no file, the
        ' run goes to the last file.
        For Each FileName As String In FilesInDirectoryToAnalyze
            Dim baseFileName As String = Path.GetFileNameWithoutExtension(FileName)

            If baseFileName = Me.cboFromFile.Text Then
                BeginProcessing = True
            End If

            If BeginProcessing = True Then
                FilesToAnalyze.Add(FileName)
            End If

            If baseFileName = Me.cboToFile.Text Then
                Exit For
            End If

        Next

        'Open the summary file and place the file title in it.
        MAXFS_Filename = "UPL"
        z = "UPL"
        w = "UPL"
        '
        '  This is the output .txt file
        '
        MaxFS_Output_File = New StreamWriter(OutputFolderName & "\" & "SF-" & MAXFS_Filename & hstr & ".txt", append:=False)

        s_like = "REVETMENT=" & z & "  CI DATABASE SURVEY=" & w & "  " & FileType
        MaxFS_Output_File.WriteLine(s_like)
        s_like = "STATION              RANGE      MIN. S.F.   ELEVATION    LAYER   LOCATION   FILENAME"
        MaxFS_Output_File.WriteLine(s_like)
        s_like = "----------           -----      ---------   ---------    -----   --------   --------"
        MaxFS_Output_File.WriteLine(s_like)

        Dim vs As String = ""
        Dim Date_List As New ArrayList 'day of data collection
        Dim FileName_List As New ArrayList 'name of the .upl file
        Dim MinSFList As New ArrayList
        Dim Str2 As New ArrayList

        Dim FieldCount As Integer
        ' analyze the filestoanalyze() array. This array contains the names of the .upl
        'files to be analyzed.
        '------------------------------------
        For Each FileName As String In FilesToAnalyze
            Dim analyzer As New StabilityAnalyzer
            Dim reader As New StabilityFileReader
            ' analysze this file
            If Not reader.Read(FileName) Then
                Dim msg As String = String.Format("Could not read file: {0}.", FileName)

                ts.TraceEvent(TraceEventType.Information, 1, msg)
                Trace.WriteLine(msg)
            Else
                analyzer = reader.Analyzer

                '------------------------------
                vs = analyzer.TitleLine1
                'Get Cross Section name
                Dim filter As String = analyzer.TitleLine2
                ' TitleLine2 is split on commas and spaces with empty pieces dropped. At least
                ' three pieces are needed, since items 1 and 2 are read below, and item 1 must be a
                ' station; a section without them is not analyzed.
                FieldCount = filter.Split(New Char() {","c, " "c}, StringSplitOptions.RemoveEmptyEntries).Count()
                Dim EleList(FieldCount) As String
                EleList = analyzer.TitleLine2.Split(New Char() {","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                If FieldCount < 3 OrElse Not IsNumeric(EleList(1).Replace("+", "")) Then MessageBox.Show("Cross Section Not Analyzed.") : Continue For
                Dim StationText As String = EleList(1)
                Dim FS_Max As String
                Dim fn As String


                ' The station is read as a number with the plus sign removed, so "12+50" becomes
                ' 1250.
                StationText = StationText.Replace("+", "")
                R_Station = CDbl(StationText)
                Cross_Station = Nothing
                ' The third piece of TitleLine2 is passed on as FS_Max without conversion.
                FS_Max = EleList(2)
                fn = Path.GetFileNameWithoutExtension(FileName)

                Dim FileScanner As New RangeScanner
                ' The open summary writer is passed in, so this call writes into the same file for
                ' every section.
                If FileScanner.ScanRange_2(analyzer, 1, vs, "CODE", FS_Max, "SURVEY YEAR", ScanType,
                                           AWOffset, OutputFolderName, fn, MaxFS_Output_File,
                                           Cross_Station, CStr(R_Station)) Then
                Else
                    MessageBox.Show("Cross Section Not Analyzed.")
                End If

            End If
        Next

        MaxFS_Output_File.Flush()           'keep stray writes from occuring by flusing the buffer
        MaxFS_Output_File.Close()           'always close the file at the end

        MessageBox.Show("Processing Complete")
    End Sub

    Private Sub rdoBank_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoBank.Click
        rdoBank.Checked = True
    End Sub

    Private Sub rdolevee_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoLevee.Click
        rdoLevee.Checked = True
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so the offset box is enabled only while Bank is checked.
    ''' </summary>
    Private Sub rdoBank_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoBank.CheckedChanged, rdoLevee.CheckedChanged
        If rdoBank.Checked = True Then
            txtBankAWOffset.Enabled = True
        Else
            txtBankAWOffset.Enabled = False
        End If
    End Sub

    Public Enum ScanType
        Levee = 1
        Bank = 2
        Other = 3
    End Enum
End Class
