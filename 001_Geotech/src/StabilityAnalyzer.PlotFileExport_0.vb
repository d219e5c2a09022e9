Imports System.IO


Partial Public Class StabilityAnalyzer



    ''' <summary>
    ''' Overwrites FileName.P01 and FileName.P03. The result is always True, and any exception
    ''' propagates to the caller.
    ''' </summary>
    Public Function ExportToMultiStabilityPlotFile_0(ByVal FileName As String, ByRef SSFR As SSFileReader, ByVal TitleBlockLine1 As String, ByVal TitleBlockLine2 As String) As Boolean

        Dim PlotFileName As String = FileName & ".P01"
        Dim PlotFile As New StreamWriter(PlotFileName, False)

        Dim DataFileName As String
        Dim DataFile As StreamWriter

        '   Translate the geometry and results of the SSTAB3 analysis
        '   into the analagous data items required for MULTI.
        '   We must make several passes through the data structures returned from the SSTAB3 analysis.
        '   We must find and save values needed to fill the PlotFile.
        '   We must find and save values needed to fill the DataFile .

        Dim i, it As Int32
        Dim xa As Double
        Dim Pceny As Double   '   Title block value. 
        Dim YofStratumThickerThan85 As Double

        Dim j, jf, ipmax As Int32
        Dim xintor, xintoc As Double
        Dim ff As FailureSurface
        Dim AW As Polyline
        Dim ncrit As Int32
        Dim crDist As Double
        Dim fa As FailureSurface

        Dim iw, ia, k As Int32
        Dim soln As String
        Dim ype() As Double

        Dim ns, nt, ntot, ifs, iregn As Int32
        Dim xo, xdum, ydum, GridInterval As Double
        Dim Success As Boolean

        Dim LimitData As ArrayList = New ArrayList

        Dim XMIN, YMS As Double

        '  Use Title Block Values where available, and hardcoded guesses otherwise for vaues not offered in title block.

        '       gleaned limits from profile and boring maximums, rounded up and down to nearest 20

        Dim XMAX, YMAX As Double


        '   Start of values we must fill in from SSTABS structures.

        Call GetExtent(XMIN, XMAX, YMS, YMAX)
        '   {We have overridden the .XMin and .YMS values above, "capturing" them from the 
        '    scanned ranges rather than from tile block values (or earlier SSTab ranges).
        XMIN = CInt((XMIN - 20) / 20) * 20.0
        ' Each extent is pushed out by 20 and rounded to a multiple of 20 with CInt, which rounds
        ' to nearest (ties to even), not floor or ceiling. For example, XMAX 137 becomes 160, XMAX
        ' 110 becomes 120 (6.5 rounds to 6), and XMIN 13 becomes 0.
        XMAX = CInt((XMAX + 20) / 20) * 20.0
        YMS = CInt((YMS - 20) / 20) * 20.0
        YMAX = CInt((YMAX + 20) / 20) * 20.0
        '   Pceny has to be set after everything that potentially might change Y, including ranges on later plot elements (such as
        '    profile surfaces or borings.
        Pceny = Profiles(0).MaxYX()

        For i = 0 To NumberOfStrata - 1
            If Strata(i).SoilProps(0).UnitWtAtCenter < 85 Then Exit For
        Next

        ' i is left at the first stratum whose boring-0 unit weight is below 85, or at
        ' NumberOfStrata if none is. Profiles must therefore have an entry at that index.
        YofStratumThickerThan85 = CDbl(Profiles(i)(0).Y)


        ' Header fields are positional, with fixed widths, in this order.
        PlotFile.Write("{0,9:F2}", XMAX)
        PlotFile.Write("{0,9:F2}", Pceny)
        PlotFile.Write("{0,9:F2}", YMAX)
        PlotFile.Write("{0,9:F2}", YMS)
        PlotFile.Write("{0,9:F2}", SSFR.ESCALA)
        PlotFile.Write("{0,9:F2}", SSFR.SCLFAC)
        PlotFile.Write("{0,5:D}", CInt(YofStratumThickerThan85))
        PlotFile.Write("{0,4:D}", SSFR.JSIDE)
        PlotFile.Write("{0,4:D}", SSFR.N1111)
        PlotFile.Write("{0,4:D}", SSFR.N2222)

        PlotFile.WriteLine()
        PlotFile.WriteLine(" ")
        PlotFile.WriteLine("      * RANGE SCAN STABILITY ANALYSIS *")
        PlotFile.WriteLine(" ")
        PlotFile.WriteLine(TitleBlockLine1)
        PlotFile.WriteLine(TitleBlockLine2)
        PlotFile.WriteLine(" REGIONAL LEVEE AUTHORITY    RIVERTON")
        PlotFile.WriteLine(String.Format("     FLOOD PROTECTION DIVISION          {0}", "950127"))

        '   End of Title Block analogs

        '   Start of Data transfer from SSTABS data structures

        PlotFile.Write("{0,10:D}", NumberOfStrata)

        For i = 0 To NumberOfBorings - 1
            PlotFile.Write("{0,10:F2}", Borings(i))
        Next
        PlotFile.WriteLine()
        For Each p As Profile In Profiles
            PlotFile.WriteLine("{0,10:D}", p.Count)
            For i = 0 To p.Count - 1
                PlotFile.WriteLine("{0,10:F2}{1,10:F2}", p(i).X, p(i).Y)
            Next
        Next
        '   End of data transfer from SSTABS Profile Points structure (stored as a point array)

        '   Start of data transfer from SSTABS Critical Wedge structure

        For idx As Int32 = 0 To FailureSurfaces.Count - 1
            ff = FailureSurfaces(idx)
            ' Surfaces that were not analyzed are left out here and in the crossover scan below.
            If Not ff.Analyzed Then
                Continue For
            End If
            it = ff.StratumToCheck
            PlotFile.WriteLine("{0,5:D}    1.00", it)
            AW = ff.ActiveWedgeSurfaces(ff.CriticalActiveWedge)
            ' Surface points are written from last to first.
            For j = AW.Count - 1 To 0 Step -1
                PlotFile.WriteLine("{0,10:F2}{1,10:F2}", AW(j).X, AW(j).Y)
                it -= 1
            Next
            ' it was decremented once per surface point, so this pads with copies of the first
            ' point until StratumToCheck + 1 points are written. For example, StratumToCheck 4
            ' with 3 points adds 2 copies. A surface with more points than that gets no padding.
            For j = it To 0 Step -1
                PlotFile.WriteLine("{0,10:F2}{1,10:F2}", AW(0).X, AW(0).Y)
            Next

            it = ff.StratumToCheck
            PlotFile.WriteLine("{0,5:D}    50.00", it)
            AW = ff.PassiveWedgeSurfaces(ff.CriticalPassiveWedge)
            For j = AW.Count - 1 To 0 Step -1
                PlotFile.WriteLine("{0,10:F2}{1,10:F2}", AW(j).X, AW(j).Y)
                it -= 1
            Next
            For j = it To 0 Step -1
                PlotFile.WriteLine("{0,10:F2}{1,10:F2}", AW(0).X, AW(0).Y)
            Next

            ' The two totals are the sum of the three resistances and the active force minus the
            ' passive force. Only index 0 of each result array is exported.
            PlotFile.WriteLine("{0,3:D}{1,8:F0}{2,8:F0}{3,8:F0}{4,8:F0}{5,8:F0}{6,8:F0}{7,8:F0}{8,8:F0}{9,5:F3}", _
                ff.StratumToCheck, ff.AssumedFailureSurfaceElevation, _
                ff.ActiveWedgeResistances(0), ff.CentralBlockResistances(0, 0), ff.PassiveWedgeResistances(0), _
                ff.ActiveWedgeForces(0), ff.PassiveWedgeForces(0), _
                ff.ActiveWedgeResistances(0) + ff.CentralBlockResistances(0, 0) + ff.PassiveWedgeResistances(0), _
                ff.ActiveWedgeForces(0) - ff.PassiveWedgeForces(0), _
                ff.FactorsOfSafety(0, 0))

        Next

        '   Start of Failure surface analysis steps
        PlotFile.WriteLine("   50   50.00")

        '   Start of logic to find crossovers for every failure surface.
        LimitData.Clear()
        For j = 0 To GetNumberOfFailureSurfaces() - 1            '   Outer iteration over failure surfaces
            fa = FailureSurfaces(j)
            If Not fa.Analyzed Then
                Continue For
            End If
            iw = fa.CriticalActiveWedge
            ia = fa.CriticalPassiveWedge
            xa = fa.ActiveWedgeSurfaces(iw)(0).X                                   'Min Dist (x value) to Active Wedge
            xintoc = fa.PassiveWedgeSurfaces(ia)(0).X              'Max Dist (x value) to Passive Wedge
            ' k starts at 1, so the first distance is never checked. Crossovers left of the
            ' critical active wedge start are skipped.
            For k = 1 To fa.Distances.Count - 1           '  Inner iteration for every distance listed in Failure surface.
                crDist = CDbl(fa.Distances(k))
                If crDist >= xa Then
                    If fa.EffectiveStrengths(k).CrossOver Then
                        '       ' Crossover exists; so calculate and store results
                        xintor = fa.Elevations(k)
                        ' Each crossover adds a distance and elevation pair, so ncrit is always
                        ' even.
                        LimitData.Add(crDist)
                        LimitData.Add(xintor)
                    End If
                End If
            Next k
        Next
        '  Limited Data array is now formed and is written seven points per line.  Insert appropriate junk in unused slots.

        ncrit = LimitData.Count

        ' ipmax is a multiple of 14, so rows always hold exactly 7 values. CInt rounding keeps it
        ' at least ncrit + 7. For example, ncrit 20 gives 28 and ncrit 21 gives 42.
        ipmax = (CInt(ncrit / 14) + 1) * 14   'Initialization of ipmax allots storage for 14-point per line storage that is sufficient to hold entire LimitData array
        ReDim ype(ipmax)
        '   Initialize entire Ype array to instances of 0, 9E+7.
        For j = 0 To ipmax - 2 Step 2
            ype(j) = 0
            ype(j + 1) = 9.0E+7
        Next
        '  Now transfer the LimitData Array into the Ype array.
        For j = 0 To ncrit - 1
            ype(j) = CDbl(LimitData(j))
        Next
        jf = 0
        For j = 0 To ipmax - 1
            jf += 1
            PlotFile.Write("{0,11:F2}", ype(j))
            ' ipmax is a multiple of 7, so the last row is always terminated.
            If jf >= 7 Then
                PlotFile.WriteLine()
                jf = 0
            End If
        Next

        '   End of logic to find crossovers for every failure surface.
        '  For each stratum (now layer) transfer the relevant soil properties,
        '  For each stratum , get the note.

        For it = 0 To NumberOfStrata - 1
            ' The stratum number is written with two decimals, for example 1.00.
            PlotFile.Write("{0,8:F2}", it + 1)
            soln = Strata(it).SoilNote.Trim()
            soln = soln.Trim("'"c)
            ' Padding means Substring(0, 3) cannot fail on a short or empty note. The note field
            ' is always exactly 3 characters.
            soln += "   "
            PlotFile.Write("{0}", soln.Substring(0, 3))
            For ia = 0 To NumberOfBorings - 1
                PlotFile.Write("{0,8:F2}", Strata(it).SoilProps(ia).UnitWtAtCenter)
            Next
            For ia = 0 To NumberOfBorings - 1
                PlotFile.Write("{0,8:F2}", Strata(it).SoilProps(ia).CohesionAtCenter)
            Next
            For ia = 0 To NumberOfBorings - 1
                PlotFile.Write("{0,8:F2}", Strata(it).SoilProps(ia).CohesionAtBottom)
            Next
            PlotFile.Write("{0,8:F2}", Strata(it).SoilFrictionAngle)
            PlotFile.WriteLine()
        Next it

        PlotFile.Close()

        DataFileName = FileName & ".P03"
        DataFile = New StreamWriter(DataFileName, False)
        ns = 0
        nt = 0
        ntot = 0
        GridInterval = 20
        ' XMIN is already a multiple of 20, so xo equals XMIN - 20. For example, XMIN 0 gives -20.
        xo = GridInterval * CInt((XMIN - GridInterval) / GridInterval)
        DataFile.WriteLine("{0,5:D}{1,5:D}{2,5:D}{3,10:F2}", ns, nt, ntot, xo)
        ifs = 0
        iregn = 0
        xdum = 0
        ydum = 0
        DataFile.WriteLine("{0,5:D}{1,5:D}{2,5:F0}{3,5:F0}", ifs, iregn, xdum, ydum)
        DataFile.Close()
        Success = True
        Return Success
    End Function


End Class
