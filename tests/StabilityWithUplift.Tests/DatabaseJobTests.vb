Imports Geotech
Imports StabilityWithUplift

''' <summary>The jobs that read the CI, river, Geotech and safety-factor databases.</summary>
Public Class DatabaseJobTests

    Private Shared Sub Choose(ByVal Box As ComboBox, ByVal Item As String)
        ' IndexOf gives −1 for an item that is not in the list, and that clears the selection
        ' instead of throwing. A wrong name therefore surfaces later in the test, not here.
        Box.SelectedIndex = Box.Items.IndexOf(Item)
    End Sub

    Private Shared Function Xy(ByVal Profile As Profile) As String
        ' Points print at full precision, X and Y joined by a comma and points by spaces, for
        ' example 0,40.5 99.6,38.5.
        Return String.Join(" ", Profile.Cast(Of Point).Select(Function(p) p.X & "," & p.Y))
    End Function

    ''' <summary>File > New > CI Database, choosing a river, a revetment, a range and a year.</summary>
    Private Shared Function NewFromCI(ByVal Form As CrossSectionDisplay, ByVal Code As String, ByVal Range As String) As List(Of String)
        ' An empty Code or Range leaves that box unchosen, which is how the incomplete-choice case
        ' is driven. The river is always Mississippi, and the year is typed rather than chosen.
        Using answers As New DialogAnswers(Sub(f)
                                               Dim dialog = CType(f, CISelectRange)
                                               Choose(dialog.cboRiver, "Mississippi")
                                               If Code <> "" Then Choose(dialog.cboRevetCode, Code)
                                               If Range <> "" Then Choose(dialog.cboRange, Range)
                                               dialog.cboSurveyYear.Text = "2010"
                                               dialog.btnOK.PerformClick()
                                               ' When OK does not dispose the dialog, as in the
                                               ' failing cases below, Exit closes it.
                                               If Not dialog.IsDisposed Then dialog.btnExit.PerformClick()
                                           End Sub)
            Form.CIDatabaseToolStripMenuItem.PerformClick()
            Return answers.Messages
        End Using
    End Function

    <Fact>
    Public Sub NewFromTheCIDatabaseDrawsTheChosenRange()
        Dim databases As New TestDatabases
        Using form = NewWindow("1")
            Assert.Empty(NewFromCI(form, "B01", "1-500"))
            ' The chart title joins the revetment code and the range with a space.
            Assert.Equal("B01 1-500", form.Chart1.Titles(0).Text)
            ' the surface is the range's 2010 survey; the strata come from its SS file
            Assert.StartsWith("0,32 100,32 ", Xy(form.Analyzer.Profiles(0)))
            ' The surface is followed by one profile per stratum; the first points of these two
            ' lie at −30 and −60.
            Assert.Equal(2, form.Analyzer.NumberOfStrata)
            Assert.Equal({-30.0, -60.0}, form.Analyzer.Profiles.Skip(1).Select(Function(p) CType(p(0), Point).Y))
            Assert.NotNull(form.Chart1.Series.FindByName("Profile1"))
        End Using
    End Sub

    <Fact>
    Public Sub AnIncompleteChoiceARangeWithoutSurveyOrSSFileGivesTheirMessages()
        Dim databases As New TestDatabases
        Using form = NewWindow("1")
            ' Each failure is followed by the same closing message. The cause moves on as more is
            ' supplied: first the missing range choice, then a missing MASTER row for C02 5-000.
            Assert.Equal({"Please Fully Specify Range", "Could Not Create Profile."}, NewFromCI(form, "B01", ""))
            Assert.Equal({"No Data Found.", "Could Not Create Profile."}, NewFromCI(form, "C02", "5-000"))
            ' Gives C02 5-000 a 2010 reading of 30 at distance 0, so the next attempt gets past
            ' the data check and stops at the SS file instead. The year column is quoted because
            ' its name is a number.
            databases.Execute("Miss", "INSERT INTO MASTER (REVETMENT_LOCATION, RANGE, DISTANCE, ""2010"") VALUES (?, ?, ?, ?)", "C02", "5-000", 0, 30)
            Assert.Equal({"SS File Not Found.", "Could Not Create Profile."}, NewFromCI(form, "C02", "5-000"))
        End Using
    End Sub

    <Fact>
    Public Sub RevetmentRangeScanWritesEachRangesFilesAndRows()
        Dim databases As New TestDatabases
        Dim messages As List(Of String)
        Using form = NewWindow("1")
            Using answers As New DialogAnswers(Sub(f)
                                                   Dim dialog = CType(f, RSRevetmentRange)
                                                   ' OK is pressed once before anything is chosen,
                                                   ' which gives the first expected message. The dialog
                                                   ' stays usable for the real choices that follow.
                                                   dialog.btnOK.PerformClick()
                                                   Choose(dialog.cboRevetCode, "B01")
                                                   Choose(dialog.cboUpperRange, "1-000")
                                                   Choose(dialog.cboLowerRange, "2-000")
                                                   dialog.cboSurveyYear.Text = "2010"
                                                   ' The offset 150 reappears in the summary header
                                                   ' checked below.
                                                   dialog.txtBankAWOffset.Text = "150"
                                                   dialog.btnOK.PerformClick()
                                                   dialog.btnExit.PerformClick()
                                               End Sub)
                form.MississippiRiverRevetmentsToolStripMenuItem1.PerformClick()
                messages = answers.Messages
            End Using
        End Using
        ' Only two messages come back: the early refusal and one completion, with none per range.
        Assert.Equal({"Please Fully Specify Range", "Range Scan Complete."}, messages)
        Dim output = Path.Combine(databases.Folder, "out")
        ' B01 from 1-000 to 2-000 yields three ranges, numbered SPM00001 to SPM00003, each with
        ' four output files.
        For Each spm In {"SPM00001", "SPM00002", "SPM00003"}
            For Each extension In {".OUT", ".P01", ".P03", ".UPL"}
                Assert.True(File.Exists(Path.Combine(output, spm & extension)), spm & extension)
            Next
        Next
        ' Rows gives, for each row, the named columns in the order listed; SQLite integers come
        ' back as Long, hence 1L.
        Dim runs = databases.Rows("SafetyFactors", "SELECT * FROM PROGRAM_RUNS", "RUN_ID", "LOCATION_NAME", "SCAN_TYPE", "SURVEY")
        ' Exactly one run row: B01 appears under the location name BOHEMIA, with scan type BANK
        ' and survey 2010.
        Assert.Equal({1L, "BOHEMIA", "BANK", "2010"}, runs.Single)
        Dim safety = databases.Rows("SafetyFactors", "SELECT * FROM SAFETY ORDER BY RANGE", "RANGE", "FILENAME", "MIN_S_F", "RUN_ID")
        ' Sorted by range, the rows pair with the SPM files in the same order, and all of them
        ' belong to run 1.
        Assert.Equal({"1-000", "1-500", "2-000"}, safety.Select(Function(r) r(0)))
        Assert.Equal({"SPM00001", "SPM00002", "SPM00003"}, safety.Select(Function(r) r(1)))
        Assert.All(safety, Sub(r) Assert.Equal(1L, r(3)))
        ' each summary line matches its SAFETY row
        Dim summary = File.ReadAllLines(Path.Combine(output, "SF-B01B.txt"))
        Assert.StartsWith("REVETMENT=BOHEMIA  CI DATABASE SURVEY=2010  BANK  A. W. FROM RIVER = 150", summary(0))
        ' Six lines: the header, two more lines, then one line per range from index 3, so
        ' summary(3 + i) lines up with safety(i).
        Assert.Equal(6, summary.Length)
        For i = 0 To 2
            Dim fields = summary(3 + i).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(safety(i)(0), fields(1))
            ' Field 1 is the range and field 2 the minimum safety factor. The precision argument
            ' rounds both values to three decimals before comparing, so the text may carry fewer
            ' digits than the database.
            Assert.Equal(CDbl(safety(i)(2)), CDbl(fields(2)), 3)
            ' Rejects a zero, negative or runaway factor written to the summary.
            Assert.InRange(CDbl(fields(2)), 0.01, 100)
        Next
    End Sub

    <Fact>
    Public Sub SurveyCrossSectionReaderReadsARangeFromMaster()
        Dim databases As New TestDatabases
        Dim reader As New SurveyCrossSectionReader(databases.ConnectionString("Miss"))
        ' Range 1-500 has a 2010 survey, and both read methods return the same four points. Year
        ' 2011 has no readings and gives an empty profile rather than an error.
        Assert.Equal("0,32 100,32 200,-18 300,-18", Xy(reader.Read(1, "2004", "B01", "1-500", "2010")))
        Assert.Equal("0,32 100,32 200,-18 300,-18", Xy(reader.Read_2(1, "2004", "B01", "1-500", "2010")))
        Assert.Equal(0, reader.Read(1, "2004", "B01", "1-500", "2011").Count)
        ' fractional readings, and a last LIDAR point less than a foot before the first survey point
        For Each row In {"3-000,0,40.5,-999,-999", "3-000,99.6,38.5,-999,-999", "3-000,100,-999,36.2,-999", "3-000,100.4,-999,-999,30.3", "3-000,200,-999,-999,-18.7",
                         "3-500,50,-999,35.5,-999", "3-500,100,-999,-999,30", "3-500,150,20,-999,-999", "3-500,200,-999,-999,-18"}
            ' Each row holds range, distance, LIDAR, BASE and the 2010 reading, with -999 marking
            ' no reading in that column.
            Dim v = row.Split(","c)
            ' Val reads a dot as the decimal point whatever the culture, so 99.6 stays 99.6.
            databases.Execute("Miss", "INSERT INTO MASTER (REVETMENT_LOCATION, RANGE, DISTANCE, LIDAR, BASE, ""2010"") VALUES (?, ?, ?, ?, ?, ?)", "B01", v(0), Val(v(1)), Val(v(2)), Val(v(3)), Val(v(4)))
        Next
        Dim ci As New CIRangeReader(databases.ConnectionString("Miss"))
        ' Read keeps the LIDAR and survey points but leaves out the BASE reading at 100,36.2.
        Assert.Equal("0,40.5 99.6,38.5 100.4,30.3 200,-18.7", Xy(reader.Read(1, "2004", "B01", "3-000", "2010")))
        ' CIRangeReader must give exactly what SurveyCrossSectionReader gives, for Read here and
        ' for Read_2 below.
        Assert.Equal("0,40.5 99.6,38.5 100.4,30.3 200,-18.7", Xy(ci.Read(1, "2004", "B01", "3-000", "2010")))
        ' Read_2 also takes the BASE reading, placing 100,36.2 by distance between the LIDAR point
        ' at 99.6 and the survey point at 100.4.
        Assert.Equal("0,40.5 99.6,38.5 100,36.2 100.4,30.3 200,-18.7", Xy(reader.Read_2(1, "2004", "B01", "3-000", "2010")))
        Assert.Equal("0,40.5 99.6,38.5 100,36.2 100.4,30.3 200,-18.7", Xy(ci.Read_2(1, "2004", "B01", "3-000", "2010")))
        ' LIDAR only past the first survey point leaves the base points before it as they are
        Assert.Equal("50,35.5 100,30 200,-18", Xy(reader.Read_2(1, "2004", "B01", "3-500", "2010")))
        Assert.Equal("50,35.5 100,30 200,-18", Xy(ci.Read_2(1, "2004", "B01", "3-500", "2010")))
    End Sub

    <Fact>
    Public Sub OtherScansTheRangesOfASurveyFile()
        Dim databases As New TestDatabases
        Dim survey = DataCopy("survey/OTHER.svy")
        Dim ranges As String() = Nothing
        Dim messages As List(Of String)
        Using form = NewWindow("1")
            Using answers As New DialogAnswers(Sub(f)
                                                   Dim dialog = CType(f, RSRevetmentRange)
                                                   ' Before a survey file is given, the name list holds
                                                   ' only OTHER BANK.
                                                   Assert.Equal({"OTHER BANK"}, dialog.cboName.Items.Cast(Of String))
                                                   dialog.txtLmn830FileName.Text = survey
                                                   ' The range list is read right after the file name
                                                   ' is set, so it shows that file's ranges. The value
                                                   ' is kept in ranges and checked after the dialog has
                                                   ' closed.
                                                   ranges = dialog.cboUpperRange2.Items.Cast(Of String).ToArray()
                                                   Choose(dialog.cboName, "OTHER BANK")
                                                   dialog.btnOK.PerformClick()
                                                   dialog.btnExit.PerformClick()
                                               End Sub)
                form.OtherToolStripMenuItem1.PerformClick()
                messages = answers.Messages
            End Using
        End Using
        ' The combo lists the ranges in the same order in which the SAFETY rows come out when
        ' sorted by file name.
        Assert.Equal({"U-300", "U-200", "U-120"}, ranges)
        Assert.Equal({"OTHER RangeScan Complete..."}, messages)
        Dim safety = databases.Rows("SafetyFactors", "SELECT * FROM SAFETY ORDER BY FILENAME", "STATION", "RANGE", "FILENAME", "RUN_ID")
        ' STATION is compared as text: 30000 for U-300, 20000 for U-200 and 12000 for U-120.
        Assert.Equal({"30000", "20000", "12000"}, safety.Select(Function(r) r(0)))
        Assert.Equal({"U-300", "U-200", "U-120"}, safety.Select(Function(r) r(1)))
        Assert.All(safety, Sub(r) Assert.Equal(1L, r(3)))
        ' The summary is named SF-, then the chosen name, then B, as with SF-B01B.txt above.
        Dim summary = File.ReadAllLines(Path.Combine(databases.Folder, "out", "SF-OTHER BANKB.txt"))
        Assert.Equal(6, summary.Length)
        ' safety(2)(2) is the FILENAME of the U-120 row, and its UPL is written to the same out
        ' folder.
        Assert.True(File.Exists(Path.Combine(databases.Folder, "out", CStr(safety(2)(2)) & ".UPL")))
    End Sub

End Class
