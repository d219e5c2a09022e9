Imports Geotech

''' <summary>The rules of the analysis engine that the main window's jobs rest on.</summary>
Public Class EngineTests

    ''' <summary>
    ''' Fails the test at once if Read returns False, so every caller gets an analyzer whose file
    ''' loaded without an error.
    ''' </summary>
    Private Shared Function Read(ByVal FileName As String) As StabilityAnalyzer
        Dim reader As New StabilityFileReader
        Assert.True(reader.Read(FileName))
        Return reader.Analyzer
    End Function

    ''' <summary>
    ''' Follows the order the window's jobs use: CheckProfiles must pass before FixProfiles and
    ''' AnalyzeFailureSurface run; iFS indexes the surface both for the analysis and for the result
    ''' returned.
    ''' </summary>
    Private Shared Function Analyzed(ByVal FileName As String, ByVal iFS As Integer) As FailureSurface
        Dim a = Read(FileName)
        Assert.True(a.CheckProfiles())
        a.FixProfiles()
        a.AnalyzeFailureSurface(iFS)
        Return a.FailureSurfaces(iFS)
    End Function

    ''' <summary>
    ''' FactorsOfSafety is indexed by active wedge, then passive wedge, so this is the factor of the
    ''' critical pair.
    ''' </summary>
    Private Shared Function CriticalFactor(ByVal fs As FailureSurface) As Double
        Return fs.FactorsOfSafety(fs.CriticalActiveWedge, fs.CriticalPassiveWedge)
    End Function

    <Fact>
    Public Sub InvalidProfilesAreNotAnalyzed()
        ' crossing.upl fails CheckProfiles (the window asks to fix it), and without FixProfiles
        ' the analysis must leave the surface unanalyzed.
        Dim a = Read(DataFile("crossing.upl"))
        a.CheckProfiles()
        a.AnalyzeFailureSurface(0)
        Assert.False(CType(a.FailureSurfaces(0), FailureSurface).Analyzed)
    End Sub

    <Fact>
    Public Sub TheCriticalActiveWedgeGivesTheLeastFactorOfSafety()
        Dim fs = Analyzed(DataFile("bank.upl"), 1)
        Assert.True(fs.Analyzed)
        ' One factor for each test active wedge, each paired with the critical passive wedge, so
        ' the least of them must be the critical factor.
        Dim factors = Enumerable.Range(0, fs.ActiveWedgeForces.Count).Select(Function(i) fs.FactorsOfSafety(i, fs.CriticalPassiveWedge)).ToList()
        Assert.True(factors.Count > 5)
        Assert.Equal(factors.Min(), CriticalFactor(fs))
        Assert.InRange(CriticalFactor(fs), 0.5, 5.0)
        ' each test wedge starts 5 further on
        Assert.Equal(CDbl(fs.ActiveWedgeStartDistance) + 5, CDbl(fs.ActiveWedgeSurfaces(1)(0).X))
    End Sub

    <Fact>
    Public Sub AHigherPiezometricLineLowersTheFactorOfSafety()
        Dim low = CriticalFactor(Analyzed(DataFile("bank.upl"), 1))
        Dim higher = DataCopy("bank.upl")
        ' Raises both ends of the line drawn dashed in the window from (0,95)-(250,82) to
        ' (0,99)-(250,86), four higher each.
        File.WriteAllLines(higher, File.ReadAllLines(higher).Select(Function(l) If(l = "0 95 250 82 9999 0", "0 99 250 86 9999 0", l)))
        Dim high = CriticalFactor(Analyzed(higher, 1))
        Assert.True(high < low, String.Format("{0} should be below {1}", high, low))
        Dim none = DataCopy("bank.upl")
        ' The copy named none drops that line and the "1 1 1 1" line and edits "2 1 2 1"; its
        ' factor must come out above the original's.
        File.WriteAllLines(none, File.ReadAllLines(none).Select(Function(l) If(l = "2 1 2 1", "2 1 0 1", l)).Where(Function(l) l <> "0 95 250 82 9999 0" AndAlso l <> "1 1 1 1"))
        Assert.True(CriticalFactor(Analyzed(none, 1)) > low)
        ' where the stratum below takes a higher line, the weight is balanced against that uplift
        Dim two = DataCopy("bank.upl")
        ' The added line has the same form as the first, from (0,105) to (250,125), so it lies
        ' above the first everywhere.
        File.WriteAllLines(two, File.ReadAllLines(two).Select(Function(l) If(l = "2 1 2 1", "2 1 2 2", If(l = "1 1 1 1", "1 1 2 2", If(l = "0 95 250 82 9999 0", l & vbLf & "0 105 250 125 9999 0", l)))))
        Dim fs = Analyzed(two, 0)
        ' At least one distance strictly between 0 and 100 must have its weight and uplift within
        ' 0.1 of each other.
        Assert.Contains(Enumerable.Range(0, fs.Distances.Count), Function(i) fs.Distances(i) > 0 AndAlso fs.Distances(i) < 100 AndAlso Math.Abs(fs.Weights(i) - fs.UpliftValues(i)) < 0.1)
    End Sub

    <Fact>
    Public Sub APassiveWedgeIsRefusedAboveTheGroundAndBeyondTheSection()
        Dim a = Read(DataFile("bank.upl"))
        a.CheckProfiles()
        a.FixProfiles()
        a.AnalyzeFailureSurface(0)
        Dim fs As FailureSurface = a.FailureSurfaces(0)
        Dim count = fs.PassiveWedgeSurfaces.Count
        ' the ground is at 83.2 at x = 142, below the surface's elevation of 84
        Assert.False(a.AddNewPassiveWedge(0, 142.0))
        ' A start past MaxDistance is refused as well, by the same False result.
        Assert.False(a.AddNewPassiveWedge(0, fs.MaxDistance + 1))
        ' Neither refusal may leave anything behind: the surface list and the location list both
        ' keep their earlier count.
        Assert.Equal(count, fs.PassiveWedgeSurfaces.Count)
        Assert.Equal(count, fs.PassiveWedgeLocations.Count)
    End Sub

    <Fact>
    Public Sub ALockedActiveWedgeStartHasThe90000OffsetTakenOff()
        Dim input = DataCopy("bank.upl")
        ' Surface 1's active wedge start of 60 is written as 90060.
        File.WriteAllLines(input, File.ReadAllLines(input).Select(Function(l) If(l = "2 60 65 180 65 0", "2 90060 65 180 65 0", l)))
        ' No check or analysis is run, so the offset is taken off while reading.
        Dim fs As FailureSurface = Read(input).FailureSurfaces(1)
        Assert.True(fs.ActiveWedgeLocked)
        Assert.Equal(60.0, CDbl(fs.ActiveWedgeStartDistance))
    End Sub

End Class
