
' Keeps the polylines that bound strata and the piezometric lines, along with plot, boring and
' uplift settings, and prepares those polylines before analysis. OrderProfiles puts each
' polyline's endpoints in increasing X, and the FixProfiles routines then rebuild each lower
' profile so it reaches the right-hand extent MaxX by following the profile above, meeting it, or
' running flat. CheckProfiles measures each profile's points against the profile listed before it
' and records the outcome in ValidProfiles. ExtendProfiles widens every polyline flat past the
' current extent, but first snapshots both lists through CopyProfiles so that ResetProfiles can
' restore them. ExtendProfiles and FixProfiles_NEW both call GetExtent before they read MinX and
' MaxX.
Partial Public Class StabilityAnalyzer

#Region "Declarations"

    Public TitleLine1 As String
    Public TitleLine2 As String
    Public HorizontalPlotScaleIncrement As Double
    Public VerticalPlotScaleIncrement As Double
    Public PlotSize As Double
    Public HorizontalPlotScaleStart As Double
    Public HorizontalPlotScaleControl As Integer
    Public PlotDirectionControl As Integer
    Public NumberOfStrata As Integer
    Public NumberOfBorings As Integer
    Public UpliftControl As Integer
    Public ConsiderUplift As Boolean
    Public NumberOfUpliftSurfaces As Integer
    Public Borings As New ArrayList
    ''' <summary>
    ''' An untyped list whose first element is read late-bound for IsWater in FixProfiles_NEW, so
    ''' that element decides whether profile 0 is treated as a water table that is only extended
    ''' flat.
    ''' </summary>
    Public Strata As New ArrayList
    ''' <summary>
    ''' Boundary polylines ordered from the top down: index 0 is treated as the uppermost profile,
    ''' and each later profile is compared against the one before it.
    ''' </summary>
    Public Profiles As New List(Of Profile)
    ''' <summary>
    ''' A deep-copied snapshot of Profiles that CopyProfiles fills and ResetProfiles clones back; it
    ''' stays Nothing until CopyProfiles runs.
    ''' </summary>
    Private ProfilesBackup As List(Of Profile)
    Public PiezometricProfiles As New List(Of Profile)
    Private PiezometricProfilesBackup As List(Of Profile)
    ''' <summary>
    ''' Result of the last CheckProfiles call; it is set False when each check starts and True only
    ''' when every point passes.
    ''' </summary>
    Public ValidProfiles As Boolean = True
    Public FailureSurfaces As New ArrayList
    Public Distances As ArrayList
    Public InputFileName As String
    Public ReportFileName As String
    Private ReportBuffer As ArrayList
    Private TempString As String
    Public DefaultOutputFolder As String
    Public NewPassiveWedgeDistance As Double
    Private ReadOnly ts As New System.Diagnostics.TraceSource("StabilityWithUplift")
    ''' <summary>
    ''' Horizontal extent of the profiles; ExtendProfiles also moves MaxX to the new right edge it
    ''' creates.
    ''' </summary>
    Private MinX As Double
    Private MaxX As Double
    Private MinY As Double
    Private MaxY As Double
    Private Const DegreesToRadians As Double = Math.PI / 180
    Public Const Ang45R As Double = Math.PI / 4
    Private Const Ang90R As Double = Math.PI / 2
    Private Const Ang135R As Double = 3 * Math.PI / 4
    Public Const ActiveWedgeDefaultAngle As Double = 135.0R
    Public Const PassiveWedgeDefaultAngle As Double = 45.0R
    Private Const MinimumNumberOfTestSurfaces As Integer = 5
    Private Const TestSurfaceIncrement As Double = 5.0R
    Private Const Unit_Wt_H2O As Double = 62.5R
    Private Const NewPassiveWedgeIncrement As Double = 2.0R
    ''' <summary>
    ''' In CheckProfiles, a vertical distance smaller than this counts as touching the profile above
    ''' and is never flagged.
    ''' </summary>
    Private Const tolerance As Double = 0.1R
    Private Const RangeScanStartingActiveWedgeDistance As Integer = 10
    Private Const RangeScanStartingActiveWedgeElevation As Double = -5.0R
    Private Scan_Type As ScanType


#End Region

#Region "Constructor"

    ''' <summary>
    ''' The profile lists, Strata and Borings are already created by their declarations, so only
    ''' Distances and the report buffer are allocated here.
    ''' </summary>
    Public Sub New()
        TitleLine1 = ""
        TitleLine2 = ""
        HorizontalPlotScaleIncrement = 10
        VerticalPlotScaleIncrement = 10
        PlotSize = 0
        HorizontalPlotScaleStart = 0
        HorizontalPlotScaleControl = 0
        PlotDirectionControl = 0
        NumberOfStrata = 0
        NumberOfBorings = 0
        UpliftControl = 0
        ConsiderUplift = False
        NumberOfUpliftSurfaces = 0
        Distances = New ArrayList
        ReportBuffer = New ArrayList
        InputFileName = ""
        DefaultOutputFolder = ""
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Walks every adjacent pair of profiles and checks each point of the later profile against the
    ''' earlier one, returning False as soon as one point gives a negative distance beyond
    ''' tolerance.
    ''' </summary>
    Public Function CheckProfiles() As Boolean

        ValidProfiles = False
        Dim T As Double
        Dim R, S, N As Integer
        Dim Pt As SurfacePoint
        Try
            'for each pair of adjacent profiles...
            For R = 0 To Me.Profiles.Count - 2
                'for each point in profile above...
                N = Me.Profiles(R + 1).Count
                ' Starting at -1 puts the increment first, so S runs from 0 to N-1 and an empty
                ' profile skips the loop entirely.
                S = -1
                Do Until S >= N - 1
                    S += 1
                    Pt = Me.Profiles(R + 1).Item(S)
                    ' A point for which no vertical distance to the profile above can be found is
                    ' skipped rather than failing the check.
                    If Calc.CalculateVerticalDistance(Pt, Me.Profiles(R), T) = False Then Continue Do
                    If Math.Abs(T) < tolerance Then Continue Do
                    ' The error names stratum R + 1 as the one whose bottom profile holds the
                    ' offending point.
                    If T < 0 Then
                        Throw New System.Exception(String.Format("Bad Stratum Definition: Bottom Profile of Stratum {0} at Point: {1}, {2}", R + 1, Pt.X, Pt.Y))
                    End If
                Loop
            Next
            ValidProfiles = True
        Catch ex As System.Exception
            ' Any exception, including the one thrown above, ends the check early and leaves
            ' ValidProfiles False; the message goes to both the trace source and Trace.
            ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
            Trace.WriteLine(ex.Message)
        End Try
        Return ValidProfiles
    End Function

    Public Sub ExtendProfiles(Percent As Double)

        GetExtent()
        ' Profiles that already reach past X = 2500 are left untouched, and no backup is taken in
        ' that case.
        If Me.MaxX > 2500 Then Exit Sub
        ' The snapshot is taken before any points are appended, so ResetProfiles can undo the
        ' extension.
        CopyProfiles()
        ' The width grows by Percent of the current span; for example, MinX 0, MaxX 200 and
        ' Percent 10 give a new right edge of X = 220.
        Dim X As Double = Me.MaxX + (Me.MaxX - Me.MinX) * Percent / 100
        Dim S As Integer
        Dim Pt1, Pt2 As SurfacePoint
        Dim Prof As Polyline
        For S = Me.Profiles.Count - 1 To 0 Step -1
            Prof = Me.Profiles.Item(S)
            ' Each profile must hold at least one point; the new point copies the last point's Y,
            ' which gives a flat run out to X.
            Pt1 = Prof.Item(Prof.Count - 1)
            Pt2 = New SurfacePoint()
            Pt2.X = X
            Pt2.Y = Pt1.Y
            ' The tag is the list index, so it matches the profile's position in its list.
            Pt2.ProfileId = S
            Prof.Add(Pt2)
        Next
        For S = Me.PiezometricProfiles.Count - 1 To 0 Step -1
            Prof = Me.PiezometricProfiles.Item(S)
            Pt1 = Prof.Item(Prof.Count - 1)
            Pt2 = New SurfacePoint()
            Pt2.X = X
            Pt2.Y = Pt1.Y
            Pt2.ProfileId = S
            Prof.Add(Pt2)
        Next
        ' Keeps the cached extent in step with the points just appended.
        Me.MaxX = X
    End Sub

    ''' <summary>
    ''' Clones each profile into fresh backup lists, so later edits to Profiles or
    ''' PiezometricProfiles do not reach the snapshot.
    ''' </summary>
    Private Sub CopyProfiles()
        ProfilesBackup = New List(Of Profile)(Profiles.Count)
        Dim Prof, ProfCopy As Profile
        For Each Prof In Profiles
            ProfCopy = New Profile()
            ProfCopy = Prof.Clone
            ProfilesBackup.Add(ProfCopy)
        Next
        PiezometricProfilesBackup = New List(Of Profile)(PiezometricProfiles.Count)
        Dim PProf, PProfCopy As Profile
        For Each PProf In PiezometricProfiles
            PProfCopy = New Profile
            PProfCopy = PProf.Clone
            PiezometricProfilesBackup.Add(PProfCopy)
        Next
    End Sub

    ''' <summary>
    ''' Fills both live lists with clones of the backups rather than the backups themselves, so the
    ''' snapshot survives for further resets; CopyProfiles must have run first.
    ''' </summary>
    Private Sub ResetProfiles()
        Profiles = New List(Of Profile)(ProfilesBackup.Count)
        Dim Prof, ProfCopy As Profile
        For Each Prof In ProfilesBackup
            ProfCopy = New Profile()
            ProfCopy = Prof.Clone
            Profiles.Add(ProfCopy)
        Next
        PiezometricProfiles = New List(Of Profile)(PiezometricProfilesBackup.Count)
        Dim PProf, PProfCopy As Profile
        For Each PProf In PiezometricProfilesBackup
            PProfCopy = New Profile
            PProfCopy = PProf.Clone
            PiezometricProfiles.Add(PProfCopy)
        Next
    End Sub

    ''' <summary>
    ''' Each list is put in left-to-right order before it goes to the single-list FixProfiles
    ''' overload, ground profiles first and piezometric lines second.
    ''' </summary>
    Public Sub FixProfiles()

        OrderProfiles(Profiles)
        FixProfiles(Profiles)
        OrderProfiles(PiezometricProfiles)
        FixProfiles(PiezometricProfiles)
    End Sub

    ''' <summary>
    ''' Only the two endpoints are compared, and an empty profile is not allowed. A profile whose
    ''' first X exceeds its last X is reversed in place, so (100,5)…(0,8) becomes (0,8)…(100,5).
    ''' </summary>
    Public Sub OrderProfiles(ByRef ProfileList As List(Of Profile))
        Dim Prof As Integer
        Dim N As Integer
        Dim Pt1 As SurfacePoint
        Dim Pt2 As SurfacePoint
        For Prof = 0 To ProfileList.Count - 1
            N = ProfileList(Prof).Count
            Pt1 = ProfileList(Prof)(0)
            Pt2 = ProfileList(Prof)(N - 1)
            If Pt1.X > Pt2.X Then ProfileList(Prof).Reverse()
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every profile below the top one so that it reaches MaxX. It works in passes that
    ''' restart from profile 0 whenever any profile grows and stop once a full pass adds nothing.
    ''' For each profile it tries, in this order: following the profile above from a shared vertex,
    ''' meeting a profile above at an intersection, and running flat at its last Y.
    ''' </summary>
    Public Sub FixProfiles_NEW(ByRef Profs As List(Of Profile))
        '' Make sure the profiles are wide enough
        Dim LastProf As Integer = Profs.Count - 1
        Dim ProfileExtended As Boolean
        ' Late-bound Object; when it is true, profile 0 is only extended flat and is skipped as a
        ' profile to follow or intersect.
        Dim IsWaterTable As Object = Strata(0).IsWater
        Dim PointIndex As Integer
        '' Remove extra points from 
        For I As Integer = 0 To LastProf
            ' A profile given only as a single elevation is cut down to its first point and
            ' rebuilt later from that point.
            If Profs(I).SpecifiedElevationOnly Then
                Profs(I).RemoveRange(1, Profs(I).Count - 1)
            End If
        Next

        GetExtent()

        ' Every Continue Do, and the Exit For after a water-table extension, restarts the scan at
        ' profile 0, because a change to one profile can alter how the next one is built.
        Do
            ProfileExtended = False

            For ProfIndex As Integer = 0 To LastProf
                Dim Prof2 As Profile = Profs(ProfIndex)
                Dim LastPt As SurfacePoint = Prof2.Item(Prof2.Count - 1)
                ' A last point exactly at MaxX marks a profile as finished.
                If LastPt.X = MaxX Then
                    ' next profile
                    Continue For
                End If
                '' If this is the upper profile (or the water table) just extend it flat
                If (ProfIndex = 0) And IsWaterTable Then
                    ' For example, a water table ending at (80, 12) with MaxX 100 gains the point
                    ' (100, 12).
                    Prof2.Add(New SurfacePoint(MaxX, LastPt.Y, ProfIndex))
                    ProfileExtended = True
                    Exit For
                Else
                    ' A top profile that is not a water table is never extended here.
                    If ProfIndex = 0 Then Continue For
                    '' for other profiles compare to the next higher profile
                    Dim SingleY As Boolean = Calc.ProfileIsSingleElevationOnly(Prof2)
                    ' For a single-elevation profile, the points where it meets the profile
                    ' directly above are appended and the whole procedure then ends, so profiles
                    ' further down are left as they are.
                    If SingleY Then
                        Dim Prof1 As Profile = Profs(ProfIndex - 1)
                        Dim IntersectionX As Double = 0#
                        Dim SurfaceIntersectionPoint1 As New SurfacePoint
                        Dim FirstPoint As SurfacePoint = Prof2.Item(0)
                        Dim PointList As List(Of SurfacePoint) = Calc.GetSurfaceIntersectionPoints(IntersectionX, FirstPoint, Prof1, SurfaceIntersectionPoint1)
                        For Each Pt As SurfacePoint In PointList
                            Prof2.Add(Pt)
                        Next
                        If SingleY Then Exit Do
                    End If

                    If SingleY Then Exit Do
                    Dim found As Boolean = False
                    Dim ProfIndex1 As Integer
                    ' Profiles above are searched nearest first, and only the one directly above
                    ' gets the point-matching pass.
                    For ProfIndex1 = ProfIndex - 1 To 0 Step -1
                        Dim Prof1 As Profile = Profs(ProfIndex1)
                        If (ProfIndex1 = 0) And IsWaterTable Then
                            Continue For
                        ElseIf ProfIndex1 = ProfIndex - 1 Then
                            ' look for points of Prof1 on Prof2
                            Dim Prof2Index As Integer = -1
                            Dim Prof1Index As Integer
                            Dim FoundPoint As Integer = -1
                            Dim I2 As Integer = Prof2.Count
                            Dim I1 As Integer = Prof1.Count
                            Dim foundP1 As Boolean = False
                            Do While Prof2Index < I2
                                Prof2Index += 1
                                If Prof2Index = I2 Then Exit Do
                                ' Once a Prof2 vertex has matched a Prof1 vertex, later Prof2
                                ' vertices are compared with the Prof1 vertices after that match.
                                ' A Prof1 vertex that is at or below the current Prof2 vertex and
                                ' not to its right is copied into Prof2, and a Prof1 vertex above
                                ' it breaks the run.
                                If Not CBool(Prof2.Item(Prof2Index).Equal(LastPt)) Then
                                    Prof1Index = FoundPoint
                                    Do While Prof1Index < I1
                                        Prof1Index += 1
                                        If Prof1Index = I1 Then Exit Do
                                        If Not foundP1 Then
                                            foundP1 = Prof2.Item(Prof2Index).Equal(Prof1.Item(Prof1Index))
                                            If foundP1 Then
                                                FoundPoint = Prof1Index
                                                Exit Do
                                            End If
                                        Else
                                            If Prof2.Item(Prof2Index).Equal(Prof1.Item(Prof1Index)) Then
                                                FoundPoint = Prof1Index
                                                Exit Do
                                            ElseIf Prof2.Item(Prof2Index).Y < Prof1.Item(Prof1Index).Y Then
                                                foundP1 = False
                                                Exit Do
                                            ElseIf Prof2.Item(Prof2Index).X < Prof1.Item(Prof1Index).X Then
                                                Continue Do
                                            Else
                                                ' Inserting before the current point shifts that
                                                ' point to the next index, so the next outer step
                                                ' compares the same Prof2 point against the
                                                ' following Prof1 vertices; I2 grows to match.
                                                Prof2.Insert(Prof2Index, New SurfacePoint(Prof1.Item(Prof1Index).X, Prof1.Item(Prof1Index).Y, ProfIndex))
                                                I2 += 1
                                                FoundPoint = Prof1Index
                                                Exit Do
                                            End If
                                        End If
                                    Loop
                                End If
                            Loop
                        End If
                        LastPt = Prof2.Item(Prof2.Count - 1)
                        ' from here find segment of Prof1 that we will extend
                        Dim segmentIndex As Integer
                        ' Looks for Prof2's last point among Prof1's vertices using exact Equal;
                        ' only such a shared vertex lets Prof2 follow Prof1.
                        For segmentIndex = 0 To Prof1.Count - 1
                            found = LastPt.Equal(Prof1.Item(segmentIndex))
                            If found Then Exit For
                        Next
                        If found Then
                            '' Extend until far side of Prof2
                            '' extend profile from last point of Prof2
                            Dim Seg As SurfacePoint = New SurfacePoint
                            Dim NextIndex As Integer
                            ' From the shared vertex, Prof2 takes copies of Prof1's later
                            ' vertices, each retagged with Prof2's index.
                            For NextIndex = segmentIndex + 1 To Prof1.Count - 1
                                ' A single-elevation profile stops following once Prof1 rises
                                ' above its specified elevation. It adds the crossing of that
                                ' Prof1 segment with the horizontal line through Prof2's first
                                ' point, then a flat point at MaxX, and restarts the pass; for
                                ' example, segment (40,8)-(60,18) at elevation 10 gives (44,10).
                                If Prof2.SpecifiedElevationOnly And Prof1.Item(NextIndex).Y > Prof2.SpecifiedElevation Then
                                    Dim Ix1 As Double = -999999
                                    Dim iy1 As Double = -999999
                                    Calc.intsek(Prof1.Item(NextIndex - 1).X, Prof1.Item(NextIndex - 1).Y,
                                                Prof1.Item(NextIndex).X, Prof1.Item(NextIndex).Y,
                                                -99999, Prof2.Item(0).Y, 999999, Prof2.Item(0).Y,
                                                Ix1, iy1)

                                    Seg = New SurfacePoint(Ix1, iy1, ProfIndex)
                                    Prof2.Add(Seg.Clone)
                                    Seg = New SurfacePoint(MaxX, iy1, ProfIndex)
                                    Prof2.Add(Seg.Clone)
                                    ProfileExtended = True
                                    Continue Do
                                Else
                                    Seg = New SurfacePoint(Prof1.Item(NextIndex).X, Prof1.Item(NextIndex).Y, ProfIndex)
                                    Prof2.Add(Seg)
                                    ProfileExtended = True
                                End If
                            Next
                            ' When the last copied vertex equals Prof2's previous end point, that
                            ' duplicate is removed and the profile does not count as extended; any
                            ' other extension restarts the pass.
                            If ProfileExtended And Seg.Equal(LastPt) Then
                                Prof2.RemoveAt(Prof2.Count - 1)
                                ProfileExtended = False
                            Else
                                If ProfileExtended Then Continue Do
                            End If
                        End If
                    Next

                    '' If not and intersection with Prof1, extend flat to MaxX
                    Dim Pt1 As SurfacePoint = Prof2.Item(0)
                    ' Recomputed because the steps above may have added points to Prof2.
                    SingleY = Calc.ProfileIsSingleElevationOnly(Prof2)
                    For ProfIndex1 = ProfIndex - 1 To 0 Step -1
                        Dim Prof1 As Profile = Profs(ProfIndex1)
                        If (ProfIndex1 = 0) And IsWaterTable Then
                            Continue For
                        End If
                        Dim DistanceAlongSurface As Double = 0
                        Dim SurfaceIntersectionPoint As New SurfacePoint
                        Dim testPt As SurfacePoint
                        ' A single-elevation profile is cut back to its first point and tested
                        ' from there; any other profile is tested from its last point.
                        If SingleY Then
                            testPt = Pt1
                            Prof2.Clear()
                            Prof2.Add(Pt1)
                        Else
                            testPt = LastPt
                        End If
                        found = Calc.GetSurfaceIntersectionPoint(DistanceAlongSurface, testPt, Prof1, PointIndex, SurfaceIntersectionPoint)
                        If found Then
                            SurfaceIntersectionPoint.ProfileId = ProfIndex
                            ' The intersection is inserted into both profiles, each tagged with
                            ' its own index, so on the next pass they share a vertex that the
                            ' following step can use.
                            Prof2.InsertPoint(SurfaceIntersectionPoint.Clone)
                            SurfaceIntersectionPoint.ProfileId = ProfIndex1
                            Prof1.InsertPoint(SurfaceIntersectionPoint.Clone)
                            ProfileExtended = True
                            Continue Do
                        End If
                    Next
                    ' When found is False here, Prof2 runs flat at its last Y; for example, a last
                    ' point of (50, 10) with MaxX 100 adds (100, 10).
                    If Not found Then
                        ' otherwise add a point to extend flat
                        Prof2.Add(New SurfacePoint(MaxX, LastPt.Y, ProfIndex))
                        ProfileExtended = True
                    End If

                End If
            Next
        Loop While ProfileExtended

    End Sub

    Public Sub FixProfiles_NULL(ByRef Profs As List(Of Profile))
    End Sub
#End Region

End Class
