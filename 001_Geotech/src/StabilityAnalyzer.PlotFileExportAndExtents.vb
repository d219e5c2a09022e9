' Writes the analyzer's ground profiles, the critical wedges of each analyzed failure surface,
' cross-over points and per-stratum soil properties into a fixed-width text plot file (name plus
' ".P01"), then a two-line companion file (name plus ".P03"). The export first calls the public
' GetExtent, which rescans every profile point and passive wedge location into the shared
' MinX/MaxX/MinY/MaxY fields. Those extents are snapped to a 20-unit grid and used in the header
' and the companion file. Every X coordinate written to the plot file is shifted by +200 so the
' whole drawing uses one offset. The remaining accessors read profile points and extents, and each
' extent getter repeats the full scan.
Imports System.IO
Imports System.Math
Imports System.Windows.Forms
Imports System.Collections.Concurrent

Partial Public Class StabilityAnalyzer

    'The following subroutine is used to generate a file format that can be read by MultiStabilty.

    Public Function ExportToMultiStabilityPlotFile(ByVal FileName As String, ByRef SSFR As SSFileReader, ByVal TitleBlockLine1 As String, ByVal TitleBlockLine2 As String) As Boolean
        ' Both writers open with append False, so existing files of the same name are overwritten;
        ' the function only ever returns True, and any I/O failure surfaces as an exception
        ' instead.
        Dim DatFileName As String = FileName & ".P01"
        Dim DatSW As New StreamWriter(DatFileName, False)
        Dim ConverterStreamWriter As StreamWriter
        Dim ConverterFileName As String
        Dim ArrayList1 As New ArrayList
        Dim VectorArray() As Double
        Dim i As Integer
        Dim OK As Boolean
        Dim MinY As Double
        Dim MinX As Double
        Dim MaxY As Double
        Dim MaxX As Double
        GetExtent(MinX, MaxX, MinY, MaxY)
        ' CInt rounds to the nearest integer (ties to even), so each bound is padded by 10 to 30
        ' units and snapped to a multiple of 20: MinX 37 gives (17/20)=0.85, then 1, then 20, and
        ' MaxX 37 gives 2.85, then 3, then 60.
        MinX = CInt((MinX - 20) / 20) * 20
        MaxX = CInt((MaxX + 20) / 20) * 20
        MinY = CInt((MinY - 20) / 20) * 20
        MaxY = CInt((MaxY + 20) / 20) * 20

        ' Get the center of the station
        Dim CenterOfStation As Double = Profiles(0).MaxYX
        Dim iStratum As Integer
        ' Stops at the first stratum whose first-boring unit weight is below 85; if none
        ' qualifies, iStratum ends at NumberOfStrata, so Profiles then needs at least
        ' NumberOfStrata + 1 entries.
        For iStratum = 0 To NumberOfStrata - 1
            If Strata(iStratum).SoilProps(0).UnitWtAtCenter < 85 Then Exit For
        Next

        Dim LevelOfStraightSurfaceAtCenterOfStation As Double = Profiles(iStratum)(0).Y
        ' The header record has fixed column widths (9, 5 and 4 characters), so any value wider
        ' than its field shifts every later column.
        DatSW.Write("{0,9:F2}", MaxX + 200)
        DatSW.Write("{0,9:F2}", CenterOfStation + 200)
        DatSW.Write("{0,9:F2}", MaxY)
        DatSW.Write("{0,9:F2}", MinY)
        DatSW.Write("{0,9:F2}", SSFR.ESCALA)
        DatSW.Write("{0,9:F2}", SSFR.SCLFAC)
        DatSW.Write("{0,5:D}", CInt(LevelOfStraightSurfaceAtCenterOfStation))
        DatSW.Write("{0,4:D}", SSFR.JSIDE)
        DatSW.Write("{0,4:D}", SSFR.N1111)
        DatSW.Write("{0,4:D}", SSFR.N2222)
        DatSW.WriteLine()
        DatSW.WriteLine(" ")
        DatSW.WriteLine("      * RANGE SCAN STABILITY ANALYSIS *")
        DatSW.WriteLine(" ")
        DatSW.WriteLine(TitleBlockLine1)
        DatSW.WriteLine(TitleBlockLine2)
        DatSW.WriteLine(" U.S. ARMY ENGINEER DISTRICT    NEW ORLEANS")
        DatSW.WriteLine(String.Format("     CORPS OF ENGINEERS          {0}", "950127"))
        ' Stratum count and all boring locations (shifted +200) share one line.
        DatSW.Write("{0,10:D}", NumberOfStrata)

        For i = 0 To NumberOfBorings - 1
            DatSW.Write("{0,10:F2}", Borings(i) + 200)
        Next
        DatSW.WriteLine()

        ' Each profile is written as its point count followed by one X/Y line per point.
        For Each Profile In Profiles
            DatSW.WriteLine("{0,10:D}", Profile.Count)

            For j = 0 To Profile.Count - 1
                DatSW.WriteLine("{0,10:F2}{1,10:F2}", Profile(j).X + 200, Profile(j).Y)
            Next
        Next

        Dim Surface As FailureSurface
        Dim DrawingIndex As Integer
        Dim iFailureSurface As Integer
        Dim Stratum As Integer
        Dim Polyline As Polyline
        For iFailureSurface = 0 To FailureSurfaces.Count - 1
            Surface = CType(Me.FailureSurfaces(iFailureSurface), FailureSurface)
            ' Surfaces not yet analyzed are skipped entirely; the label sits just before Next.
            If Surface.Analyzed = False Then GoTo NextIteration
            Stratum = Surface.StratumToCheck

            ' The active wedge is written from its last point to its first, and Stratum counts
            ' down once per point. The padding loop then repeats point 0 until the block reaches
            ' StratumToCheck + 1 lines: StratumToCheck 3 with 2 points gives 2 points plus 2
            ' copies. A longer polyline drives Stratum negative, and no padding is added.
            DatSW.WriteLine("{0,5:D}    1.00", Stratum)
            Polyline = CType(Surface.ActiveWedgeSurfaces.Item(Surface.CriticalActiveWedge), Polyline)
            For DrawingIndex = Polyline.Count - 1 To 0 Step -1
                DatSW.WriteLine("{0,10:F2}{1,10:F2}", Polyline(DrawingIndex).X + 200, Polyline(DrawingIndex).Y)
                Stratum = Stratum - 1
            Next
            For DrawingIndex = Stratum To 0 Step -1
                DatSW.WriteLine("{0,10:F2}{1,10:F2}", Polyline(0).X + 200, Polyline(0).Y)
            Next

            'write the passive wedge of the range scan failure surface
            Stratum = Surface.StratumToCheck
            DatSW.WriteLine("{0,5:D}    50.00", Stratum)
            Polyline = CType(Surface.PassiveWedgeSurfaces.Item(Surface.CriticalPassiveWedge), Polyline)
            For DrawingIndex = Polyline.Count - 1 To 0 Step -1
                DatSW.WriteLine("{0,10:F2}{1,10:F2}", Polyline(DrawingIndex).X + 200, Polyline(DrawingIndex).Y)
                Stratum = Stratum - 1
            Next
            For DrawingIndex = Stratum To 0 Step -1
                DatSW.WriteLine("{0,10:F2}{1,10:F2}", Polyline(0).X + 200, Polyline(0).Y)
            Next

            ' Summary line built only from element 0 of each result array: stratum, elevation, the
            ' three resistances, both wedge forces, their sum of resistances, the active minus
            ' passive force, and the factor of safety.
            DatSW.WriteLine("{0,3:D}{1,8:F0}{2,8:F0}{3,8:F0}{4,8:F0}{5,8:F0}{6,8:F0}{7,8:F0}{8,8:F0}{9,5:F3}", Surface.StratumToCheck, Surface.AssumedFailureSurfaceElevation, Surface.ActiveWedgeResistances(0), Surface.CentralBlockResistances(0, 0), Surface.PassiveWedgeResistances(0), Surface.ActiveWedgeForces(0), Surface.PassiveWedgeForces(0), Surface.ActiveWedgeResistances(0) + Surface.CentralBlockResistances(0, 0) + Surface.PassiveWedgeResistances(0), Surface.ActiveWedgeForces(0) - Surface.PassiveWedgeForces(0), Surface.FactorsOfSafety(0, 0))

