' Models one trial sliding surface for a wedge stability analysis: a straight line from the active
' wedge start point to the assumed passive wedge point, sampled at distances copied from the
' parent StabilityAnalyzer. Initialize must run first. It fixes the line's slope and intercept and
' the farthest usable distance, and fills parallel per-sample lists of elevation, weight, uplift
' and effective strength. It also inserts extra samples where weight meets uplift or where the
' governing stratum changes. CreateFailureSurfaces then traces active and passive wedge polylines
' up through the strata profiles, and the force and resistance methods read those polylines
' together with the sample lists.
Imports System.Math
Public Class FailureSurface
    ''' <summary>
    ''' Cap used only to seed the public MAX_Active_Wedges_Per_Surface field below.
    ''' </summary>
    Private Const MAX_Active_Wedges_Per_Surface_Const As Integer = 100
    ''' <summary>
    ''' Used as a 1-based stratum number: Strata.Item(StratumToCheck - 1) is the stratum above the
    ''' failure surface, Strata.Item(StratumToCheck) the one below, and
    ''' Profiles.Item(StratumToCheck) the boundary tested for "on stratum". Left at 0,
    ''' Strata.Item(-1) is requested, so it must be set before Initialize.
    ''' </summary>
    Public StratumToCheck As Integer = 0
    ''' <summary>
    ''' The active end is (ActiveWedgeStartDistance, AssumedFailureSurfaceElevation) and the passive
    ''' end is (AssumedCriticalPassiveWedgeDistance, AssumedFailureSurfaceElevation2). Initialize
    ''' requires the active distance to be strictly smaller.
    ''' </summary>
    Public ActiveWedgeStartDistance As Double = 0.0#
    Public AssumedFailureSurfaceElevation As Double = 0.0#
    Public AssumedCriticalPassiveWedgeDistance As Double = 0.0#
    Public AssumedFailureSurfaceElevation2 As Double = 0.0#
    ''' <summary>
    ''' Distances at which CreatePassiveWedgeSurfaces builds one passive wedge each, placed at the
    ''' failure line's elevation there.
    ''' </summary>
    Public PassiveWedgeLocations As New ArrayList
    Public ActiveWedgeLocked As Boolean
    Public MAX_Active_Wedges_Per_Surface As Integer = MAX_Active_Wedges_Per_Surface_Const
    ''' <summary>
    ''' Dimensioned 0..100 by 0..1, that is 101 rows of two values.
    ''' </summary>
    Public CentralBlockForces(100, 1) As Double
    Public CentralBlockResistances(100, 1) As Double
    Public FactorsOfSafety(100, 1) As Double
    Public CriticalActiveWedge As Integer = 0
    Public CriticalActiveWedgeForce As Double
    Public CriticalActiveWedgeResistance As Double
    Public CriticalPassiveWedge As Integer = 0
    ''' <summary>
    ''' Set by Initialize. Every elevation on the failure line comes from Slope * x + Intercept, so
    ''' before Initialize both are 0 and every elevation reads 0.
    ''' </summary>
    Private Slope, Intercept As Double
    ''' <summary>
    ''' Distance where the failure line meets the ground profile. CreatePassiveWedgeSurface refuses
    ''' any wedge beyond it.
    ''' </summary>
    Public MaxDistance As Double = 0.0#
    Public Analyzer As StabilityAnalyzer
    ''' <summary>
    ''' Parallel lists: index i in Distances, Elevations, Weights, UpliftValues and
    ''' EffectiveStrengths describes the same sample point. GetCrossoverPoint inserts into all five
    ''' at once to keep them aligned, and the interpolation code expects Distances ascending.
    ''' </summary>
    Public Distances As New ArrayList
    Public Elevations As New ArrayList
    Public Weights As New ArrayList
    Public UpliftValues As New ArrayList
    Public EffectiveStrengths As New ArrayList
    ''' <summary>
    ''' Typed as ArrayList but created as a Polyline. Each element added later is a Polyline of
    ''' SurfacePoint whose ProfileID records the profile it was cut on.
    ''' </summary>
    Public PassiveWedgeSurfaces As ArrayList = New Polyline
    Public ActiveWedgeSurfaces As ArrayList = New Polyline
    Public PassiveWedgeForces As New ArrayList
    Public ActiveWedgeForces As New ArrayList
    Public PassiveWedgeResistances As New ArrayList
    Public ActiveWedgeResistances As New ArrayList
    Public Skip As Boolean = False
    Public Sloped As Boolean = False
    ''' <summary>
    ''' Also used as scratch by CalculateStrengthArray, so after Initialize it holds the result for
    ''' the last sample, not for the wedge endpoints.
    ''' </summary>
    Public OnStratumBoundary As Boolean = True
    Public Analyzed As Boolean = False
    Const DegreesToRadians As Double = Math.PI / 180.0#
    Const Ang90R As Double = PI / 2.0#
    Const Unit_Wt_H2O As Double = 62.5
    ''' <summary>
    ''' Failures here are logged at Information level, both to this source and to Trace.
    ''' </summary>
    Private ReadOnly ts As New TraceSource("StabilityWithUplift")
    ''' <summary>
    ''' Keeps a reference to the analyzer, whose strata, profiles and weight and uplift routines
    ''' every calculation here uses.
    ''' </summary>
    Public Sub New(ByRef Parent As StabilityAnalyzer)
        Analyzer = Parent
    End Sub
    ''' <summary>
    ''' Validates the two endpoints, builds the failure line, finds MaxDistance, and fills the
    ''' sample lists. Any exception is traced and turned into a False return, never rethrown.
    ''' </summary>
    Public Function Initialize() As Boolean
        Try
            Dim idist As Integer
            Dim DistanceFromSurface As Double
            Dim pt As Point
            Dim FailureSurfaceLine As Polyline
            Dim OnProfile As Boolean
            Dim X As Double
            Analyzed = False 'Initialize failure surface for new analysis request
            OnStratumBoundary = True
            pt = New Point(ActiveWedgeStartDistance, AssumedFailureSurfaceElevation)
            'Determine if active wedge is at boundary of stratum
            OnProfile = Calc.CalculateVerticalDistance(pt, Analyzer.Profiles.Item(StratumToCheck), DistanceFromSurface)
            ' Only the size of the vertical gap matters. A point within 0.1 of the boundary
            ' profile counts as lying on it, and either endpoint farther away clears the flag for
            ' the whole surface.
            DistanceFromSurface = Math.Abs(DistanceFromSurface)
            If DistanceFromSurface >= 0.1 Then
                OnStratumBoundary = False
            End If
            'Determine if passive wedge is at boundary of stratum
            pt = New Point(AssumedCriticalPassiveWedgeDistance, AssumedFailureSurfaceElevation2)
            OnProfile = Calc.CalculateVerticalDistance(pt, Analyzer.Profiles.Item(StratumToCheck), DistanceFromSurface)
            DistanceFromSurface = Math.Abs(DistanceFromSurface)
            If DistanceFromSurface >= 0.1 Then
                OnStratumBoundary = False
            End If
            ' With both ends on the boundary of the last stratum there is no stratum below to
            ' supply strength, so the surface is rejected.
            If StratumToCheck = Analyzer.Strata.Count And OnStratumBoundary = True Then
                Throw New Exception("Cannot have failure surface on bottom of last stratum.")
            End If
            ' X must be negative. For example, AW=10, E1=100 and PW=50, E2=90 give X=-40,
            ' Slope=(100-90)/(-40)=-0.25 and Intercept=100-(-0.25*10)=102.5. At x=50 this gives
            ' -12.5+102.5=90, the passive elevation.
            X = ActiveWedgeStartDistance - AssumedCriticalPassiveWedgeDistance
            If X >= 0.0# Then
                Throw New Exception(String.Format("Invalid Active and Passive Wedge Distances: AW={0} PW={1}", ActiveWedgeStartDistance, AssumedCriticalPassiveWedgeDistance))
            End If
            Slope = (AssumedFailureSurfaceElevation - AssumedFailureSurfaceElevation2) / (X)
            Intercept = AssumedFailureSurfaceElevation - Slope * ActiveWedgeStartDistance
            ' Works on a copy so that the samples inserted below do not change the analyzer's own
            ' list.
            Distances = CType(Analyzer.Distances.Clone, ArrayList)
            Dim pt1 As New Point(ActiveWedgeStartDistance, AssumedFailureSurfaceElevation)
            ' The far point at x=10000 extends the line well past the passive point, so its exit
            ' through the ground can be found.
            Dim pt2 As New Point(10000.0#, Slope * 10000.0# + Intercept)
            FailureSurfaceLine = New Polyline(pt1, pt2)
            Dim IP As Point
            ' -9999 is a "not found" marker; the test below treats anything under -9990 as unset.
            MaxDistance = -9999.0#
            Dim Stratum1 As Stratum
            Stratum1 = CType(Analyzer.Strata(0), Stratum)
            Dim Profile1 As Profile
            Dim temppt1, temppt2 As Point
            Dim TempLine As Polyline
            ' When the top stratum is water, its lower profile (the water bottom) is the ground
            ' the line must exit through.
            If Stratum1.IsWater Then
                Profile1 = Stratum1.LowerProfile
            Else
                Profile1 = Stratum1.UpperProfile
            End If
            Dim I1 As Integer
            For I1 = 0 To Profile1.Count - 2
                temppt1 = CType(Profile1.Item(I1), Point)
                temppt2 = CType(Profile1.Item(I1 + 1), Point)
                TempLine = New Polyline(temppt1, temppt2)
                IP = New Point()
                ' An intersection is kept when it lies on the last segment, or when the profile's
                ' next vertex or the one after lies below it. Otherwise the marker is restored and
                ' the search goes on to later segments.
                If Calc.GetIntersectionPoint(FailureSurfaceLine, TempLine, IP) Then
                    MaxDistance = IP.X
                    If I1 = Profile1.Count - 2 Then
                        Exit For
                    End If
                    If IP.Y > temppt2.Y Then
                        Exit For
                    Else
                        Dim temppt3 As Point = CType(Profile1.Item(I1 + 2), Point)
                        If IP.Y > temppt3.Y Then
                            Exit For
                        End If
                        MaxDistance = -9999.0#

                    End If
                End If
            Next I1
            ' With no accepted exit, the last vertex of the lower profile of the stratum above the
            ' surface bounds the surface instead.
            If MaxDistance < -9990.0# Then
                Dim profile2 As Profile
                profile2 = Analyzer.Strata.Item(StratumToCheck - 1).LowerProfile
                MaxDistance = profile2.Item(profile2.Count - 1).X
            End If
            ' Order matters: elevations come from Distances, and weights and uplift are then
            ' evaluated at those points.
            CalculateElevationArray()
            CalculateWeightsArray()
            CalculateUpliftArray()
            'Recalculate active wedge elevations to insure force is zero
            If Analyzer.ConsiderUplift = True Then
                Dim ElevationFixed As Boolean = False
                Dim pt1_, pt2_, pt3 As Point
                Do Until ElevationFixed = True
                    For idist = 0 To Distances.Count - 2
                        If Weights.Item(idist) > UpliftValues.Item(idist) And Weights.Item(idist + 1) > UpliftValues.Item(idist + 1) Then
                            Continue For
                        ElseIf Weights.Item(idist) < UpliftValues.Item(idist) And Weights.Item(idist + 1) < UpliftValues.Item(idist + 1) Then
                            Continue For
                        Else
                            pt1_ = New Point(Distances.Item(idist), Elevations.Item(idist))
                            pt2_ = New Point(Distances.Item(idist + 1), Elevations.Item(idist + 1))
                            pt3 = New Point()
                            If GetEquilibriumPoint(pt1_, pt2_, pt3) = True Then
                                ' pt3 lies between the two bracketing samples, so inserting at
                                ' idist + 1 keeps Distances ascending.
                                Distances.Insert(idist + 1, pt3.X)
                                CalculateElevationArray()
                                CalculateWeightsArray()
                                CalculateUpliftArray()
                                ElevationFixed = False
                                Continue Do
                            End If
                        End If
                    Next idist
                    ElevationFixed = True
                Loop
            End If
            ' Strengths come last because they read the final weights and uplift and may insert
            ' crossover samples of their own.
            CalculateStrengthArray()
            ' Critical wedge indices are reset for the new analysis and are not set anywhere in
            ' this class.
            CriticalActiveWedge = 0
            CriticalPassiveWedge = 0
            Initialize = True
        Catch ex As Exception
            ' The caller sees only False; the message goes to the trace listeners.
            ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
            Trace.WriteLine(ex.Message)
            Initialize = False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds every wedge: one active wedge at the start distance, then one passive wedge per
    ''' PassiveWedgeLocations entry. It needs Slope, Intercept and MaxDistance from Initialize.
    ''' </summary>
    Public Sub CreateFailureSurfaces()
        ActiveWedgeSurfaces.Clear()
        PassiveWedgeSurfaces.Clear()
        CreateActiveWedgeSurface(ActiveWedgeStartDistance)
        CreatePassiveWedgeSurfaces()
    End Sub
    ''' <summary>
    ''' Bisects along the straight segment between two points for where weight equals the greater
    ''' uplift, to within 0.1. Both X and Y are averaged, so each trial stays on the segment. If
    ''' both ends lie on the same side, including a tie at both, it returns False.
    ''' </summary>
    Public Function GetEquilibriumPoint(ByVal StartPt As Point, ByVal EndPt As Point, ByRef EquilibriumPoint As Point) As Boolean
        Dim temppt1, temppt2, v As Point
        Dim found As Boolean
        temppt1 = StartPt.Clone
        temppt2 = EndPt.Clone
        Dim lu, ru As Double
        lu = 0.0#
        ru = 0.0#
        Dim V_u, L_w, R_w, V_w As Double
        V_u = 0.0#
        L_w = 0.0#
        R_w = 0.0#
        V_w = 0.0#
        ' The uplift is the larger of two profiles, as CalculateUpliftArray stores it.
        lu = GreatestUpliftAtPoint(temppt1)
        L_w = Analyzer.CalculateWeightAtPoint(temppt1)
        ru = GreatestUpliftAtPoint(temppt2)
        R_w = Analyzer.CalculateWeightAtPoint(temppt2)
        If (L_w >= lu And R_w >= ru) Or (L_w <= lu And R_w <= ru) Then
            'There is no Equilibrium point in between these two distances
            GetEquilibriumPoint = False
            Exit Function
        End If
        found = False
        Do Until found = True
            v = New Point(((temppt1.X + temppt2.X) / 2.0#), ((temppt1.Y + temppt2.Y) / 2.0#))
            ' Stops with False once Point.Equal reports the midpoint matches an end, so bisection
            ' cannot loop on a bracket that no longer shrinks.
            If v.Equal(temppt1) Or v.Equal(temppt2) Then
                GetEquilibriumPoint = False
                Exit Function
            End If
            V_u = GreatestUpliftAtPoint(v)
            V_w = Analyzer.CalculateWeightAtPoint(v)
            ' Example: left end W=100, U=90 (+10), right end W=80, U=90 (-10); a midpoint with
            ' W=90, U=90.05 differs by 0.05 and is accepted.
            If Abs(V_w - V_u) < 0.1 Then
                found = True
                EquilibriumPoint = v.Clone
                GetEquilibriumPoint = found
                Exit Function
            End If
            ' Keeps the half whose ends still differ in sign: a midpoint on the same side as the
            ' left end replaces the left end, otherwise it replaces the right.
            If (L_w > lu And V_w > V_u) Or (L_w < lu And V_w < V_u) Then
                temppt1 = v.Clone
                lu = V_u
                L_w = V_w
            Else
                temppt2 = v.Clone
                ru = V_u
                R_w = V_w
            End If
        Loop
        GetEquilibriumPoint = found
    End Function
    ''' <summary>
    ''' SelectorPair holds 1-based piezometric profile numbers, hence the -1: the stratum's lower
    ''' profile, or the upper one of the stratum below where that gives more uplift.
    ''' </summary>
    Private Function GreatestUpliftAtPoint(ByVal Pt As Point) As Double
        GreatestUpliftAtPoint = Analyzer.CalculateUpliftAtPoint(Pt, Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck - 1).SelectorPair(1) - 1))
        ' Only when a stratum exists below is the upper piezometric profile of that stratum also
        ' tried; otherwise the first value stands.
        If StratumToCheck < Analyzer.NumberOfStrata Then GreatestUpliftAtPoint = Max(GreatestUpliftAtPoint, Analyzer.CalculateUpliftAtPoint(Pt, Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck).SelectorPair(0) - 1)))
    End Function
    ''' <summary>
    ''' Gives two candidate strengths at one point, each as (weight - uplift) * tan(friction angle)
    ''' + cohesion. Example: W=1000, U=400, phi=30 degrees (tan 0.577) and c=200 give
    ''' 600*0.577+200=546.4. Strata.Item(StratumID) must exist, so this needs a stratum below.
    ''' </summary>
    Public Sub CalculateStrengthsAtPoint(ByVal StratumID As Integer, ByVal Pt As Point, ByRef CurrentStratStrength As Double, ByRef NextStratStrength As Double)
        Dim ST1 As Stratum = CType(Analyzer.Strata.Item(StratumID - 1), Stratum)
        Dim ST2 As Stratum = CType(Analyzer.Strata.Item(StratumID), Stratum)
        Dim U As Double = 0.0#
        Dim U1 As Double = 0.0#
        Dim U2 As Double = 0.0#
        Dim W As Double
        ' With uplift off, U and U2 stay 0 and both strengths use the full weight.
        If Analyzer.ConsiderUplift = True Then
            Dim pft1, pft2 As Profile
            pft1 = Analyzer.PiezometricProfiles.Item(ST1.SelectorPair(1) - 1)
            U1 = Analyzer.CalculateUpliftAtPoint(Pt, pft1)
            pft2 = Analyzer.PiezometricProfiles.Item(ST2.SelectorPair(0) - 1)
            U2 = Analyzer.CalculateUpliftAtPoint(Pt, pft2)
            'Uplift is the maximum uplift value
            If U1 > U2 Then
                U = U1
            Else
                U = U2
            End If
        End If
        W = Analyzer.CalculateWeightAtPoint(Pt)
        'Get stratum friction and cohesion from stratum 1
        CurrentStratStrength = (W - U) * Math.Tan(ST1.SoilFrictionAngleR) + ST1.GetCohesionAtBottom(Pt.X)
        ' The lower stratum's strength subtracts only the uplift from its own upper piezometric
        ' profile, not the maximum used above.
        NextStratStrength = (W - U2) * Math.Tan(ST2.SoilFrictionAngleR) + ST2.GetCohesionAtTop(Pt.X)
    End Sub
    ''' <summary>
    ''' Bisects between samples iDist-1 and iDist for where the upper stratum's bottom strength
    ''' equals the lower stratum's top strength. On success it inserts the new sample into all five
    ''' lists at iDist.
    ''' </summary>
    Public Function GetCrossoverPoint_0(ByVal iDist As Integer, ByRef CrossOverPoint As Point) As Boolean
        Dim V As Point
        Dim f1, f2, f3 As Double
        Dim s1, s2, s3 As Double
        Dim StartPt, EndPt As Point
        ' Elevations are recomputed from the line rather than read from Elevations.
        StartPt = New Point(Distances.Item(iDist - 1), CalculateElevationAtDistance(Distances.Item(iDist - 1)))
        EndPt = New Point(Distances.Item(iDist), CalculateElevationAtDistance(Distances.Item(iDist)))
        If StartPt.Equal(EndPt) = True Then
            GetCrossoverPoint_0 = False
            Exit Function
        End If
        Dim Pft11 As New Profile
        Dim Pft21 As New Profile
        Dim ST1 As Stratum
        Dim ST2 As Stratum
        ST1 = CType(Analyzer.Strata.Item(StratumToCheck - 1), Stratum)
        ST2 = CType(Analyzer.Strata.Item(StratumToCheck), Stratum)
        Dim U11, U21, W1 As Double
        U11 = 0.0#
        U21 = 0.0#
        W1 = 0.0#
        Dim U1, W2, W As Double
        U1 = 0.0#
        W2 = 0.0#
        W = 0.0#
        Dim a1, a2 As Double
        a1 = 0.0#
        a2 = 0.0#
        ' a1 is the larger uplift at the start point, while U21 alone is reused for the lower
        ' stratum's strength.
        If Analyzer.ConsiderUplift = True Then
            Pft11 = Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck - 1).SelectorPair(1) - 1)
            Pft21 = Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck).SelectorPair(0) - 1)
            U11 = Analyzer.CalculateUpliftAtPoint(StartPt, Pft11)
            U21 = Analyzer.CalculateUpliftAtPoint(StartPt, Pft21)
            If U11 > U21 Then
                a1 = U11
            Else
                a1 = U21
            End If
        End If
        W1 = Analyzer.CalculateWeightAtPoint(StartPt)
        s1 = (W1 - a1) * Math.Tan(ST1.SoilFrictionAngleR) + ST1.GetCohesionAtBottom(StartPt.X)
        s2 = (W1 - U21) * Math.Tan(ST2.SoilFrictionAngleR) + ST2.GetCohesionAtTop(StartPt.X)
        Dim U12, U22 As Double
        U12 = 0.0#
        U22 = 0.0#
        If Analyzer.ConsiderUplift = True Then
            U12 = Analyzer.CalculateUpliftAtPoint(EndPt, Pft11)
            U22 = Analyzer.CalculateUpliftAtPoint(EndPt, Pft21)
            If U12 > U22 Then
                a2 = U12
            Else
                a2 = U22
            End If
        End If
        W2 = Analyzer.CalculateWeightAtPoint(EndPt)
        f1 = (W2 - a2) * Math.Tan(ST1.SoilFrictionAngleR) + ST1.GetCohesionAtBottom(EndPt.X)
        f2 = (W2 - U22) * Math.Tan(ST2.SoilFrictionAngleR) + ST2.GetCohesionAtTop(EndPt.X)


        ' No change in which stratum is weaker across the interval means no crossover to find.
        If s1 >= s2 And f1 >= f2 Then
            GetCrossoverPoint_0 = False
            Exit Function

        ElseIf s1 <= s2 And f1 <= f2 Then
            GetCrossoverPoint_0 = False
            Exit Function

        Else
            Dim found As Boolean = False
            found = False
            Do Until found = True
                V = New Point(((StartPt.X + EndPt.X) / 2.0#), ((StartPt.Y + EndPt.Y) / 2.0#))
                U1 = 0.0#
                U11 = 0.0#
                U21 = 0.0#
                If Analyzer.ConsiderUplift = True Then
                    U11 = Analyzer.CalculateUpliftAtPoint(V, Pft11)
                    U21 = Analyzer.CalculateUpliftAtPoint(V, Pft21)
                    If U11 > U21 Then
                        U1 = U11
                    Else
                        U1 = U21
                    End If
                End If
                W = Analyzer.CalculateWeightAtPoint(V)
                s3 = (W - U1) * Math.Tan(ST1.SoilFrictionAngleR) + ST1.GetCohesionAtBottom(V.X)
                f3 = (W - U21) * Math.Tan(ST2.SoilFrictionAngleR) + ST2.GetCohesionAtTop(V.X)
                ' Within 0.1 the two strengths are treated as equal and the midpoint becomes the
                ' new sample.
                If Abs(s3 - f3) < 0.1 Then
                    found = True
                    CrossOverPoint = V.Clone
                    Distances.Insert(iDist, V.X)
                    Elevations.Insert(iDist, V.Y)
                    Weights.Insert(iDist, Analyzer.CalculateWeightAtPoint(V))
                    If Analyzer.ConsiderUplift = True Then
                        UpliftValues.Insert(iDist, Analyzer.CalculateUpliftAtPoint(V, Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck - 1).SelectorPair(1) - 1)))
                    Else
                        ' With uplift off every entry is 0, so appending a 0 leaves the same list
                        ' that an insert at iDist would.
                        UpliftValues.Add(0.0#)

                    End If
                    Dim ss2 As New SoilStrength
                    ss2.CurrentStrataStrength = s3
                    ss2.NextStrataStrength = f3
                    ss2.EffectiveStrength = s3
                    ss2.StrengthUsedCurrent = True
                    ss2.CrossOver = True
                    EffectiveStrengths.Insert(iDist, ss2)

                    Exit Do
                End If
                ' Moves whichever end has the same ordering of the two strengths as the midpoint,
                ' so the bracket keeps the sign change.
                If (s1 > s2 And s3 > f3) Or (s1 < s2 And s3 < f3) Then
                    StartPt = V.Clone
                    a1 = U1
                    W1 = W
                    s1 = s3
                    s2 = f3

                Else
                    EndPt = V.Clone
                    a2 = U1
                    W2 = W
                    f1 = s3
                    f2 = f3
                End If
            Loop
            GetCrossoverPoint_0 = found
        End If

    End Function

    ''' <summary>
    ''' Same search as GetCrossoverPoint_0, but every strength comes from CalculateStrengthsAtPoint.
    ''' CalculateStrengthArray calls it for each interval where the governing stratum switches. A
    ''' True result means one sample was inserted at iDist in every list.
    ''' </summary>
    Public Function GetCrossoverPoint(ByVal iDist As Integer, ByRef CrossOverPoint As Point) As Boolean
        Dim V As Point
        Dim CS1, CS2, CS3, NS1, NS2, NS3 As Double
        Dim StartPt, EndPt As Point
        StartPt = New Point(Distances.Item(iDist - 1), CalculateElevationAtDistance(Distances.Item(iDist - 1)))
        EndPt = New Point(Distances.Item(iDist), CalculateElevationAtDistance(Distances.Item(iDist)))
        If StartPt.Equal(EndPt) = True Then
            GetCrossoverPoint = False
            Exit Function
        End If
        CalculateStrengthsAtPoint(StratumToCheck, StartPt, CS1, NS1)
        CalculateStrengthsAtPoint(StratumToCheck, EndPt, CS2, NS2)


        ' Example: CS1=500, NS1=600 (current stratum weaker) and CS2=700, NS2=650 (next stratum
        ' weaker) bracket a crossover; equal orderings at both ends return False.
        If CS1 >= NS1 And CS2 >= NS2 Then
            GetCrossoverPoint = False
            Exit Function
        ElseIf CS1 <= NS1 And CS2 <= NS2 Then
            GetCrossoverPoint = False
            Exit Function
        Else
            Dim found As Boolean = False
            found = False
            Do Until found = True
                V = New Point(((StartPt.X + EndPt.X) / 2.0#), ((StartPt.Y + EndPt.Y) / 2.0#))
                CalculateStrengthsAtPoint(StratumToCheck, V, CS3, NS3)
                If Abs(CS3 - NS3) < 0.1 Then
                    found = True
                    CrossOverPoint = V.Clone
                    Distances.Insert(iDist, V.X)
                    Elevations.Insert(iDist, V.Y)
                    Weights.Insert(iDist, Analyzer.CalculateWeightAtPoint(V))
                    If Analyzer.ConsiderUplift = True Then
                        UpliftValues.Insert(iDist, Analyzer.CalculateUpliftAtPoint(V, Analyzer.PiezometricProfiles.Item(Analyzer.Strata.Item(StratumToCheck - 1).SelectorPair(1) - 1)))
                    Else
                        UpliftValues.Add(0.0#)

                    End If
                    Dim ss2 As New SoilStrength
                    ss2.CurrentStrataStrength = CS3
                    ' At the accepted point the two strengths are within 0.1, so CS3 is recorded
                    ' for both.
                    ss2.NextStrataStrength = CS3
                    ss2.EffectiveStrength = CS3
                    ss2.StrengthUsedCurrent = True
                    ss2.CrossOver = True
                    EffectiveStrengths.Insert(iDist, ss2)

                    Exit Do
                End If
                If (CS1 > NS1 And CS3 > NS3) Or (CS1 < NS1 And CS3 < NS3) Then
                    StartPt = V.Clone
                    CS1 = CS3
                    NS1 = NS3

                Else
                    EndPt = V.Clone
                    CS2 = CS3
                    NS2 = NS3
                End If
                ' Gives up when the bracket collapses to a single point without meeting the 0.1
                ' tolerance.
                If StartPt.Equal(EndPt) = True Then
                    GetCrossoverPoint = False
                    Exit Function

                End If
            Loop
            GetCrossoverPoint = found

        End If

    End Function
    ''' <summary>
    ''' Requires Elevations to be filled for every entry of Distances first.
    ''' </summary>
    Public Sub CalculateWeightsArray()
        Weights.Clear()
        Dim i As Integer
        Dim pt As Point
        For i = 0 To Distances.Count - 1
            pt = New Point(Distances.Item(i), Elevations.Item(i))
            Weights.Add(Analyzer.CalculateWeightAtPoint(pt))
        Next i
    End Sub
    ''' <summary>
    ''' Each entry is the larger of the uplift from the upper stratum's lower piezometric profile
    ''' and, when a stratum exists below, from that stratum's upper one.
    ''' </summary>
    Public Sub CalculateUpliftArray()
        UpliftValues.Clear()
        If Analyzer.ConsiderUplift = True Then
            Dim i As Integer
            Dim i1, i2 As Integer
            Dim pft1, pft2 As Profile
            Dim pt As Point
            Dim U1, U2, U_values As Double
            i1 = Analyzer.Strata.Item(StratumToCheck - 1).SelectorPair(1) - 1
            pft1 = Analyzer.PiezometricProfiles.Item(i1)
            ' -999 marks "no stratum below"; the empty pft2 is then never evaluated.
            i2 = -999
            pft2 = New Profile
            If StratumToCheck < Analyzer.NumberOfStrata Then
                i2 = Analyzer.Strata.Item(StratumToCheck).SelectorPair(0) - 1
                pft2 = Analyzer.PiezometricProfiles.Item(i2)
            End If
            'Must find greatest uplift possible at the given point
            For i = 0 To Distances.Count - 1
                pt = New Point(Distances.Item(i), Elevations.Item(i))
                U1 = Analyzer.CalculateUpliftAtPoint(pt, pft1)
                U2 = 0.0#
                If i2 > -999 Then
                    U2 = Analyzer.CalculateUpliftAtPoint(pt, pft2)
                End If
                U_values = U1
                If U2 > U_values Then
                    U_values = U2
                End If
                UpliftValues.Add(U_values)
            Next i
        Else
            ' With uplift off the list still gets one zero per distance, so it stays aligned with
            ' the others.
            For i As Integer = 0 To Distances.Count - 1
                UpliftValues.Add(0.0#)
            Next i
        End If
    End Sub

    Public Sub CalculateElevationArray()
        Dim i As Integer
        Elevations.Clear()
        For i = 0 To Distances.Count - 1
            Elevations.Add(CalculateElevationAtDistance(Distances.Item(i)))
        Next
    End Sub
    ''' <summary>
    ''' Evaluates the infinite line, so distances beyond either endpoint are extrapolated, not
    ''' clamped. The ByRef argument is only read.
    ''' </summary>
    Public Function CalculateElevationAtDistance(ByRef Distance As Double) As Double
        Dim R As Double
        R = Slope * Distance + Intercept
        CalculateElevationAtDistance = R
    End Function
    ''' <summary>
    ''' Clamped alternative: outside the two endpoint distances it returns the nearer endpoint's
    ''' elevation, and between them it interpolates linearly. Example: start 10 at 100, passive 50
    ''' at 90, Distance 30 gives t=0.5 and R=95.
    ''' </summary>
    Public Function CalculateElevationAtDistance_0(ByRef Distance As Double) As Double
        Dim R, t As Double
        If Distance <= ActiveWedgeStartDistance Then
            R = AssumedFailureSurfaceElevation
        ElseIf Distance >= AssumedCriticalPassiveWedgeDistance Then
            R = AssumedFailureSurfaceElevation2
        Else
            t = (Distance - ActiveWedgeStartDistance) / (AssumedCriticalPassiveWedgeDistance - ActiveWedgeStartDistance)
            R = (AssumedFailureSurfaceElevation + (AssumedFailureSurfaceElevation2 - AssumedFailureSurfaceElevation) * t)

        End If
        CalculateElevationAtDistance_0 = R
    End Function
    ''' <summary>
    ''' For each sample it picks the weaker of the bottom strength of the stratum above and the top
    ''' strength of the stratum below, then inserts crossover samples where the choice switches.
    ''' Effective weight (weight - uplift) is floored at 0.
    ''' </summary>
    Public Sub CalculateStrengthArray()
        EffectiveStrengths.Clear()
        Dim StratumBelowFailureSurfaceExists As Boolean
        StratumBelowFailureSurfaceExists = True
        Dim ST1 As Stratum

        ST1 = CType(Analyzer.Strata.Item(StratumToCheck - 1), Stratum)
        Dim ST2 As Stratum
        ' StratumToCheck is 1-based, so it is at most Count - 1 only when a stratum lies below.
        If StratumToCheck <= Analyzer.Strata.Count - 1 Then
            ST2 = CType(Analyzer.Strata.Item(StratumToCheck), Stratum)
        Else
            ST2 = Nothing
            StratumBelowFailureSurfaceExists = False
        End If
        Dim I As Integer = 0
        Dim CrossOverPt As Point
        Dim VectorEnds As Integer
        Dim W, S1, farray, Distance, S2 As Double
        Dim a As Point
        Dim S22 As Double = 0.0#
        Dim StrengthUsedCurrent As Boolean
        For I = 0 To Distances.Count - 1
            W = Weights.Item(I) - UpliftValues.Item(I)
            If W < 0.0# Then W = 0.0#

            a = New Point(Distances.Item(I), Elevations.Item(I))
            OnStratumBoundary = True
            ' Same 0.1 boundary test as in Initialize, now applied at each sample.
            Calc.CalculateVerticalDistance(a, Analyzer.Profiles.Item(StratumToCheck), Distance)
            Distance = Math.Abs(Distance)
            If Distance >= 0.1 Then
                OnStratumBoundary = False
            End If

            If OnStratumBoundary = True Then
                S1 = W * Math.Tan(ST1.SoilFrictionAngleR) + ST1.GetCohesionAtBottom(CType(Distances.Item(I), Double))
            ElseIf ST1.GetCohesionAtPoint(CType(Distances.Item(I), Double), CType(Elevations.Item(I), Double), S22) = True Then
                S1 = W * Math.Tan(ST1.SoilFrictionAngleR) + S22
            Else
                S1 = 999999.0#
            End If
            ' The lower stratum contributes only when the sample sits on its top boundary;
            ' otherwise the 999999 marker keeps S1 as the minimum.
            If OnStratumBoundary = True And StratumBelowFailureSurfaceExists = True Then
                S2 = Weights.Item(I) - UpliftValues.Item(I)
                If S2 < 0.0# Then S2 = 0.0#
                S2 = S2 * Math.Tan(ST2.SoilFrictionAngleR) + ST2.GetCohesionAtTop(CType(Distances.Item(I), Double))
            Else
                S2 = 999999.0#
            End If
            ' Ties go to the current stratum.
            If S1 <= S2 Then
                StrengthUsedCurrent = True
                farray = S1
            Else
                StrengthUsedCurrent = False
                farray = S2
            End If
            Dim ss As New SoilStrength
            ss.CurrentStrataStrength = S1
            ss.NextStrataStrength = S2
            ss.EffectiveStrength = farray
            ss.StrengthUsedCurrent = StrengthUsedCurrent
            ss.CrossOver = False
            EffectiveStrengths.Add(ss)
        Next I
        If StratumBelowFailureSurfaceExists = False Then
            Exit Sub
        End If
        'Determine crossover points and adjust strenghts
        I = 1
        VectorEnds = Distances.Count
        Do While I < VectorEnds
            ' Pairs where either sample has equal strengths, where both pick the same stratum, or
            ' where either holds the 999999 marker need no crossover.
            If EffectiveStrengths(I - 1).CurrentStrataStrength = EffectiveStrengths(I - 1).NextStrataStrength Then
                I = I + 1
            Else
                If EffectiveStrengths(I).CurrentStrataStrength = EffectiveStrengths(I).NextStrataStrength Then
                    I = I + 1
                Else
                    If EffectiveStrengths(I - 1).StrengthUsedCurrent = EffectiveStrengths(I).StrengthUsedCurrent Then
                        I = I + 1
                    Else
                        If EffectiveStrengths(I - 1).NextStrataStrength > 999990.0# Or EffectiveStrengths(I).NextStrataStrength > 999990.0# Then
                            I = I + 1
                        Else
                            CrossOverPt = New Point
                            If GetCrossoverPoint(I, CrossOverPt) = True Then
                                VectorEnds = VectorEnds + 1
                                I = I + 1
                            Else
                                Dim msg As String = String.Format("Could not find crossover point: Stratum={0}, between X={1} and X={2}.", StratumToCheck, Distances.Item(I - 1), Distances.Item(I))
                                ts.TraceEvent(TraceEventType.Information, 1, msg)
                                Trace.WriteLine(msg)
                            End If
                            I = I + 1
                        End If
                    End If
                End If
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Returns the effective strength at any distance by linear interpolation between samples,
    ''' clamping outside the sampled range. Example: strengths 400 at 10 and 600 at 20 give factor
    ''' 0.25 and 450 at 12.5.
    ''' </summary>
    Public Function GetEffectiveStrengthAtDistance(ByVal Dist As Double) As Double
        Dim InRangeFactor As Double

        If Dist <= Distances.Item(0) Then
            GetEffectiveStrengthAtDistance = EffectiveStrengths.Item(0).EffectiveStrength
            Exit Function
        End If
        Dim n As Integer = Distances.Count - 1
        If Dist >= Distances.Item(n) Then
            GetEffectiveStrengthAtDistance = EffectiveStrengths.Item(n).EffectiveStrength
            Exit Function
        End If
        ' Exact boxed-Double equality: only a distance stored in the list matches here.
        If Distances.Contains(Dist) = True Then
            GetEffectiveStrengthAtDistance = EffectiveStrengths.Item(Distances.IndexOf(Dist)).EffectiveStrength
            Exit Function
        End If
        Dim l As Integer = Distances.Count - 1
        Dim i As Integer = 0
        ' Dist is below the last distance here, so the first test fails at some i no greater than
        ' l and the loop stops.
        Do While (Dist > Distances.Item(i)) And (i <= l)
            i = i + 1
        Loop
        If i > l Then
            GetEffectiveStrengthAtDistance = EffectiveStrengths.Item(l).EffectiveStrength
            Exit Function
        End If
        InRangeFactor = (Dist - Distances.Item(i - 1)) / (Distances.Item(i) - Distances.Item(i - 1))
        GetEffectiveStrengthAtDistance = EffectiveStrengths(i - 1).EffectiveStrength + (EffectiveStrengths(i).EffectiveStrength - EffectiveStrengths(i - 1).EffectiveStrength) * InRangeFactor
    End Function
    ''' <summary>
    ''' Both one-argument overloads place the wedge's starting point on the failure line at Dist.
    ''' </summary>
    Public Function CreateActiveWedgeSurface(ByVal Dist As Double) As Integer
        Dim Elev As Double = Slope * Dist + Intercept
        CreateActiveWedgeSurface = Me.CreateActiveWedgeSurface(Dist, Elev)
    End Function
    Public Function CreatePassiveWedgeSurface(ByVal Dist As Double) As Integer
        Dim Elev As Double = Slope * Dist + Intercept
        CreatePassiveWedgeSurface = Me.CreatePassiveWedgeSurface(Dist, Elev)
    End Function
    ''' <summary>
    ''' From the start point it steps upward, casting a ray at 135 degrees minus half the friction
    ''' angle of stratum i (for phi=30, 120 degrees) at profiles j = i down to 0. It records each
    ''' hit with its profile index and continues from the stratum above the hit. It returns the new
    ''' surface's index or throws if nothing was hit.
    ''' </summary>
    Public Function CreateActiveWedgeSurface(ByVal Dist As Double, ByVal Elev As Double) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim EntryAngle As Double
        Dim temppt As New SurfacePoint
        Dim pl As New Polyline
        temppt.X = Dist
        temppt.Y = Elev
        temppt.ProfileID = StratumToCheck
        pl.Add(temppt)
        i = StratumToCheck - 1
        Do While i >= 0
            For j = i To 0 Step -1
                EntryAngle = (135.0# - Analyzer.Strata.Item(i).SoilFrictionAngle / 2.0#) * DegreesToRadians
                Dim temppt2 As New SurfacePoint
                Dim x As Boolean = Calc.GetSurfaceIntersectionPoint(EntryAngle, temppt, CType(Analyzer.Profiles.Item(j), Polyline), k, temppt2)
                If x = True Then 'Reached the failure surface
                    temppt = temppt2.Clone
                    temppt.ProfileID = j
                    pl.Add(temppt)
                    Exit For
                End If
            Next
            ' After a full For loop with no hit, j ends at -1, so i becomes -2 and the walk stops.
            i = j - 1
        Loop
        If pl.Count > 1 Then
            Me.ActiveWedgeSurfaces.Add(pl)
            CreateActiveWedgeSurface = ActiveWedgeSurfaces.Count - 1
        Else
            Dim msg As String = String.Format("CreateActiveWedgeSurface: Could not create active wedge at X, Y = {0},{1}", Dist, Elev)
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Throw New Exception(msg)
        End If
    End Function
    ''' <summary>
    ''' Like the active wedge but with rays at 45 degrees minus half the friction angle (for phi=30,
    ''' 30 degrees). Each profile is cloned and reversed before the intersection search. Distances
    ''' past MaxDistance are rejected.
    ''' </summary>
    Public Function CreatePassiveWedgeSurface(ByVal Dist As Double, ByVal Elev As Double) As Integer
        Dim EntryAngle As Double
        Dim k As Integer
        Try
            If Dist > Me.MaxDistance Then
                Throw New Exception(String.Format("Cannot create passive wedge at X, Y = {0}, {1}.", Dist, Elev))
            End If
            Dim pl As New Polyline()
            Dim temppt As New SurfacePoint()
            temppt.X = Dist
            temppt.Y = Elev
            temppt.ProfileID = Me.StratumToCheck
            pl.Add(temppt)
            Dim k1 As Integer
            k1 = StratumToCheck - 1

            ' On a miss, the first attempt extends the analyzer's profiles by 10 and retries the
            ' same strata. w is then 2, so a second consecutive miss takes the Else branch, where
            ' l1 is -1, making k1 = -2 and ending the walk.
            Dim w As Integer = 0 'Use to count the number of consecutive frames attempted without creating a wedge
            While k1 >= 0
                Dim found As Boolean = False
                Dim l1 As Integer = k1
                Do While (l1 >= 0)

                    'Calculate entrance angle
                    EntryAngle = (45.0# - Analyzer.Strata.Item(k1).SoilFrictionAngle / 2.0#) * DegreesToRadians
                    Dim tempPoint2 As New SurfacePoint()
                    Dim x1 As Boolean
                    Dim Polyline1 As Polyline
                    Polyline1 = CType(Analyzer.Profiles.Item(l1), Polyline).Clone
                    Polyline1.Reverse()
                    x1 = Calc.GetSurfaceIntersectionPoint(EntryAngle, temppt, Polyline1, k, tempPoint2)
                    If x1 = True Then 'Reached the failure surface
                        temppt = tempPoint2.Clone
                        temppt.ProfileID = l1
                        pl.Add(temppt)
                        found = True
                        k1 = l1 - 1
                        w = 0
                        Exit Do
                    End If
                    l1 = l1 - 1
                Loop
                If found = False Then
                    If w < 1 Then
                        w = w + 1
                        Analyzer.ExtendProfiles(10.0#)
                        w = w + 1
                    Else
                        k1 = l1 - 1
                        w = 0
                    End If
                End If

            End While
            If pl.Count > 1 Then
                Me.PassiveWedgeSurfaces.Add(pl)
                CreatePassiveWedgeSurface = PassiveWedgeSurfaces.Count - 1
            Else
                Throw New Exception(String.Format("CreatePassiveWedgeSurface: Could not create passive wedge at X, Y = {0},{1}", Dist, Elev))
            End If

        Catch ex As Exception
            ts.TraceEvent(TraceEventType.Information, 1, "CreatePassiveWedgeSurface: " & ex.Message)
            Trace.WriteLine("CreatePassiveWedgeSurface: " & ex.Message)
            ' Errors are logged with the method name and rethrown to the caller.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Cleared first, so surface i corresponds to PassiveWedgeLocations(i) unless an exception
    ''' stops the loop.
    ''' </summary>
    Public Sub CreatePassiveWedgeSurfaces()
        Dim iloc As Integer
        PassiveWedgeSurfaces.Clear()
        For iloc = 0 To PassiveWedgeLocations.Count - 1
            CreatePassiveWedgeSurface(PassiveWedgeLocations(iloc))
        Next iloc
    End Sub
    ''' <summary>
    ''' Sums, over each segment of the active polyline, the weight between its two points times
    ''' tan(45 degrees + phi/2). The stratum is taken from the lower point's ProfileID. Example:
    ''' phi=30 gives tan 60 = 1.732, so W=500 contributes 866.
    ''' </summary>
    Public Function CalculateActiveWedgeForce(ByRef ActiveWedgeIndex As Integer) As Double
        Dim Ft, farray As Double
        Dim iProfile As Integer
        Dim DipAngle1 As Double
        Ft = 0.0#
        Dim W As Double
        For i As Integer = 1 To ActiveWedgeSurfaces(ActiveWedgeIndex).count - 1
            iProfile = ActiveWedgeSurfaces(ActiveWedgeIndex).item(i - 1).ProfileID - 1
            W = Analyzer.CalculateWeight(Distances, iProfile, ActiveWedgeSurfaces(ActiveWedgeIndex).item(i), ActiveWedgeSurfaces(ActiveWedgeIndex).item(i - 1))
            DipAngle1 = PI / 4.0# + Analyzer.Strata.Item(iProfile).SoilFrictionAngleR / 2.0#
            farray = W * Math.Tan(DipAngle1)
            Ft = Ft + farray
        Next i
        CalculateActiveWedgeForce = Ft
    End Function
    ''' <summary>
    ''' Same sum for a passive polyline using tan(45 degrees - phi/2). For phi=30 that is tan 30 =
    ''' 0.577, so W=500 adds 288.7; totals under 0.0001 become 0.
    ''' </summary>
    Public Function CalculatePassiveWedgeForce(ByVal PassiveWedgeIndex As Integer) As Double
        Dim Ft As Double
        Dim DipAngle, farray As Double
        Dim Profile1 As Integer
        Dim W As Double
        Ft = 0.0#
        Dim PassiveWedge As Polyline
        PassiveWedge = CType(Me.PassiveWedgeSurfaces.Item(PassiveWedgeIndex), Polyline)
        For k As Integer = 1 To PassiveWedge.Count - 1
            Profile1 = PassiveWedge.Item(k - 1).ProfileID - 1
            W = Analyzer.CalculateWeight(Distances, Profile1, CType(PassiveWedge.Item(k - 1), Point), PassiveWedge.Item(k))
            DipAngle = PI / 4.0# - Analyzer.Strata.Item(Profile1).SoilFrictionAngleR / 2.0#
            farray = (W * Math.Tan(DipAngle))
            Ft = Ft + farray
        Next
        If Abs(Ft) < 0.0001 Then Ft = 0.0#
        CalculatePassiveWedgeForce = Ft
    End Function
    ''' <summary>
    ''' Per segment it adds a frictional term 2*(W - uplift*sin(45 - phi/2))*tan(phi) and a cohesive
    ''' term 2*c*rise*tan(45 - phi/2), each floored at 0. Example cohesive term: c=200, rise 10,
    ''' phi=30 give 2*200*10*0.577 = 2309.
    ''' </summary>
    Public Function CalculateActiveWedgeResistance(ByVal ActiveWedgeIndex As Integer) As Double
        Dim R As Double
        Dim VerticalDistance As Double
        Dim ActiveWedge As Polyline
        ActiveWedge = CType(ActiveWedgeSurfaces(ActiveWedgeIndex), Polyline)
        Dim AngleRadians As Double
        Dim ProfileNumber As Integer
        Dim CohesiveR, FrictionalR As Double
        Dim UpliftForce, W As Double
        Dim Cohesion As Double
        Dim DipIndex, UpliftIndex As Integer
        Dim SurfaceIndex1, SurfaceIndex2 As Integer
        Dim UpliftDist As Double
        Dim ActiveWedgeSide As Polyline
        Dim TempPoint2 As Point
        Dim UpliftPressure1, UpliftPressure2 As Double
        Dim DiameterW As Double
        R = 0.0#
        For i As Integer = 1 To ActiveWedge.Count - 1
            ProfileNumber = ActiveWedge.Item(i - 1).ProfileID - 1
            AngleRadians = Me.Analyzer.Strata.Item(ProfileNumber).SoilFrictionAngleR

            DiameterW = PI / 4.0# - Me.Analyzer.Strata.Item(ProfileNumber).SoilFrictionAngleR / 2.0#
            FrictionalR = 0.0#
            ' A frictionless stratum (phi = 0) gets no frictional term at all.
            If AngleRadians > 0.0# Then
                UpliftForce = 0.0#
                If Analyzer.ConsiderUplift = True Then
                    UpliftIndex = Me.Analyzer.Strata.Item(ProfileNumber).SelectorPair(0) - 1
                    DipIndex = Me.Analyzer.Strata.Item(ProfileNumber).SelectorPair(1) - 1
                    'Make sure uplift force is calculated along interface of lower and upper strata surfaces
                    ActiveWedgeSide = New Polyline(ActiveWedge.Item(i - 1), ActiveWedge.Item(i))
                    TempPoint2 = New Point
                    ' Uplift length runs from the segment's lower point to where the segment
                    ' crosses the stratum's upper piezometric profile, or to the segment's upper
                    ' point if it does not cross. The two pressures are averaged over that length.
                    Dim newpt As Boolean = Calc.GetSurfaceIntersectionPoint(ActiveWedgeSide, CType(Me.Analyzer.PiezometricProfiles.Item(UpliftIndex), Polyline), SurfaceIndex1, SurfaceIndex2, TempPoint2)
                    If newpt = False Then TempPoint2 = CType(ActiveWedge.Item(i), Point)
                    UpliftPressure1 = Me.Analyzer.CalculateUpliftAtPoint(TempPoint2, Me.Analyzer.PiezometricProfiles.Item(UpliftIndex))
                    UpliftPressure2 = Me.Analyzer.CalculateUpliftAtPoint(CType(ActiveWedge.Item(i - 1), Point), Me.Analyzer.PiezometricProfiles.Item(DipIndex))
                    VerticalDistance = Calc.Distance(TempPoint2, CType(ActiveWedge.Item(i - 1), Point))
                    UpliftForce = (UpliftPressure1 + UpliftPressure2) / 2.0# * VerticalDistance

                End If
                W = Me.Analyzer.CalculateWeight(Distances, ProfileNumber, CType(ActiveWedge.Item(i), Point), ActiveWedge.Item(i - 1))
                FrictionalR = 2.0# * (W - UpliftForce * Math.Sin(DiameterW)) * Math.Tan(AngleRadians)
                If FrictionalR < 0.0# Then FrictionalR = 0.0#
            End If

            CohesiveR = 0.0#
            UpliftDist = ActiveWedge.Item(i).Y - ActiveWedge.Item(i - 1).Y

            Cohesion = Me.Analyzer.Strata.Item(ProfileNumber).GetAverageCohesionAtCenter(ActiveWedge.Item(i - 1).X, ActiveWedge.Item(i).X)
            CohesiveR = 2.0# * Cohesion * UpliftDist * Math.Tan(DiameterW)
            If CohesiveR < 0.0# Then CohesiveR = 0.0#
            R = R + FrictionalR + CohesiveR
        Next i
        CalculateActiveWedgeResistance = R
    End Function
    ''' <summary>
    ''' Mirrors the active resistance but reduces weight by uplift*cos(45 - phi/2) and uses tan(45 +
    ''' phi/2) for cohesion. Example: c=200, rise 10, phi=30 give 2*200*10*1.732 = 6928.
    ''' </summary>
    Public Function CalculatePassiveWedgeResistance(ByVal PassiveWedgeIndex As Integer) As Double

        Dim R As Double
        Dim VerticalDistance As Double
        Dim PassiveWedge As Polyline
        PassiveWedge = CType(Me.PassiveWedgeSurfaces.Item(PassiveWedgeIndex), Polyline)
        Dim AngleR As Double
        Dim ProfileNum As Integer
        Dim CohesiveR, FrictionalR As Double
        Dim W, MaxUpliftForce As Double
        Dim Cohesion As Double
        Dim fix, fup As Double
        Dim DipIndex, UpliftIndex As Integer
        Dim SurfaceIndex1, SurfaceIndex2 As Integer
        Dim UpliftDist As Double
        Dim PassiveWedgeSide As Polyline
        Dim TempPoint2 As Point
        Dim UpliftPressure1, UpliftPressure2 As Double

        R = 0.0#
        For i As Integer = 1 To PassiveWedge.Count - 1
            ProfileNum = PassiveWedge.Item(i - 1).ProfileID - 1
            AngleR = Me.Analyzer.Strata.Item(ProfileNum).SoilFrictionAngleR
            fup = PI / 4.0# - AngleR / 2.0#
            fix = PI / 4.0# + AngleR / 2.0#
            FrictionalR = 0.0#

            'Calculate the frictional resistance
            If AngleR > 0.0# Then
                MaxUpliftForce = 0.0#
                If Me.Analyzer.ConsiderUplift = True Then
                    UpliftIndex = Me.Analyzer.Strata.Item(ProfileNum).SelectorPair(0) - 1
                    DipIndex = Me.Analyzer.Strata.Item(ProfileNum).SelectorPair(1) - 1
                    'Make sure uplift force is calculated along interface of lower and upper strata surfaces
                    PassiveWedgeSide = New Polyline(PassiveWedge.Item(i - 1), PassiveWedge.Item(i))
                    TempPoint2 = New Point
                    Dim newpt As Boolean = Calc.GetSurfaceIntersectionPoint(PassiveWedgeSide, CType(Me.Analyzer.PiezometricProfiles.Item(UpliftIndex), Polyline), SurfaceIndex1, SurfaceIndex2, TempPoint2)
                    If newpt = False Then TempPoint2 = CType(PassiveWedge.Item(i), Point)
                    ' Here the upper piezometric profile is read at the segment's lower point and
                    ' the lower profile at the crossing point, the reverse of the active case.
                    UpliftPressure1 = Me.Analyzer.CalculateUpliftAtPoint(CType(PassiveWedge.Item(i - 1), Point), Me.Analyzer.PiezometricProfiles.Item(UpliftIndex))
                    UpliftPressure2 = Me.Analyzer.CalculateUpliftAtPoint(TempPoint2, Me.Analyzer.PiezometricProfiles.Item(DipIndex))
                    VerticalDistance = Calc.Distance(PassiveWedge.Item(i - 1), TempPoint2)
                    MaxUpliftForce = (UpliftPressure1 + UpliftPressure2) / 2.0# * VerticalDistance

                End If
                W = Me.Analyzer.CalculateWeight(Distances, ProfileNum, CType(PassiveWedge.Item(i - 1), Point), PassiveWedge.Item(i))
                FrictionalR = 2.0# * (W - MaxUpliftForce * Cos(fup)) * Math.Tan(AngleR)
                If FrictionalR < 0.0# Then FrictionalR = 0.0#

            End If

            'Calculate the cohesive resistance
            UpliftDist = PassiveWedge.Item(i).Y - PassiveWedge.Item(i - 1).Y
            Cohesion = Me.Analyzer.Strata.Item(ProfileNum).GetAverageCohesionAtCenter(PassiveWedge.Item(i).X, PassiveWedge.Item(i - 1).X)
            CohesiveR = 2.0# * Cohesion * UpliftDist * Math.Tan(fix)
            If CohesiveR < 0.0# Then CohesiveR = 0.0#
            R = R + FrictionalR + CohesiveR
        Next i
        ' Tiny totals are snapped to 0, as in the passive force.
        If Math.Abs(R) < 0.0001 Then R = 0.0#
        CalculatePassiveWedgeResistance = R
    End Function
    ''' <summary>
    ''' Trapezoid-rule integral of effective strength from ActiveWedgeDistance to
    ''' PassiveWedgeDistance, using the stored samples in between and interpolated strengths at both
    ''' ends. Example: strengths 400 at 10, 600 at 20 and 800 at 30 give 5000 + 7000 = 12000.
    ''' </summary>
    Public Function CalculateCentralBlockResistance(ByVal ActiveWedgeDistance As Double, ByVal PassiveWedgeDistance As Double) As Double
        Dim CHR As Double
        Dim LastDist, Dist, Bwidth, BHR As Double
        Dim s1, s2 As Double
        CHR = 0.0#
        LastDist = ActiveWedgeDistance
        s1 = GetEffectiveStrengthAtDistance(LastDist)
        For i As Integer = 0 To Distances.Count - 1
            Dist = CType(Distances.Item(i), Double)
            ' Samples equal to the start add a zero-width trapezoid, so nothing is counted twice.
            If Dist < ActiveWedgeDistance Then
                Continue For
            ElseIf Dist > PassiveWedgeDistance Then
                Exit For
            Else
                s2 = Me.EffectiveStrengths.Item(i).EffectiveStrength
                Bwidth = Dist - LastDist
                BHR = (s1 + s2) / 2.0# * Bwidth
                CHR = CHR + BHR
                LastDist = Dist
                s1 = s2
            End If
        Next
        'Calculate the part of the remaining strength curve between Dist and X2 and add to CHR
        Dist = PassiveWedgeDistance
        s2 = GetEffectiveStrengthAtDistance(Dist)
        Bwidth = Dist - LastDist
        BHR = (s1 + s2) / 2.0# * Bwidth
        CHR = CHR + BHR
        If Math.Abs(CHR) < 0.0001 Then CHR = 0.0#
        CalculateCentralBlockResistance = CHR
    End Function
    ''' <summary>
    ''' These accessors read only passive wedge surfaces, by surface index and point index.
    ''' </summary>
    Public Function GetNumberOfSurfacePoints(ByVal iSurface As Integer) As Integer
        GetNumberOfSurfacePoints = PassiveWedgeSurfaces(iSurface).count
    End Function
    Public Function GetSurfacePointX(ByVal iSurface As Integer, ByVal iPoint As Integer) As Double
        GetSurfacePointX = PassiveWedgeSurfaces(iSurface).item(iPoint).X
    End Function
    Public Function GetSurfacePointY(ByVal iSurface As Integer, ByVal iPoint As Integer) As Double
        GetSurfacePointY = PassiveWedgeSurfaces(iSurface).item(iPoint).Y
    End Function
End Class
