Imports Geotech

''' <summary>The Geotech calls that a caller of the library makes directly.</summary>
Public Class LibraryCallsTests

    ''' <summary>
    ''' Each call uses a new analyzer; DialogAnswers closes any message box Read shows with its
    ''' first button, so a failing read cannot leave the test waiting, and the result must still be
    ''' True.
    ''' </summary>
    Private Shared Function ReadSS(ByVal FileName As String) As SSFileReader
        Dim reader As New SSFileReader(New StabilityAnalyzer)
        Using New DialogAnswers
            Assert.True(reader.Read(FileName))
        End Using
        Return reader
    End Function

    ''' <summary>
    ''' Gives a profile as space-separated "x,y" pairs, such as "58.6,68.3 67.9,78.8", so whole
    ''' profiles compare as one sequence.
    ''' </summary>
    Private Shared Function Xy(ByVal Profile As Profile) As String
        Return String.Join(" ", Profile.Cast(Of Point).Select(Function(p) p.X & "," & p.Y))
    End Function

    <Fact>
    Public Sub SSFileFixerAddsATopCohesionStratumBelowAFrictionalOne()
        ' Works on a copy, so the edits below never touch tests/data.
        Dim input = DataCopy("ss/R30.SS")
        ' each profile over two lines, as SSFileReader reads them
        File.WriteAllText(input, File.ReadAllText(input).Replace(" 450 ", vbLf & "450 "))
        Dim output = Path.Combine(Path.GetDirectoryName(input), "fixed")
        Directory.CreateDirectory(output)
        Dim analyzer As New StabilityAnalyzer
        ' Asks for one stratum to be added; the file's own strata show in the analyzer as three.
        Dim fixer As New SSFileFixer(analyzer) With {.OutputFileDirectory = output, .NumberOfStrataToAdd = 1}
        Assert.True(fixer.Fix(input))
        ' Fix fills the analyzer it was given while reading: the title, two borings at 50 and 150,
        ' and the strata.
        Assert.Equal("SAMPLE SS FILE R30", analyzer.TitleLine1)
        Assert.Equal({50.0, 150.0}, analyzer.Borings.Cast(Of Double))
        Assert.Equal(3, analyzer.Strata.Count)
        ' the fixed file holds the extra stratum, with the top cohesion of 2 x 400 - 500, and its profile
        Dim lines = File.ReadAllLines(Path.Combine(output, "R30.SS"))
        ' The indexes are zero-based, so these are the sixth and ninth lines of the fixed file.
        Assert.Equal("4 250 350 1.3 1 0 0 0", lines(5))
        Assert.Equal("0 115 115 300 300 300 300 CLAY", lines(8))
        ' Reading the fixed file back must give one stratum more, four, with five profiles, and
        ' the third stratum's first soil properties must hold the cohesion of 300.
        Dim fixedAnalyzer = ReadSS(Path.Combine(output, "R30.SS")).Analyzer
        Assert.Equal(4, fixedAnalyzer.NumberOfStrata)
        Assert.Equal(5, fixedAnalyzer.Profiles.Count)
        Assert.Equal(300.0, CType(CType(fixedAnalyzer.Strata(2), Stratum).SoilProps(0), SoilProperties).CohesionAtCenter)
        ' a file that ends inside its profiles is refused
        File.WriteAllLines(input, File.ReadAllLines(input).Take(11))
        ' A new fixer with a new analyzer and the default number of strata to add, so only the cut
        ' file differs.
        Assert.False(New SSFileFixer(New StabilityAnalyzer) With {.OutputFileDirectory = output}.Fix(input))
    End Sub

    <Fact>
    Public Sub SPMFileWriterWritesAFileThatReadsBackTheSame()
        ' Read straight from tests/data; only the folder of a fresh copy is used, so the written
        ' file lands in a temporary folder.
        Dim original = ReadSS(DataFile("ss/R20.SS")).Analyzer
        Dim written = Path.Combine(Path.GetDirectoryName(DataCopy("ss/R20.SS")), "written.SS")
        ' These three values must come back unchanged from the reader as 1, 5 and 2.
        Dim writer As New SPMFileWriter With {.IBRR = 1, .DEEL = 5, .BRR1 = 2}
        ' written where the culture's decimal separator is a comma
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma; the Finally block puts the thread's culture back
        ' even when Write throws, and reading back runs under that culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(writer.Write(original, written))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' ReadSS asserts that Read returns True, so a number written with a comma that the reader
        ' cannot parse fails here.
        Dim reader = ReadSS(written)
        Assert.Equal({1, 5, 2}, {reader.IBRR, reader.DEEL, reader.BRR1})
        Dim back = reader.Analyzer
        Assert.Equal(original.Borings.Cast(Of Double), back.Borings.Cast(Of Double))
        ' the profiles keep the 200 offset that the writer adds
        back.OffsetProfiles(-200)
        Assert.Equal(original.Profiles.Select(AddressOf Xy), back.Profiles.Select(AddressOf Xy))
        Assert.Equal(original.NumberOfStrata, back.NumberOfStrata)
        ' Every stratum is compared in order, and each has two sets of soil properties at indexes
        ' 0 and 1.
        For i = 0 To original.NumberOfStrata - 1
            Dim a As Stratum = original.Strata(i), b As Stratum = back.Strata(i)
            Assert.Equal(CDbl(a.SoilFrictionAngle), CDbl(b.SoilFrictionAngle))
            Assert.Equal(a.SoilNote, b.SoilNote)
            For j = 0 To 1
                Dim pa As SoilProperties = a.SoilProps(j), pb As SoilProperties = b.SoilProps(j)
                Assert.Equal({pa.UnitWtAtCenter, pa.CohesionAtCenter, pa.CohesionAtBottom, pa.CohesionAtTop}, {pb.UnitWtAtCenter, pb.CohesionAtCenter, pb.CohesionAtBottom, pb.CohesionAtTop})
            Next
        Next
    End Sub

    <Fact>
    Public Sub ReducePointsDropsThePointBetweenTwoInLine()
        ' the first three lie in a line, though rounding makes Heron's product for them negative
        Dim profile As New Profile
        ' The fourth point, at 80,60, breaks the line and must be kept, while the middle point
        ' 61.7,71.8 is dropped.
        For Each p In {New SurfacePoint(58.6, 68.3, 0), New SurfacePoint(61.7, 71.8, 0), New SurfacePoint(67.9, 78.8, 0), New SurfacePoint(80, 60, 0)}
            profile.Add(p)
        Next
        Assert.Equal("58.6,68.3 67.9,78.8 80,60", Xy(Calc.ReducePoints(profile, 3)))
    End Sub

    <Fact>
    Public Sub AnalysisReportReaderReadsBackTheReportOfAnAnalysis()
        ' Analyzes both surfaces so the report holds two, in the same order the window uses.
        Dim reader As New StabilityFileReader
        Dim input = DataCopy("bank.upl")
        Assert.True(reader.Read(input))
        Dim analyzer = reader.Analyzer
        analyzer.CheckProfiles()
        analyzer.FixProfiles()
        analyzer.AnalyzeFailureSurface(0)
        analyzer.AnalyzeFailureSurface(1)
        analyzer.ReportFileName = Path.ChangeExtension(input, ".txt")
        analyzer.GenerateReport()
        analyzer.WriteReport()

        Dim report As New AnalysisReportReader
        Assert.True(report.Read(analyzer.ReportFileName))
        ' The counts bank.upl gives: three profiles, one vertical, one piezometric profile and the
        ' two surfaces analyzed.
        Assert.Equal({3, 1, 1, 2}, {report.NumProfiles, report.NumVerticals, report.NumPiezometricProfiles, report.numFS})
        For i = 0 To 1
            Dim fs As FailureSurface = analyzer.FailureSurfaces(i)
            Dim results As AnalysisReportReader.FailureSurfaceResults = report.Failure_Surfaces(i)
            Assert.Equal(CInt(fs.StratumToCheck), results.Stratum)
            Assert.Equal(CDbl(fs.AssumedFailureSurfaceElevation), results.El_1)
            Assert.Equal(fs.Distances.Count, results.Dist.Count)
            Assert.Equal(fs.ActiveWedgeForces.Count, results.Active_FS.Count)
            ' The report rounds factors to two places, so the value compared is rounded the same
            ' way, for active wedge 2 and passive wedge 0.
            Assert.Equal(Math.Round(CDbl(fs.FactorsOfSafety(2, 0)), 2), CDbl(results.Active_FS(2)))
            Assert.Equal(CDbl(fs.ActiveWedgeSurfaces(fs.CriticalActiveWedge)(0).X), results.Crit_Active_Loc)
            ' The report lists one fewer test passive factor than the surface has passive wedge
            ' surfaces.
            Assert.Equal(fs.PassiveWedgeSurfaces.Count - 1, results.Test_Passive_FS.Count)
        Next
        ' a report that ends inside a surface's tables is refused with its line
        Dim lines = File.ReadAllLines(analyzer.ReportFileName)
        ' Keeping the first 30 lines cuts the report inside a surface's tables.
        File.WriteAllLines(analyzer.ReportFileName, lines.Take(30))
        ' The error box is recorded and closed with its first button; Single requires that exactly
        ' one message was shown.
        Using answers As New DialogAnswers
            Assert.False(New AnalysisReportReader().Read(analyzer.ReportFileName))
            Assert.StartsWith("ERROR: Report: " & analyzer.ReportFileName & " Line: ", answers.Messages.Single)
        End Using
    End Sub

End Class