NextIteration:
        Next

        ' This fixed line is written once after all surface blocks, however many were exported.
        DatSW.WriteLine("   50   50.00")

        'Plot the cross-over points for each sliding surface
        Dim NumberOfCrossOverPoints As Integer
        Dim VectorSize As Integer
        Dim iVector As Integer
        Dim ActiveWedgeIndex As Integer
        Dim PassiveWedgeIndex As Integer
        Dim xLeftPointOfCurrentSurface As Double
        Dim xRightMostPointOfCurrentSurface As Double
        Dim Distance As Double
        Dim Elevation As Double
        ArrayList1.Clear()
        ' Collects cross-over points as flat X/elevation pairs. Index 0 of Distances is skipped,
        ' and only distances at or right of the active wedge's first X with CrossOver set are
        ' kept.
        For iFailureSurface = 0 To GetNumberOfFailureSurfaces() - 1
            Surface = CType(FailureSurfaces.Item(iFailureSurface), FailureSurface)
            If Surface.Analyzed = False Then GoTo NextEvaluatedFailureSurface
            ActiveWedgeIndex = Surface.CriticalActiveWedge
            PassiveWedgeIndex = Surface.CriticalPassiveWedge
            xLeftPointOfCurrentSurface = CDbl(Surface.ActiveWedgeSurfaces(ActiveWedgeIndex)(0).X)
            xRightMostPointOfCurrentSurface = CDbl(Surface.PassiveWedgeSurfaces(PassiveWedgeIndex)(0).X)
            For iDistance = 1 To Surface.Distances.Count - 1
                Distance = CDbl(Surface.Distances(iDistance))
                If Distance >= xLeftPointOfCurrentSurface Then
                    If Surface.EffectiveStrengths(iDistance).CrossOver Then
                        Elevation = CDbl(Surface.Elevations(iDistance))
                        ArrayList1.Add(Distance + 200)
                        ArrayList1.Add(Elevation)
                    End If
                End If
            Next
