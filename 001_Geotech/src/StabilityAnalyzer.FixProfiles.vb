' Reconciles a list of layer profiles, each a polyline of SurfacePoint, so that each one ends at
' MaxX. A profile gets there by running along a lower-indexed profile it meets, by meeting one at
' a point found by Calc, or by extending flat. FixProfiles first drops consecutive points closer
' than tolerance and then runs repeated passes; FixProfiles_Prod_SAVE runs the same passes without
' that clean-up. Most changes end the pass early, and the outer Do loop stops after a pass that
' leaves KeepSearching False. Both methods edit the profiles in place and treat profile 0
' specially when the first stratum reports IsWater.
Imports System.Math

Partial Public Class StabilityAnalyzer


    Public Sub FixProfiles(ByRef Profs As List(Of Profile))
        ' Only the points inside profiles are added or removed, never profiles in the list, so
        ' this upper bound stays valid for every pass.
        Dim NumProfs As Integer = Profs.Count - 1
        ' Held as Object and converted to Boolean wherever it is tested; it decides whether
        ' profile 0 is just extended flat and skipped as a partner for the others.
        Dim IsWater As Object = Strata.Item(0).IsWater
        ' Runs before the passes that compare against MaxX and extend to it.
        GetExtent()
        For ip = 0 To Profs.Count - 1
            Dim pr As Profile = Profs(ip)
            Dim Done As Boolean = False
            ' Each removal restarts the scan from k = 0: the For bound pr.Count - 2 is fixed when
            ' that loop starts, so carrying on after RemoveAt would index past the shortened list.
            ' Example: with tolerance above 0.0001, (0,0),(0.0001,0),(5,2) loses (0,0), and the
            ' next scan finds no pair and ends.
            Do Until Done
                Done = True
                For k = 0 To pr.Count - 2
                    Dim pa As SurfacePoint = pr(k)
                    Dim pb As SurfacePoint = pr(k + 1)
                    ' Both the X and the Y difference must be under tolerance; the earlier point
                    ' of the pair is the one removed.
                    If Abs(pa.X - pb.X) < tolerance And Abs(pa.Y - pb.Y) < tolerance Then
                        pr.RemoveAt(k)
                        Done = False
                        Exit For
                    End If
                Next
            Loop
        Next
        Dim SegIndex As Integer
        Dim KeepSearching As Boolean
        ' Each pass walks profiles from 0 upward. Most changes leave the For or jump to
        ' continue_with_next_profile, ending the pass at once; only the flat extension at the
        ' bottom lets the pass go on to the next profile.
        Do
            KeepSearching = False
            For i = 0 To NumProfs
                Dim prof As Profile = Profs(i)
                Dim I2 As Integer
                Dim p0 As SurfacePoint = prof(prof.Count - 1)
                ' A last point exactly at MaxX marks the profile as finished, so it is skipped in
                ' this and every later pass.
                If p0.X = MaxX Then Continue For
                ' A water profile 0 is only extended flat at its last point's y; Exit For ends the
                ' pass so the next pass sees it finished.
                If i = 0 And IsWater Then
                    prof.Add(New SurfacePoint(MaxX, p0.Y, i))
                    KeepSearching = True
                    Exit For
                End If
                ' A non-water profile 0 has no lower index to meet and is left as it is.
                If i = 0 Then Continue For
                Dim FoundIntersection As Boolean = False
                ' Partners are tried from the nearest lower index downward, skipping a water
                ' profile 0.
                For j = i - 1 To 0 Step -1
                    Dim prof2 As Profile = Profs(j)
                    If j = 0 And IsWater Then Continue For
                    ' Only against the immediately preceding profile: walks prof's points other
                    ' than p0, and once one coincides with a prof2 point, copies into prof the
                    ' prof2 points that lie at or left of, and not above, the next prof point. j0
                    ' keeps the prof2 position reached, so prof2 is only scanned forward.
                    If j = i - 1 Then
                        Dim FoundP0 As Boolean = False
                        Dim i0 As Integer = -1
                        Dim j0 As Integer = -1
                        Dim n0 As Integer = prof.Count
                        Dim n2 As Integer = prof2.Count
                        Do While i0 < n0
                            i0 += 1
                            If i0 = n0 Then Exit Do
                            If Not prof(i0).Equal(p0) Then
                                Dim j1 As Integer = j0
                                Do While j1 < n2
                                    j1 += 1
                                    If j1 = n2 Then Exit Do
                                    If Not FoundP0 Then
                                        FoundP0 = prof(i0).Equal(prof2(j1))
                                        If FoundP0 Then
                                            j0 = j1
                                            Exit Do
                                        End If
                                    Else
                                        If prof(i0).Equal(prof2(j1)) Then
                                            j0 = j1
                                            Exit Do
                                        End If
                                        ' A prof2 point with higher Y ends the shared run; a
                                        ' coinciding point must be found again before anything
                                        ' more is inserted.
                                        If prof(i0).Y < prof2(j1).Y Then
                                            FoundP0 = False
                                            Exit Do
                                        End If
                                        ' A prof2 point further right than prof(i0) is passed
                                        ' over, and the next prof2 point is tried.
                                        If prof(i0).X < prof2(j1).X Then
                                            Continue Do
                                        End If
                                        ' The point goes before prof(i0) and n0 grows to match;
                                        ' since i0 is incremented next, the same original point is
                                        ' compared with the following prof2 points. Example: prof
                                        ' (0,5),(4,5),(6,5) and prof2 (0,5),(2,3),(4,5): (2,3) is
                                        ' inserted before (4,5), which then matches; (6,5) is p0
                                        ' and skipped.
                                        prof.Insert(i0, New SurfacePoint(prof2(j1).X, prof2(j1).Y, i))
                                        n0 += 1
                                        j0 = j1
                                        Exit Do
                                    End If
                                Loop
                            End If
                        Loop
                    End If
                    ' Refreshed after the insertions above; the follow step runs only when this
                    ' last point lies on prof2 itself.
                    p0 = prof.Item(prof.Count - 1)
                    Dim iMatch As Integer
                    For iMatch = 0 To prof2.Count - 1
                        FoundIntersection = p0.Equal(prof2(iMatch))
                        If FoundIntersection Then Exit For
                    Next
                    If Not FoundIntersection Then Continue For
                    Dim NewPoint As New SurfacePoint
                    ' From the matching vertex on, prof takes prof2's remaining vertices
                    ' relabelled with id i, so both run together to prof2's end.
                    For I2 = (iMatch + 1) To (prof2.Count - 1)
                        ' For a profile limited to a specified elevation, the first prof2 vertex
                        ' above SpecifiedElevation stops the copying. Calc.intsek is given the
                        ' prof2 segment ending there and a flat line at the y of prof's first
                        ' point, and prof ends with (ix, iy) and (MaxX, iy).
                        If prof.SpecifiedElevationOnly And prof2.Item(I2).Y > prof.SpecifiedElevation Then
                            Dim ix As Double = -999999
                            Dim iy As Double = -999999
                            Calc.intsek(
                            prof2.Item(I2 - 1).X, prof2.Item(I2 - 1).Y,
                            prof2.Item(I2).X, prof2.Item(I2).Y,
                            -99999,
                            prof.Item(0).Y, 999999,
                            prof.Item(0).Y, ix, iy)
                            NewPoint = New SurfacePoint(ix, iy, i)
                            prof.Add(NewPoint.Clone)
                            NewPoint = New SurfacePoint(MaxX, iy, i)
                            prof.Add(NewPoint.Clone)
                            KeepSearching = True
                            GoTo continue_with_next_profile
                        End If
                        NewPoint = New SurfacePoint(prof2.Item(I2).X, prof2.Item(I2).Y, i)
                        prof.Add(NewPoint)
                        KeepSearching = True
                    Next
                    ' NewPoint stays a default SurfacePoint when iMatch was prof2's last vertex.
                    ' If the last copied point equals p0, it is dropped and KeepSearching cleared
                    ' so the next partner is tried; otherwise any pending change, including one
                    ' flagged earlier in this pass, ends the pass.
                    If KeepSearching And NewPoint.Equal(p0) Then
                        prof.RemoveAt(prof.Count - 1)
                        KeepSearching = False
                    ElseIf KeepSearching Then
                        GoTo continue_with_next_profile
                    End If
                Next
                ' A profile that Calc.ProfileIsSingleElevationOnly reports as single-elevation is
                ' cut back to its first point and searched from there; any other profile is
                ' searched from p0.
                Dim sp As SurfacePoint = prof.Item(0)
                Dim polylineSingleElevationOnly As Boolean = Calc.ProfileIsSingleElevationOnly(prof)
                For j = i - 1 To 0 Step -1
                    Dim prof2 As Profile = Profs(j)
                    If j = 0 And IsWater Then Continue For
                    Dim lookatx As Double = 0
                    Dim IntPt As New SurfacePoint
                    Dim p2 As SurfacePoint
                    If polylineSingleElevationOnly Then
                        p2 = sp
                        ' Repeating this for later partners leaves the same result: the list holds
                        ' only sp.
                        prof.Clear()
                        prof.Add(sp)
                    Else
                        p2 = p0
                    End If
                    FoundIntersection = Calc.GetSurfaceIntersectionPoint(lookatx, p2, prof2, SegIndex, IntPt)
                    If FoundIntersection Then
                        ' The found point is inserted into both profiles via InsertPoint, each
                        ' clone labelled with that profile's own id, and the pass restarts.
                        IntPt.ProfileId = i
                        prof.InsertPoint(IntPt.Clone)
                        IntPt.ProfileId = j
                        prof2.InsertPoint(IntPt.Clone)
                        KeepSearching = True
                        GoTo continue_with_next_profile
                    End If
                Next
                ' With no partner met, the profile is closed off flat at p0's y out to MaxX; the
                ' pass goes on to the next profile, and KeepSearching forces one more pass.
                If Not FoundIntersection Then
                    prof.Add(New SurfacePoint(MaxX, p0.Y, i))
                    KeepSearching = True
                End If
            Next
