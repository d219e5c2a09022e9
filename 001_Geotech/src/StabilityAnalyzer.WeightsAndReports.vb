' Computes soil weights, uplift and heights along vertical lines through the layered section,
' integrates weights along straight stretches of a failure surface, and formats analysis results
' into a text report. Each vertical measurement builds a ray 10000 units long from a point and
' intersects it with a profile through Calc.GetIntersectionPoint. The weight loops walk Profiles
' indices downward while elevations rise, so lower indices are expected to lie higher.
' CalculateWeight samples CalculateWeightAtPoint at stations and sums them by the trapezoid rule.
' GenerateReport rebuilds ReportBuffer, and WriteReport must follow it to put that buffer into
' ReportFileName.
Imports System.Math
Imports System.IO

Partial Public Class StabilityAnalyzer


    ''' <summary>
    ''' Integrates the column weight above the straight chord from StartPoint to EndPoint by
    ''' sampling CalculateWeightAtPoint at a set of x stations and summing trapezoids between
    ''' neighbours; coincident end points return zero at once.
    ''' </summary>
    Public Function CalculateWeight(ByRef FSDistances As ArrayList, ByRef iStrata As Integer, ByVal StartPoint As Point, ByRef EndPoint As Point) As Double
        Dim C As Double
        Dim I As Integer
        Dim L As Integer
        Dim Slope As Double
        Dim Intercept As Double
        Dim SurfaceDistances As ArrayList
        Dim DistanceInterval As Double
        Dim TempPoint As Point
        Dim CurrentPoint As Point
        Dim CurrVolume As Double
        Dim PreviousVolume As Double
        Dim PartVolume As Double

        CalculateWeight = 0

        ' get the calculation points --this will be the end points and all points in between that correspond to vertical lines on the failure surface
        If StartPoint.Equal(EndPoint) Then
            CalculateWeight = 0
            Exit Function
        End If

        ' Stations are both ends, every FSDistances value inside [StartPoint.X, EndPoint.X], and,
        ' when the boring check below passes, each whole number between them; e.g. ends 10.5 and
        ' 13.2 with FSDistances {11, 15} give 10.5, 11, 12, 13, 13.2 after sorting.
        SurfaceDistances = New ArrayList
        SurfaceDistances.Add(StartPoint.X)
        SurfaceDistances.Add(EndPoint.X)
        For I = 0 To FSDistances.Count - 1
            If FSDistances.Item(I) >= StartPoint.X And FSDistances.Item(I) <= EndPoint.X Then
                SurfaceDistances.Add(FSDistances.Item(I))
            End If
        Next I
        ' Whole-number stations are added only when there are at least two borings and one end of
        ' the chord lies within the span from the first to the last boring.
        If (NumberOfBorings > 1) And (StartPoint.X >= Borings(0) And StartPoint.X < Borings(NumberOfBorings - 1) Or EndPoint.X > Borings(0) And EndPoint.X <= Borings(NumberOfBorings - 1)) Then
            For I = System.Math.Ceiling(StartPoint.X) To System.Math.Floor(EndPoint.X)
                DistanceInterval = I
                If Not SurfaceDistances.Contains(DistanceInterval) Then
                    SurfaceDistances.Add(DistanceInterval)
                End If
            Next I
        End If
        ' Sorting puts stations in ascending x; an x listed twice gives a zero-width step and adds
        ' nothing to the sum.
        SurfaceDistances.Sort()

        ' get the equation of the line between the start point and end point
        Slope = (StartPoint.Y - EndPoint.Y) / (StartPoint.X - EndPoint.X)
        Intercept = StartPoint.Y - Slope * StartPoint.X
        TempPoint = New Point
        CurrentPoint = New Point
        CurrVolume = 0#
        PreviousVolume = 0#
        ' Trapezoid rule: each step adds the mean of the two neighbouring column weights times
        ' their x gap; weights 100 at x=10 and 140 at x=12 add (100+140)/2·2 = 240.
        For I = 0 To SurfaceDistances.Count - 1
            CurrentPoint.X = SurfaceDistances.Item(I)
            CurrentPoint.Y = Slope * CurrentPoint.X + Intercept

            PartVolume = CalculateWeightAtPoint(CurrentPoint)
            ' The first station only seeds PreviousVolume and TempPoint, since there is no earlier
            ' station to pair it with.
            If I > 0 Then
                Dim MeanY As Double = (PreviousVolume + PartVolume) / 2

                Dim dX As Double = CurrentPoint.X - TempPoint.X

                CurrVolume += MeanY * dX
            End If

            TempPoint.X = CurrentPoint.X
            TempPoint.Y = CurrentPoint.Y

            PreviousVolume = PartVolume
        Next I
        CalculateWeight = CurrVolume
    End Function

    ''' <summary>
    ''' Sums the weight of a trapezoidal slice between the verticals at Pt_1.X and Pt_2.X, stratum
    ''' by stratum from iStrata up to index 0, starting at the two given bottom elevations and
    ''' climbing to each next profile.
    ''' </summary>
    Private Function CalculateWeightAtPoints(ByRef iStrata As Integer, ByRef Pt_1 As Point, ByVal Pt_2 As Point) As Double
        Dim I As Integer
        Dim iBottomStrata As Integer
        Dim Pt_3 As Point
        Dim Poly_1 As Polyline
        Dim Pt_4 As Point
        Dim Poly_2 As Polyline
        Dim Profile_Area As Double
        Dim Part_Volume As Double
        Dim Elevation1 As Double
        Dim Elevation2 As Double
        Dim Intersect As Boolean
        Dim PartWeight As Double
        Dim Part_Area As Double
        Dim iPt As Integer
        Dim VolumeFactor As Double
        Dim Cross_Sectional_Area As Double
        Dim Pt_Coll As Polyline
        Dim UnitWt_T As Double
        Dim Weight As Double

        CalculateWeightAtPoints = 0
        Weight = 0#

        ' find the upper bounds of the profiles above this point.
        Pt_3 = Pt_1.Clone
        ' The upward rays reach 10000 above each corner; a profile higher than that is not found
        ' and contributes no thickness.
        Pt_3.Y = Pt_3.Y + 10000
        Poly_1 = New Polyline(Pt_1, Pt_3)
        Pt_4 = Pt_2.Clone
        Pt_4.Y = Pt_4.Y + 10000
        Poly_2 = New Polyline(Pt_2, Pt_4)

        ' now find the weight above this point for each stratum above the point being analyzed.
        iBottomStrata = iStrata

        Elevation1 = Pt_1.Y
        Elevation2 = Pt_2.Y
        For I = iBottomStrata To 0 Step -1
            '  calculating the weight at a point for a stratum we need to first find the thickness of the stratum above the point.
            Profile_Area = 0#
            Part_Area = 0#
            Profile_Area = 0#
            ' The slab's bottom corners lie where the stratum below ended, at the elevations
            ' reached so far.
            Dim Bottom_1 As New Point(Pt_1.X, Elevation1)
            Dim Bottom_2 As New Point(Pt_2.X, Elevation2)
            Dim Intersect_Pt = New Point

            ' If a ray misses Profiles(I), that side's thickness stays zero and its elevation is
            ' unchanged for the next stratum.
            Intersect = Calc.GetIntersectionPoint(Poly_1, Profiles(I), Intersect_Pt)
            If Intersect Then
                Profile_Area = Intersect_Pt.Y - Elevation1
                Elevation1 = Intersect_Pt.Y
            End If

            Part_Area = 0#
            Dim Intersect_Pt2 = New Point
            Intersect = Calc.GetIntersectionPoint(Poly_2, Profiles(I), Intersect_Pt2)
            If Intersect Then
                Part_Area = Intersect_Pt2.Y - Elevation2
                Elevation2 = Intersect_Pt2.Y
            End If

            ' Trapezoid area of the slice: mean of the two side thicknesses times the horizontal
            ' width, e.g. thicknesses 2 and 4 over width 3 give 9.
            Cross_Sectional_Area = (Profile_Area + Part_Area) / 2 * Abs(Pt_2.X - Pt_1.X)
            Part_Volume = Cross_Sectional_Area * 6
            VolumeFactor = 0#
            PartWeight = 0#
            Pt_Coll = New Polyline
            ' The outline runs counterclockwise: bottom left, bottom right, top right, top left.
            Pt_Coll.Add(Bottom_1)
            Pt_Coll.Add(Bottom_2)
            If Part_Area > 0 Then
                Pt_Coll.Add(Intersect_Pt2)
            End If
            If Profile_Area > 0 Then
                Pt_Coll.Add(Intersect_Pt)
            End If
            ' Repeating the first corner closes the outline so the last edge enters the sum.
            Pt_Coll.Add(Bottom_1)

            ' This shoelace sum divided by six times the area gives the polygon's centroid x; for
            ' corners (0,0),(4,0),(4,2),(0,2) the sum is 96, Part_Volume is 48, and the result is
            ' 2, the slab's centre.
            For iPt = 0 To Pt_Coll.Count - 2
                VolumeFactor += (Pt_Coll(iPt).X + Pt_Coll(iPt + 1).X) * (Pt_Coll(iPt).X * Pt_Coll(iPt + 1).Y - Pt_Coll(iPt + 1).X * Pt_Coll(iPt).Y)
            Next
            VolumeFactor /= Part_Volume
            UnitWt_T = Strata(I).GetUnitWtAtCenter(VolumeFactor)

            ' Weight accumulates area times unit weight, so the result is per unit length of the
            ' section.
            Weight += Cross_Sectional_Area * UnitWt_T
        Next
        CalculateWeightAtPoints = Weight
    End Function

    ''' <summary>
    ''' Finds the weight of all strata above Pt: a downward ray locates the first profile index
    ''' crossed below the point, then an upward ray climbs profile by profile, adding thickness
    ''' times unit weight.
    ''' </summary>
    Public Function CalculateWeightAtPoint(ByRef Pt As Point) As Double
        Dim I As Integer
        Dim I_2 As Integer
        Dim iStrata As Integer
        Dim Pt_3 As Point
        Dim Pt_4 As Point
        Dim Poly_1 As Polyline
        Dim Poly_2 As Polyline
        Dim Elevation As Double
        Dim Profile_Area As Double
        Dim Part_Volume As Double
        Dim Pt_5 As Point
        Dim Pt_6 As Point
        Dim Intersect As Boolean
        Dim PartWeight As Double
        Dim Part_Area As Double
        Dim Temp_Weight As Double
        Dim iPt As Integer
        Dim VolumeFactor As Double
        Dim Cross_Sectional_Area As Double
        Dim Pt_Coll As Polyline
        Dim UnitWt_T As Double
        Dim Weight As Double

        CalculateWeightAtPoint = 0
        Weight = 0#

        ' find the upper bounds of the profiles above this point.
        Pt_4 = Pt.Clone
        Pt_4.Y = Pt_4.Y + 10000
        Pt_3 = Pt.Clone
        Pt_3.Y = Pt_3.Y - 10000
        Poly_2 = New Polyline(Pt, Pt_4)
        Poly_1 = New Polyline(Pt, Pt_3)

        Intersect = False
        ' The scan runs from index 0 upward and stops at the first profile the downward ray
        ' crosses, leaving iStrata at that index.
        For iStrata = 0 To Profiles.Count - 1
            Pt_6 = New Point
            Intersect = Calc.GetIntersectionPoint(Poly_1, Profiles(iStrata), Pt_6)
            If Intersect Then
                Exit For
            End If
        Next iStrata
        ' Zero weight results when no profile lies below the point or when the first one crossed
        ' is index 0.
        If Not Intersect Or iStrata = 0 Then
            Exit Function
        End If
        ' now find the weight above this point for each stratum above the point being analyzed.
        iStrata -= 1
        I = iStrata

        Elevation = Pt.Y
        ' Example: with profile 2 found below a point at elevation 5, profile 1 at 8 and profile 0
        ' at 12, the loop adds 3 times the unit weight of stratum 1, then 4 times that of stratum
        ' 0.
        While I >= 0
            ' calculating the weight at a point for a stratum we need to first find the thickness of the stratum above the point.
            For I_2 = I To 0 Step -1
                Part_Area = 0#
                Pt_5 = New Point
                Intersect = Calc.GetIntersectionPoint(Poly_2, Profiles(I_2), Pt_5)

                If Intersect Then
                    ' A profile crossing exactly at the current elevation adds no thickness, so
                    ' the loop moves one stratum up and rescans.
                    If Pt_5.Y = Elevation Then
                        I -= 1
                        GoTo SkipNextStratum
                    End If
                    Part_Area = Pt_5.Y - Elevation
                    Elevation = Pt_5.Y

                    ' The unit weight comes from Strata(I), the index the scan started from, even
                    ' when the profile hit has a lower index I_2.
                    Temp_Weight = Strata(I).GetUnitWtAtCenter(Pt.X)

                    Weight += Part_Area * Temp_Weight
                    ' Continuing from I_2 - 1 starts the next scan with the profile above the one
                    ' just reached.
                    I = I_2 - 1
                    GoTo SkipNextStratum
                End If
            Next I_2
            I -= 1
SkipNextStratum:
        End While
        CalculateWeightAtPoint = Weight
    End Function

    'Return the weight at a point in the profile.

    Public Function CalculateWeightAtPoint_NEW(ByRef iStrata As Integer, ByRef Pt As Point) As Double

        ' Works like the upward climb of CalculateWeightAtPoint, but the caller supplies the
        ' starting stratum index instead of finding it with a downward ray, and the climb begins
        ' at that index itself.
        Dim iFirstStrata As Integer, iStrInt As Integer, iCurStr As Integer
        Dim Pt_3 As Point
        Dim Poly_2 As Polyline
        Dim Elevation As Double
        Dim Profile_Area As Double, Part_Volume As Double
        Dim Pt_5 As Point
        Dim Intersect As Boolean
        Dim PartWeight As Double
        Dim Part_Area As Double
        Dim Temp_Weight As Double
        Dim Weight As Double

        CalculateWeightAtPoint_NEW = 0
        Weight = 0.0

        ' find the upper bounds of the profiles above this point.
        Pt_3 = Pt.Clone
        Pt_3.Y = Pt_3.Y + 10000
        Poly_2 = New Polyline(Pt, Pt_3)

        ' now find the weight above this point for each stratum above the point being analyzed.
        iFirstStrata = iStrata
        iStrInt = iFirstStrata
        Elevation = Pt.Y

        While iStrInt >= 0

            For iCurStr = iStrInt To 0 Step -1

                ' calculating the weight at a point for a stratum we need to first find the thickness of the stratum above the point.
                Part_Area = 0.0 : Pt_5 = New Point

                Intersect = Calc.GetIntersectionPoint(Poly_2, Profiles(iCurStr), Pt_5)
                If Intersect Then
                    If Pt_5.Y = Elevation Then
                        iStrInt -= 1
                        GoTo SkipNextStratum
                    End If
                    Part_Area = Pt_5.Y - Elevation
                    Elevation = Pt_5.Y

                    ' The unit weight is taken from Strata(iStrInt), the index at the start of the
                    ' scan, at Pt.X.
                    Temp_Weight = Strata(iStrInt).GetUnitWtAtCenter(Pt.X)

                    Weight += Part_Area * Temp_Weight
                    iStrInt = iCurStr - 1
                    GoTo SkipNextStratum

                End If
            Next

            iStrInt -= 1
SkipNextStratum:
        End While

        Return Weight

    End Function

    ''' <summary>
    ''' Returns water pressure at Pt as the height of the piezometric line above it times
    ''' Unit_Wt_H2O; with the line at 12, the point at 5 and a unit weight of 62.4 the result is
    ''' 436.8, and it is zero when the upward ray misses the line.
    ''' </summary>
    Public Function CalculateUpliftAtPoint(ByVal Pt As Point, ByVal PiezometricProfile As Profile) As Double
        Dim Intersect As Boolean
        Dim PiezoPt As Point
        Dim Temp_Pt As Point
        Dim Temp_Poly_1 As Polyline

        CalculateUpliftAtPoint = 0
        Temp_Pt = Pt.Clone
        Temp_Pt.Y = Temp_Pt.Y + 10000
        Temp_Poly_1 = New Polyline(Pt, Temp_Pt)
        PiezoPt = New Point
        Intersect = Calc.GetIntersectionPoint(Temp_Poly_1, PiezometricProfile, PiezoPt)
        If Intersect Then
            CalculateUpliftAtPoint = (PiezoPt.Y - Pt.Y) * Unit_Wt_H2O
        End If
    End Function

    ''' <summary>
    ''' Rebuilds Distances as the sorted set of every x used by a profile point, a piezometric point
    ''' or a boring; clearing first keeps repeated calls from accumulating values.
    ''' </summary>
    Private Sub CreateDistanceArray()

        Dim iStr As Integer, iPt As Integer, iLn As Integer
        Dim Pt As SurfacePoint
        Dim iPz As Integer, iPzPt As Integer, iBr As Integer
        Dim PzPt As SurfacePoint

        Distances.Clear()

        For iLn = 0 To Profiles.Count - 1
            For iPt = 0 To Profiles(iLn).Count - 1
                Pt = DirectCast(Profiles(iLn)(iPt), SurfacePoint)
                If Not Distances.Contains(Pt.X) Then
                    Distances.Add(Pt.X)
                End If
            Next
        Next

        For iPz = 0 To PiezometricProfiles.Count - 1
            For iPzPt = 0 To PiezometricProfiles(iPz).Count - 1
                PzPt = DirectCast(PiezometricProfiles(iPz)(iPzPt), SurfacePoint)
                If Not Distances.Contains(PzPt.X) Then
                    Distances.Add(PzPt.X)
                End If
            Next
        Next

        For iBr = 0 To Borings.Count - 1
            If Not Distances.Contains(Borings(iBr)) Then
                Distances.Add(Borings(iBr))
            End If
        Next

        Distances.Sort()

    End Sub

    ''' <summary>
    ''' Measures from Pt to the highest profile reached: each crossed profile moves the ray's base
    ''' up, so the summed heights equal the last crossing's elevation minus Pt.Y.
    ''' </summary>
    Public Function CalculateHeightAtPoint(ByRef Pt As Point) As Double
        Dim I As Integer
        Dim Poly_1 As Polyline
        Dim Pt_1 As Point
        Dim Pt_n As Point, Pt_n1 As Point
        Dim Pt_Int As Point
        Dim heights As Double
        Dim height As Double
        Dim NumLayers As Integer
        Dim Intersect As Boolean

        heights = 0

        Poly_1 = New Polyline
        Pt_n = Pt.Clone
        Pt_n1 = Pt.Clone
        Pt_n1.Y = Pt_n1.Y + 10000#
        NumLayers = 1

        ' The scan starts at Profiles.Count - 2, so the profile at the last index is never
        ' measured.
        For I = Profiles.Count - 2 To 0 Step -1
            Intersect = False
            height = 0#
            Pt_Int = New Point
            Poly_1.Clear()
            Poly_1.Add(Pt_n)
            Poly_1.Add(Pt_n1)
            Intersect = Calc.GetIntersectionPoint(Poly_1, Profiles(I), Pt_Int)
            If Intersect Then
                height = Pt_Int.Y - Pt_n.Y
                heights += height
                Pt_n = Pt_Int.Clone
                NumLayers += 1
            End If
        Next
        CalculateHeightAtPoint = heights
    End Function

    ''' <summary>
    ''' Height from Pt straight up to the given profile, or zero when the upward ray does not cross
    ''' it.
    ''' </summary>
    Public Function CalculateHeightAtPoint(ByRef Pt As Point, ByVal Profile As Polyline) As Double
        Dim I As Integer
        Dim Poly_1 As Polyline
        Dim Pt_1 As Point
        Dim Pt_n As Point, Pt_n1 As Point
        Dim Pt_Int As Point

        Dim Intersect As Boolean
        Dim heights As Double
        Dim iPt As Integer
        Dim AbFS As Double

        heights = 0

        Pt_n = Pt.Clone
        Pt_n1 = Pt.Clone
        Pt_n1.Y = Pt_n1.Y + 10000#

        Poly_1 = New Polyline(Pt_n, Pt_n1)

        Pt_Int = New Point

        Intersect = Calc.GetIntersectionPoint(Poly_1, Profile, Pt_Int)
        If Intersect Then
            heights = Pt_Int.Y - Pt_n.Y
        End If

        CalculateHeightAtPoint = heights

    End Function

    ''' <summary>
    ''' Clears ReportBuffer and writes the run header, then appends one section per analyzed failure
    ''' surface; nothing reaches disk until WriteReport is called.
    ''' </summary>
    Public Sub GenerateReport()
        ReportBuffer.Clear()
        ReportBuffer.Add("")
        ReportBuffer.Add("                    **** STABILITY WITH UPLIFT VERSION 1.1 ****")
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("          " & TitleLine1)
        ReportBuffer.Add("          " & TitleLine2)
        ' The {0,3:D} format right-aligns the integer in three columns, and the profile count is
        ' NumberOfStrata + 1.
        TempString = String.Format("                    {0,3:D} PROFILES", NumberOfStrata + 1)
        ReportBuffer.Add(TempString)
        TempString = String.Format("                    {0,3:D} VERTICALS", NumberOfBorings)
        ReportBuffer.Add(TempString)
        ' Only an UpliftControl value of 2 reports piezometric lines; any other value prints NO
        ' UPLIFT.
        If UpliftControl = 2 Then
            TempString = String.Format("          UPLIFT WITH {0,1:D} PIEZOMETRIC GRADE LINES", NumberOfUpliftSurfaces)
        Else
            TempString = "          NO UPLIFT"
        End If
        ReportBuffer.Add(TempString)

        Dim I As Integer
        For I = 0 To FailureSurfaces.Count - 1
            ' Surfaces not yet analyzed are skipped because their result arrays are read by
            ' GenerateFailureSurfaceReport.
            If FailureSurfaces.Item(I).Analyzed Then
                GenerateFailureSurfaceReport(I)
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Appends the report section for failure surface iFS: a location header, the station table,
    ''' the critical passive wedge line, the active wedge table against the critical passive wedge,
    ''' and the passive wedge table against the critical active wedge.
    ''' </summary>
    Public Sub GenerateFailureSurfaceReport(ByRef iFS As Integer)

        Dim FS As FailureSurface
        Dim I As Integer
        Dim D_active As Double

        FS = FailureSurfaces(iFS)

        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        D_active = FS.ActiveWedgeStartDistance
        ' A locked active wedge is shown by adding 90000 to its printed location, so 125.0 prints
        ' as 90125.0.
        If FS.ActiveWedgeLocked Then
            D_active = D_active + 90000
        End If
        TempString = String.Format("  * * STRATUM{0,3:D}", FS.StratumToCheck)
        TempString += String.Format(" ACT. WEDGE LOC.{0,8:F1}", D_active)
        TempString += String.Format(" EL. {0,6:F1}", FS.AssumedFailureSurfaceElevation)
        TempString += String.Format(" PASS.WEDGE LOC. {0,7:F1}", FS.AssumedCriticalPassiveWedgeDistance)
        TempString += String.Format(" EL.{0,6:F1}", FS.AssumedFailureSurfaceElevation2)
        ReportBuffer.Add(TempString)


        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("          ASSUMED FAILURE SURFACE DATA")
        ReportBuffer.Add("")
        ReportBuffer.Add("    DIST.   ELEV.       WT.   UPLIFT    STR 1    STR 2  STR USED")
        ReportBuffer.Add("")
        ' Distances, Elevations, Weights, UpliftValues and EffectiveStrengths are read at the same
        ' index and must be at least as long as Distances.
        For I = 0 To FS.Distances.Count - 1
            ' A crossover station prints a single line giving the strength at which the two strata
            ' strengths are equal, instead of a table row.
            If FS.EffectiveStrengths(I).CrossOver Then
                TempString = String.Format("SHEAR STRENGTHS ARE EQUAL {0,7:F1}", FS.EffectiveStrengths(I).EffectiveStrength)
                TempString += String.Format(" AT DIST. {0,6:F1}", FS.Distances(I))
                ReportBuffer.Add(TempString)
            Else
                TempString = String.Format("{0,8:F1}", FS.Distances(I))
                TempString += String.Format(" {0,7:F1}", FS.Elevations(I))
                ' F0 rounds to a whole number and the literal period that follows prints a
                ' trailing decimal point, e.g. 1234.6 becomes "    1235.".
                TempString += String.Format("{0,8:F0}.", FS.Weights(I))
                TempString += String.Format("{0,8:F0}.", FS.UpliftValues(I))
                TempString += String.Format("{0,8:F0}.", FS.EffectiveStrengths(I).CurrentStrataStrength)
                TempString += String.Format("{0,8:F0}.", FS.EffectiveStrengths(I).NextStrataStrength)
                TempString += String.Format("{0,8:F0}.", FS.EffectiveStrengths(I).EffectiveStrength)
                ReportBuffer.Add(TempString)
            End If
        Next I
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        TempString = String.Format("   ASSUMED CRIT. PASSIVE LOC. {0,6:F1}", FS.AssumedCriticalPassiveWedgeDistance)
        TempString += String.Format("  EL.{0,6:F1}", FS.AssumedFailureSurfaceElevation2)
        TempString += String.Format("  DP{0,8:F0}.", FS.PassiveWedgeForces(FS.CriticalPassiveWedge))
        TempString += String.Format("  RP{0,8:F0}.", FS.PassiveWedgeResistances(FS.CriticalPassiveWedge))
        ReportBuffer.Add(TempString)
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("               ACTIVE WEDGE DATA")
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("    DIST.    ELEV.       DA        RA        DB         RB        FS")
        ReportBuffer.Add("")
        ' Each active wedge row pairs that wedge's forces with the central block and factor of
        ' safety computed against the critical passive wedge.
        For I = 0 To FS.ActiveWedgeForces.Count - 1
            TempString = String.Format("{0,8:F1}", FS.ActiveWedgeSurfaces(I)(0).X)
            TempString += String.Format(" {0,8:F1}", FS.AssumedFailureSurfaceElevation)
            TempString += String.Format(" {0,8:F0}.", FS.ActiveWedgeForces(I))
            TempString += String.Format(" {0,8:F0}.", FS.ActiveWedgeResistances(I))
            TempString += String.Format(" {0,8:F0}.", FS.CentralBlockForces(I, FS.CriticalPassiveWedge))
            TempString += String.Format(" {0,8:F0}.", FS.CentralBlockResistances(I, FS.CriticalPassiveWedge))
            TempString += String.Format("  {0,8:F2}", FS.FactorsOfSafety(I, FS.CriticalPassiveWedge))
            ReportBuffer.Add(TempString)
        Next I
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        TempString = String.Format("     CRIT. ACTIVE LOC {0,8:F1}", FS.ActiveWedgeSurfaces(FS.CriticalActiveWedge)(0).X)
        TempString += String.Format("  EL{0,6:F1}", FS.AssumedFailureSurfaceElevation)
        TempString += String.Format("  DA {0,7:F0}.", FS.CriticalActiveWedgeForce)
        TempString += String.Format("  RA {0,7:F0}.", FS.CriticalActiveWedgeResistance)
        ReportBuffer.Add(TempString)
        ReportBuffer.Add("")
        ReportBuffer.Add("")
        ReportBuffer.Add("    DIS.     EL.       DP        RP        DB        RB        FS")
        ReportBuffer.Add("")
        ' The passive table starts at index 1, so passive wedge 0 is never listed; each row uses
        ' the critical active wedge as the other index.
        For I = 1 To FS.PassiveWedgeSurfaces.Count - 1
            TempString = String.Format("{0,8:F1}", FS.PassiveWedgeSurfaces(I)(0).X)
            TempString += String.Format(" {0,8:F1}", FS.AssumedFailureSurfaceElevation)
            TempString += String.Format(" {0,8:F0}.", FS.PassiveWedgeForces(I))
            TempString += String.Format(" {0,8:F0}.", FS.PassiveWedgeResistances(I))
            TempString += String.Format(" {0,8:F0}.", FS.CentralBlockForces(FS.CriticalActiveWedge, I))
            TempString += String.Format(" {0,8:F0}.", FS.CentralBlockResistances(FS.CriticalActiveWedge, I))
            TempString += String.Format(" {0,9:F2}", FS.FactorsOfSafety(FS.CriticalActiveWedge, I))
            ReportBuffer.Add(TempString)
        Next
    End Sub

    ''' <summary>
    ''' Writes every ReportBuffer line to ReportFileName in order, so GenerateReport must have
    ''' filled the buffer first.
    ''' </summary>
    Public Sub WriteReport()

        Dim writer As StreamWriter
        Dim I As Integer

        ' Passing False overwrites any existing report file instead of appending to it.
        writer = New StreamWriter(ReportFileName, False)
        For I = 0 To ReportBuffer.Count - 1
            writer.WriteLine(ReportBuffer(I))
        Next
        writer.Close()
    End Sub

End Class
