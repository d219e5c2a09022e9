Imports StabilityWithUplift

''' <summary>Range Scan > UPL Files: RSFileAnalysis scans a folder of .upl files.</summary>
Public Class UplFilesScanTests

    ''' <summary>Fills the dialog as a user does, presses Analyze Files, then Exit.</summary>
    Private Shared Function Scan(ByVal Input As String, ByVal Output As String, ByVal FromFile As String, ByVal ToFile As String, ByVal Bank As Boolean) As List(Of String)
        Dim messages As List(Of String) = Nothing
        Using form = NewWindow("1")
            ' The callback casts the form it receives to the dialog. It fills the folders and file
            ' limits and picks levee or bank; only a bank scan also types the 120 offset. It then
            ' presses Analyze Files and then Exit.
            Using answers As New DialogAnswers(Sub(f)
                                                   Dim dialog = CType(f, RSFileAnalysis)
                                                   dialog.txtInputFolder.Text = Input
                                                   dialog.txtOutputFolder.Text = Output
                                                   dialog.cboFromFile.Text = FromFile
                                                   dialog.cboToFile.Text = ToFile
                                                   If Bank Then dialog.rdoBank.PerformClick() Else dialog.rdoLevee.PerformClick()
                                                   If Bank Then dialog.txtBankAWOffset.Text = "120"
                                                   dialog.btnAnalyzeFiles.PerformClick()
                                                   dialog.btnExit.PerformClick()
                                               End Sub)
                ' The callback above runs for the dialog that this menu click opens.
                form.UPLFilesToolStripMenuItem1.PerformClick()
                ' The texts are read before answers is disposed. The tests compare them with texts
                ' such as "Processing Complete".
                messages = answers.Messages
            End Using
        End Using
        Return messages
    End Function

    Private Shared Function UplFolder() As String
        ' The folder holding the copy of R10.upl becomes the input folder. R20, R30 and R40 are
        ' copied beside it, so it holds four .upl files.
        Dim folder = Path.GetDirectoryName(DataCopy("upl/R10.upl"))
        For Each name In {"R20", "R30", "R40"}
            File.Copy(DataFile("upl/" & name & ".upl"), Path.Combine(folder, name & ".upl"))
        Next
        Return folder
    End Function

    <Fact>
    Public Sub AnalyzeFilesScansTheFilesFromFromToTo()
        Dim input = UplFolder()
        Dim output = Path.Combine(input, "out")
        Directory.CreateDirectory(output)
        ' Only the files from R20 to R30 are analyzed; R10 and R40 leave no output. Each analyzed
        ' file gives .OUT, .P01 and .P03, and a levee scan writes its summary to SF-UPLL.txt.
        Assert.Equal({"Processing Complete"}, Scan(input, output, "R20", "R30", False))
        Dim names = Directory.GetFiles(output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)
        Assert.Equal({"R20.OUT", "R20.P01", "R20.P03", "R30.OUT", "R30.P01", "R30.P03", "SF-UPLL.txt"}, names)
        Dim summary = File.ReadAllLines(Path.Combine(output, "SF-UPLL.txt"))
        Assert.Equal("REVETMENT=UPL  CI DATABASE SURVEY=UPL  LEVEE", summary(0))
        ' Five lines: three header lines, then one line for each of the two analyzed files.
        Assert.Equal(5, summary.Length)
        ' each line's safety factor is the least one of its .OUT file
        For Each line In summary.Skip(3)
            ' Splitting on runs of spaces gives the safety factor in fields(2), the kind in
            ' fields(5) and the section's file name in fields(6).
            Dim fields = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim factors = File.ReadAllLines(Path.Combine(output, fields(6) & ".OUT")).
                Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).
                Where(Function(f) f.Length = 5 AndAlso IsNumeric(f(0)) AndAlso IsNumeric(f(4))).Select(Function(f) CDbl(f(4)))
            Assert.Equal(factors.Min(), CDbl(fields(2)), 3)
            Assert.Equal("LEVEE", fields(5))
        Next
        ' The station comes from the section title: "STATION 20+00 R20" gives 2000.
        Assert.StartsWith("      2000      R20", summary(3))
        Assert.StartsWith("      3000      R30", summary(4))
        ' the folders are kept in the user settings, so the dialog shows them next time
        Using dialog As New RSFileAnalysis
            dialog.Show()
            Assert.Equal(input, dialog.txtInputFolder.Text)
            Assert.Equal(output, dialog.txtOutputFolder.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ABankScanUsesItsOffsetAndItsOwnSummary()
        Dim input = UplFolder()
        Dim output = Path.Combine(input, "out")
        Directory.CreateDirectory(output)
        Scan(input, output, "R40", "R40", True)
        Dim summary = File.ReadAllLines(Path.Combine(output, "SF-UPLB.txt"))
        Assert.Equal("REVETMENT=UPL  CI DATABASE SURVEY=UPL  BANK", summary(0))
        ' A bank scan writes SF-UPLB.txt instead: three header lines plus one line for R40.
        Assert.Equal(4, summary.Length)
        Assert.Contains("BANK", summary(3))
        ' the active wedge starts 120 before the ground's -5 crossing at 170
        Assert.Contains("A.W. LOC.   50.00 FT.", File.ReadAllText(Path.Combine(output, "R40.OUT")))
    End Sub

    <Fact>
    Public Sub MissingFoldersAndLimitsGiveTheirMessages()
        Dim input = UplFolder()
        Assert.Equal({"You must enter an input folder."}, Scan("", input, "R20", "R30", False))
        Assert.Equal({"You must enter an input folder."}, Scan(Path.Combine(input, "none"), input, "R20", "R30", False))
        Assert.Equal({"You must enter an output folder."}, Scan(input, Path.Combine(input, "none"), "R20", "R30", False))
        Assert.Equal({"You must enter a from file."}, Scan(input, input, "", "R30", False))
        Assert.Equal({"You must enter a to file."}, Scan(input, input, "R20", "", False))
        ' a section whose title gives no station, or no number for it, is left out
        For Each name In {"R20", "R30"}
            Dim file = Path.Combine(input, name & ".upl")
            ' R20's title loses its station and R30's gets "30+XX", which has no number. Both are
            ' skipped with "Cross Section Not Analyzed.", and R40 still runs, so the summary has 3
            ' + 1 = 4 lines.
            IO.File.WriteAllLines(file, IO.File.ReadAllLines(file).Select(Function(l) If(l = "STATION 20+00 R20", "R20", If(l = "STATION 30+00 R30", "STATION 30+XX R30", l))))
        Next
        Dim output = Path.Combine(input, "out")
        Directory.CreateDirectory(output)
        Assert.Equal({"Cross Section Not Analyzed.", "Cross Section Not Analyzed.", "Processing Complete"}, Scan(input, output, "R20", "R40", False))
        Assert.Equal(4, IO.File.ReadAllLines(Path.Combine(output, "SF-UPLL.txt")).Length)
    End Sub

    <Fact>
    Public Sub APassiveWedgeHeavierThanTheActiveOneIsNotTheLeastFactor()
        Dim input = UplFolder()
        Dim output = Path.Combine(input, "out")
        Directory.CreateDirectory(output)
        ' the ground rises again at the far end, above the active side
        Dim r10 = Path.Combine(input, "R10.upl")
        ' After 150 75 the line now continues 240 75 250 100.5 instead of 250 75, adding one more
        ' point at its end.
        File.WriteAllText(r10, File.ReadAllText(r10).Replace("150 75 250 75", "150 75 240 75 250 100.5"))
        Scan(input, output, "R10", "R10", False)
        Dim fields = File.ReadAllLines(Path.Combine(output, "SF-UPLL.txt"))(3).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' The least factor must lie between 0.01 and 100, and every "MIN FS =" value in R10.OUT
        ' must be above zero.
        Assert.InRange(CDbl(fields(2)), 0.01, 100)
        Assert.All(File.ReadAllLines(Path.Combine(output, "R10.OUT")).Where(Function(l) l.Contains("MIN FS =")), Sub(l) Assert.True(CDbl(l.Substring(l.IndexOf("=") + 1)) > 0, l))
    End Sub

End Class