NextEvaluatedFailureSurface:
        Next

        ' This counts list entries, which is twice the number of points.
        NumberOfCrossOverPoints = ArrayList1.Count
        ' Sizes the vector as whole blocks of 14 values with at least 7 spare. For example, 20
        ' values give CInt(1.43)=1, plus 1, times 14, which is 28 slots.
        VectorSize = CInt(NumberOfCrossOverPoints / 14) + 1
        VectorSize = VectorSize * 14
        ' ReDim with VectorSize creates VectorSize + 1 elements; the final one is never written
        ' out.
        ReDim VectorArray(VectorSize)

        'Fill the unused elements of the vector with data that will appear as blank 
        'crossover points on the output of this program
        For iVector = 0 To VectorSize - 2 Step 2
            VectorArray(iVector) = 0
            VectorArray(iVector + 1) = 90000000
        Next

        'Put the X and Y coordinates of the cross-over points 
        'into the iVector vector
        For iVector = 0 To NumberOfCrossOverPoints - 1

            ' Real pairs overwrite the leading filler slots, so the trailing slots keep the blank
            ' pattern.
            VectorArray(iVector) = CDbl(ArrayList1.Item(iVector))
        Next

        Dim m As Integer = 0
        ' Seven values of width 11 per line; because VectorSize is a multiple of 14, the last line
        ' always ends with a line break.
        For iVector = 0 To VectorSize - 1
            m = m + 1
            DatSW.Write("{0,11:F2}", VectorArray(iVector))
            If m >= 7 Then
                DatSW.WriteLine()
                m = 0
            End If
        Next

        ' One row per stratum holds the 1-based stratum number, a three-character soil note,
        ' per-boring unit weights, cohesions at centre and bottom, and the friction angle.
        For Stratum = 0 To NumberOfStrata - 1
            DatSW.Write("{0,8:F2}", Stratum + 1)
            Dim SoilNote As String = Strata(Stratum).SoilNote.Trim
            SoilNote = SoilNote.Trim("'"c)
            ' Padding with three spaces keeps Substring(0, 3) from throwing on short notes: an
            ' empty note becomes three blanks, and "AB" becomes "AB ".
            SoilNote += "   "
            DatSW.Write("{0}", SoilNote.Substring(0, 3))
            For iBoring = 0 To NumberOfBorings - 1
                DatSW.Write("{0,8:F2}", Strata(Stratum).SoilProps(iBoring).UnitWtAtCenter)
            Next
            For iBoring = 0 To NumberOfBorings - 1
                DatSW.Write("{0,8:F2}", Strata(Stratum).SoilProps(iBoring).CohesionAtCenter)
            Next
            For iBoring = 0 To NumberOfBorings - 1
                DatSW.Write("{0,8:F2}", Strata(Stratum).SoilProps(iBoring).CohesionAtBottom)
            Next
            DatSW.Write("{0,8:F2}", Strata(Stratum).SoilFrictionAngle)
            DatSW.WriteLine()
        Next
        DatSW.Close()

        ConverterFileName = FileName & ".P03"
        ConverterStreamWriter = New StreamWriter(ConverterFileName, False)
        'First card
        Dim JETA As Integer = 0
        Dim ISWPRT As Integer = 0
        Dim ITRY As Integer = 0
        Dim ENDP As Double = 0
        Dim [STEP] As Double
        [STEP] = 20
        ' MinX is already a multiple of 20, so ENDP is exactly MinX - 20: MinX -40 gives -60/20 =
        ' -3, so -60.
        ENDP = [STEP] * CInt((MinX - [STEP]) / [STEP])
        ConverterStreamWriter.WriteLine("{0,5:D}{1,5:D}{2,5:D}{3,10:F2}", JETA, ISWPRT, ITRY, ENDP)
        'Second card
        Dim NEW3 As Integer = 0
        Dim NEW4 As Integer = 0
        Dim NEW1 As Double = 0
        Dim NEW2 As Double = 0
        ConverterStreamWriter.WriteLine("{0,5:D}{1,5:D}{2,5:F0}{3,5:F0}", NEW3, NEW4, NEW1, NEW2)
        ConverterStreamWriter.Close()
        OK = True
        Return OK

    End Function

    Public Function GetNumberOfProfilePoints(iProfile As Integer) As Integer
        GetNumberOfProfilePoints = Profiles(iProfile).Count
    End Function

    ''' <summary>
    ''' Returns the first point that matches exactly on both coordinates, or -999 if none does; no
    ''' tolerance is applied, so computed coordinates may not match.
    ''' </summary>
    Public Function GetProfilePointIndex(iProfile As Integer, x As Double, y As Double) As Integer
        Dim iPt As Integer
        Dim aPt As SurfacePoint
        For iPt = 0 To Profiles(iProfile).Count - 1
            aPt = GetProfilePt(iProfile, iPt)
            If aPt.X = x And aPt.Y = y Then
                GetProfilePointIndex = iPt
                Exit Function
            End If
        Next
        GetProfilePointIndex = -999
    End Function

    Public Function GetNumberOfProfiles() As Integer
        GetNumberOfProfiles = Profiles.Count
    End Function

    Public Function GetProfilePt(iProfile As Integer, iPt As Integer) As SurfacePoint
        Dim aPolyline As Polyline = Profiles.Item(iProfile)
        Dim aPt As New SurfacePoint
        ' A clone is returned, so callers can change it without altering the stored profile.
        aPt = aPolyline.Item(iPt).clone
        Return aPt
    End Function

    Public Function GetProfilePtX(iProfile As Integer, iPt As Integer) As Double
        Dim aPolyline As Polyline = Profiles.Item(iProfile)
        Dim aPt As SurfacePoint = aPolyline.Item(iPt)
        Return aPt.X
    End Function

    Public Function GetProfilePtY(iProfile As Integer, iPt As Integer) As Double
        Dim aPolyline As Polyline = Profiles.Item(iProfile)
        Dim aPt As SurfacePoint = aPolyline.Item(iPt)
        Return aPt.Y
    End Function

    Public Function GetNumberOfFailureSurfaces() As Integer
        Return Me.FailureSurfaces.Count
    End Function

    Public Function GetNumberOfActiveWedgePoints(iFailureSurface As Integer) As Integer
        ' Returns the Count of the failure surface object at that index.
        GetNumberOfActiveWedgePoints = Me.FailureSurfaces.Item(iFailureSurface).Count
    End Function

    ''' <summary>
    ''' Fields start at opposite sentinels so the first point always replaces them; with no profile
    ''' points and no passive locations they keep Double.MaxValue and Double.MinValue.
    ''' </summary>
    Private Sub GetExtent()
        MinX = Double.MaxValue
        MaxX = Double.MinValue
        MinY = Double.MaxValue
        MaxY = Double.MinValue
        Dim iProfile As Integer

        For iProfile = 0 To Profiles.Count - 1
            Dim profile As Polyline = Profiles.Item(iProfile)
            Dim iPt As Integer
            For iPt = 0 To profile.Count - 1
                If profile.Item(iPt).X < MinX Then
                    MinX = profile.Item(iPt).X
                End If
                If profile.Item(iPt).X > MaxX Then
                    MaxX = profile.Item(iPt).X
                End If
                If profile.Item(iPt).Y < MinY Then
                    MinY = profile.Item(iPt).Y
                End If
                If profile.Item(iPt).Y > MaxY Then
                    MaxY = profile.Item(iPt).Y
                End If
            Next
        Next

        Dim aFailureSurface As FailureSurface
        Dim iFailureSurface As Integer
        ' Passive wedge locations widen only the X range and leave the Y extent untouched.
        For iFailureSurface = 0 To FailureSurfaces.Count - 1
            aFailureSurface = FailureSurfaces.Item(iFailureSurface)
            Dim PassiveWedgeLocations As ArrayList = aFailureSurface.PassiveWedgeLocations
            Dim iPWLoc As Integer
            For iPWLoc = 0 To PassiveWedgeLocations.Count - 1
                If PassiveWedgeLocations.Item(iPWLoc) < MinX Then
                    MinX = PassiveWedgeLocations.Item(iPWLoc)
                End If
                If PassiveWedgeLocations.Item(iPWLoc) > MaxX Then
                    MaxX = PassiveWedgeLocations.Item(iPWLoc)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the shared extent fields before copying them out, so results always reflect the
    ''' current profiles and surfaces.
    ''' </summary>
    Public Sub GetExtent(ByRef xMin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double)
        GetExtent()  'Computes MinX, MinY, MaxX, and MaxY
        xMin = MinX
        xMax = MaxX
        yMin = MinY
        yMax = MaxY
    End Sub

    ''' <summary>
    ''' Declared without an As clause, so the result comes back as an Object; each call reruns the
    ''' full extent scan.
    ''' </summary>
    Public Function GetMinX()
        GetExtent()  'Computes MinX, MinY, MaxX, and MaxY
        GetMinX = MinX
    End Function

    Public Function GetMaxX()
        GetExtent()  'Computes MinX, MinY, MaxX, and MaxY
        GetMaxX = MaxX
    End Function

    Public Function GetMinY()
        GetExtent()  'Computes MinX, MinY, MaxX, and MaxY
        GetMinY = MinY
    End Function

    Public Function GetMaxY()
        GetExtent()  'Computes MinX, MinY, MaxX, and MaxY
        GetMaxY = MaxY
    End Function

End Class