' Sits at the end of the loop body, so each GoTo skips the rest of the pass and goes straight to
' the Until test with KeepSearching set.
continue_with_next_profile:
        Loop Until Not KeepSearching
    End Sub

    ''' <summary>
    ''' Runs the same passes as FixProfiles on the profiles exactly as given, so consecutive points
    ''' within tolerance of each other stay in place for the matching and intersection steps.
    ''' </summary>
    Public Sub FixProfiles_Prod_SAVE(ByRef Profs As List(Of Profile))
        Dim NumProfs As Integer = Profs.Count - 1
        Dim IsWater As Object = Strata.Item(0).IsWater
        GetExtent()
        Dim SegIndex As Integer
        Dim KeepSearching As Boolean
        Do
            KeepSearching = False
            For i = 0 To NumProfs
                Dim prof As Profile = Profs(i)
                Dim I2 As Integer
                Dim p0 As SurfacePoint = prof(prof.Count - 1)
                ' As in FixProfiles, a last point exactly at MaxX means this profile needs no
                ' further work.
                If p0.X = MaxX Then Continue For
                If i = 0 And IsWater Then
                    prof.Add(New SurfacePoint(MaxX, p0.Y, i))
                    KeepSearching = True
                    Exit For
                End If
                If i = 0 Then Continue For
                Dim FoundIntersection As Boolean = False
                For j = i - 1 To 0 Step -1
                    Dim prof2 As Profile = Profs(j)
                    If j = 0 And IsWater Then Continue For
                    If j = i - 1 Then
                        Dim FoundP0 As Boolean = False
                        Dim i0 As Integer = -1
                        Dim j0 As Integer = -1
                        Dim n0 As Integer = prof.Count
                        Dim n2 As Integer = prof2.Count
                        ' i0 and j1 start at -1 and are incremented before use, so index 0 is
                        ' tested first and reaching the count exits the loop.
                        Do While i0 < n0
                            i0 += 1
                            If i0 = n0 Then Exit Do
                            If Not prof(i0).Equal(p0) Then
                                Dim j1 As Integer = j0
                                Do While j1 < n2
                                    j1 += 1
                                    If j1 = n2 Then Exit Do
                                    If Not FoundP0 Then
                                        FoundP0 = prof(i0).Equal(prof2(j1))
                                        If FoundP0 Then
                                            j0 = j1
                                            Exit Do
                                        End If
                                    Else
                                        If prof(i0).Equal(prof2(j1)) Then
                                            j0 = j1
                                            Exit Do
                                        End If
                                        If prof(i0).Y < prof2(j1).Y Then
                                            FoundP0 = False
                                            Exit Do
                                        End If
                                        If prof(i0).X < prof2(j1).X Then
                                            Continue Do
                                        End If
                                        prof.Insert(i0, New SurfacePoint(prof2(j1).X, prof2(j1).Y, i))
                                        n0 += 1
                                        j0 = j1
                                        Exit Do
                                    End If
                                Loop
                            End If
                        Loop
                    End If
                    p0 = prof.Item(prof.Count - 1)
                    Dim iMatch As Integer
                    For iMatch = 0 To prof2.Count - 1
                        FoundIntersection = p0.Equal(prof2(iMatch))
                        If FoundIntersection Then Exit For
                    Next
                    If Not FoundIntersection Then Continue For
                    Dim NewPoint As New SurfacePoint
                    For I2 = (iMatch + 1) To (prof2.Count - 1)
                        ' The crossing is taken on the flat line at prof's first y, not at
                        ' SpecifiedElevation, and both appended points share the returned iy.
                        If prof.SpecifiedElevationOnly And prof2.Item(I2).Y > prof.SpecifiedElevation Then
                            Dim ix As Double = -999999
                            Dim iy As Double = -999999
                            Calc.intsek(
                            prof2.Item(I2 - 1).X, prof2.Item(I2 - 1).Y,
                            prof2.Item(I2).X, prof2.Item(I2).Y,
                            -99999,
                            prof.Item(0).Y, 999999,
                            prof.Item(0).Y, ix, iy)
                            NewPoint = New SurfacePoint(ix, iy, i)
                            prof.Add(NewPoint.Clone)
                            NewPoint = New SurfacePoint(MaxX, iy, i)
                            prof.Add(NewPoint.Clone)
                            KeepSearching = True
                            GoTo continue_with_next_profile
                        End If
                        NewPoint = New SurfacePoint(prof2.Item(I2).X, prof2.Item(I2).Y, i)
                        prof.Add(NewPoint)
                        KeepSearching = True
                    Next
                    If KeepSearching And NewPoint.Equal(p0) Then
                        prof.RemoveAt(prof.Count - 1)
                        KeepSearching = False
                    ElseIf KeepSearching Then
                        GoTo continue_with_next_profile
                    End If
                Next
                Dim sp As SurfacePoint = prof.Item(0)
                Dim polylineSingleElevationOnly As Boolean = Calc.ProfileIsSingleElevationOnly(prof)
                For j = i - 1 To 0 Step -1
                    Dim prof2 As Profile = Profs(j)
                    If j = 0 And IsWater Then Continue For
                    Dim lookatx As Double = 0
                    Dim IntPt As New SurfacePoint
                    Dim p2 As SurfacePoint
                    If polylineSingleElevationOnly Then
                        p2 = sp
                        prof.Clear()
                        prof.Add(sp)
                    Else
                        p2 = p0
                    End If
                    FoundIntersection = Calc.GetSurfaceIntersectionPoint(lookatx, p2, prof2, SegIndex, IntPt)
                    If FoundIntersection Then
                        IntPt.ProfileId = i
                        prof.InsertPoint(IntPt.Clone)
                        IntPt.ProfileId = j
                        prof2.InsertPoint(IntPt.Clone)
                        KeepSearching = True
                        GoTo continue_with_next_profile
                    End If
                Next
                If Not FoundIntersection Then
                    ' p0 here is the last point as refreshed in the partner loop, or the original
                    ' last point when no partner reached that step.
                    prof.Add(New SurfacePoint(MaxX, p0.Y, i))
                    KeepSearching = True
                End If
            Next
continue_with_next_profile:
        Loop Until Not KeepSearching
    End Sub


End Class
