' Reshapes the ground section held by the analyzer by adding fill berms or a back cut, and shifts
' the whole section sideways. Each edit starts from the top surface in Profiles(0). A horizontal
' probe at the given elevation finds where that elevation meets the ground, the berm or cut is
' laid out from that point with faces whose gradient is -1/Slope, and Calc intersects each face
' with the ground or with a level line. The surface is then rebuilt by splicing the new points in
' place of the vertices they cover, and the area between the old and new ground is returned
' through XSectionArea. The berm methods push the new surface and a matching Stratum onto the
' front of Profiles and Strata and raise NumberOfStrata, while AddCut replaces the top surface and
' then calls CreateProfilesFromElevations and FixProfiles.
Partial Public Class StabilityAnalyzer

    ''' <summary>
    ''' Returns False with a traced message if any ground intersection fails, and Profiles and
    ''' Strata stay unchanged in that case. XSectionArea is set as soon as the first berm is
    ''' spliced, so a failure on the second berm of a SPLIT returns False while XSectionArea still
    ''' holds the first berm's area.
    ''' </summary>
    Public Function AddBerm(ByVal type As String, ByVal Elevation1 As Double, ByVal Width1 As Double, ByVal Slope1 As Double, ByVal Elevation2 As Double, ByVal Width2 As Double, ByVal Slope2 As Double, ByRef XSectionArea As Double) As Boolean

        'Purpose: To add a berm to the existing profile
        'Parameters: Elevation - the elevation of the berm
        '            Width - the width of the berm
        '            Slope - the slope from the berm to the surface
        'Returns: true/false: was the berm successfully added
        '
        Dim BeginningOfCut As SurfacePoint
        Dim cutOfBerm As SurfacePoint
        Dim b As Double
        Dim intercept As Double
        Dim BeginningOfBerm As SurfacePoint
        Dim theCutSlope As Double
        Dim NewProfile As Profile
        Dim BermProfile As Profile
        Dim CreatedCut As Boolean
        Dim index As Integer
        Dim newStratum As Stratum
        Dim LineToInverse As SurfacePoint
        Dim theLine As Polyline
        Dim inverseLocationPoint As SurfacePoint


        ' _profile is the current top ground surface and is only read here; the berm surface is
        ' built as a separate NewProfile.
        Dim _profile As Profile = Profiles(0)
        inverseLocationPoint = New SurfacePoint
        inverseLocationPoint.X = 0
        inverseLocationPoint.Y = Elevation1
        b = 0
        index = -999
        BeginningOfCut = New SurfacePoint
        ' The probe point at X=0 and Elevation1, with b=0 and index=-999, goes to
        ' GetSurfaceIntersectionPoint, which fills BeginningOfCut with the ground point at that
        ' elevation.
        If Calc.GetSurfaceIntersectionPoint(b, inverseLocationPoint, _profile, index, BeginningOfCut) = False Then
            Dim msg As String
            msg = "Could not create berm at specified elevation."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        BeginningOfBerm = New SurfacePoint
        ' The berm top runs Width1 to the right, toward increasing X, at the elevation of the
        ' ground point.
        BeginningOfBerm.X = BeginningOfCut.X + Width1
        BeginningOfBerm.Y = BeginningOfCut.Y
        ' Example: with Slope1 = 2 the gradient is -0.5; a berm end at (50, 20) gives intercept =
        ' 20 + 0.5 × 50 = 45, so the face falls half a unit for each unit to the right.
        theCutSlope = -1 / Slope1
        intercept = BeginningOfBerm.Y - theCutSlope * BeginningOfBerm.X

        LineToInverse = New SurfacePoint
        ' The far endpoint at X=10000 gives a long face segment to the right for the ground
        ' intersection; here its Y = -0.5 × 10000 + 45 = -4955.
        LineToInverse.X = 10000
        LineToInverse.Y = theCutSlope * LineToInverse.X + intercept
        theLine = New Polyline(BeginningOfBerm, LineToInverse)
        cutOfBerm = New SurfacePoint
        ' cutOfBerm is the point where the descending face meets the original ground.
        If Calc.GetIntersectionPoint(theLine, _profile, cutOfBerm) = False Then
            Dim msg As String
            msg = "Could not create berm with specified paramters."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        '
        'Remove the appropriate section from the profile
        '
        NewProfile = New Profile
        BermProfile = New Profile
        CreatedCut = False
        ' Splice example: for ground X 0, 40, 60, 80 with BeginningOfCut.X = 45 and cutOfBerm.X =
        ' 70, points 0 and 40 are copied, 60 triggers the three berm points and is dropped, and 80
        ' is copied, giving 0, 40, 45, the berm end, 70, 80.
        For i As Integer = 0 To _profile.Count - 1
            If _profile(i).X < BeginningOfCut.X Then
                Dim nsp As New SurfacePoint
                nsp = _profile(i).Copy
                NewProfile.Add(nsp)
            ElseIf _profile(i).X >= BeginningOfCut.X And _profile(i).X <= cutOfBerm.X Then
                If CreatedCut = False Then
                    CreatedCut = True
                    NewProfile.Add(BeginningOfCut)
                    NewProfile.Add(BeginningOfBerm)
                    NewProfile.Add(cutOfBerm)
                End If
                ' BermProfile gathers the original covered vertices, which are not copies, as the
                ' lower edge of the fill polygon.
                BermProfile.Add(_profile(i))
            ElseIf _profile(i).X > cutOfBerm.X Then
                ' With no vertex under the berm, the berm goes in before the first vertex past it.
                If CreatedCut = False Then NewProfile.AddRange({BeginningOfCut, BeginningOfBerm, cutOfBerm}) : CreatedCut = True
                Dim nsp As New SurfacePoint
                nsp = _profile(i).Copy
                NewProfile.Add(nsp)
            End If
        Next
        ' The berm points are appended in reverse so the ring runs along the covered ground, then
        ' back over the face and top to BeginningOfCut before CalculateArea measures it.
        BermProfile.Add(cutOfBerm)
        BermProfile.Add(BeginningOfBerm)
        BermProfile.Add(BeginningOfCut)
        XSectionArea = Calc.CalculateArea(BermProfile)

        ' SPLIT repeats the whole process for a second berm at Elevation2, probing and
        ' intersecting NewProfile. The second berm therefore sits on the surface that already
        ' includes the first, and its area is added to the total.
        If type = "SPLIT" Then
            inverseLocationPoint = New SurfacePoint
            inverseLocationPoint.X = 0
            inverseLocationPoint.Y = Elevation2
            b = 0
            index = -999
            Dim BeginningOfCut1 As New SurfacePoint
            If Calc.GetSurfaceIntersectionPoint(b, inverseLocationPoint, NewProfile, index, BeginningOfCut1) = False Then
                Dim msg As String
                msg = "Could not create second berm at specified elevation."
                ts.TraceEvent(TraceEventType.Information, 1, msg)
                Trace.WriteLine(msg)
                Return False
            End If
            Dim BeginningOfBerm1 As New SurfacePoint
            BeginningOfBerm1.X = BeginningOfCut1.X + Width2
            BeginningOfBerm1.Y = BeginningOfCut1.Y
            theCutSlope = -1 / Slope2
            intercept = BeginningOfBerm1.Y - theCutSlope * BeginningOfBerm1.X

            LineToInverse = New SurfacePoint
            LineToInverse.X = 10000
            LineToInverse.Y = theCutSlope * LineToInverse.X + intercept
            theLine = New Polyline(BeginningOfBerm1, LineToInverse)
            Dim cutOfBerm1 As New SurfacePoint
            If Calc.GetIntersectionPoint(theLine, NewProfile, cutOfBerm1) = False Then
                Dim msg As String
                msg = "Could not create berm with specified paramters."
                ts.TraceEvent(TraceEventType.Information, 1, msg)
                Trace.WriteLine(msg)
                Return False
            End If

            CreatedCut = False
            BermProfile.Clear()
            '
            'Remove the appropriate section from the profile
            '
            Dim TempProfile As New Profile
            ' NewProfile is copied into TempProfile before it is cleared, because the splice below
            ' reads the old points while refilling NewProfile.
            TempProfile = NewProfile.Copy
            NewProfile.Clear()
            For i As Integer = 0 To TempProfile.Count - 1
                If TempProfile(i).X < BeginningOfCut1.X Then
                    Dim nsp As New SurfacePoint
                    nsp = TempProfile(i).Copy
                    NewProfile.Add(nsp)
                ElseIf TempProfile(i).X >= BeginningOfCut1.X And TempProfile(i).X <= cutOfBerm1.X Then
                    If CreatedCut = False Then
                        CreatedCut = True
                        NewProfile.Add(BeginningOfCut1)
                        NewProfile.Add(BeginningOfBerm1)
                        NewProfile.Add(cutOfBerm1)
                    End If
                    BermProfile.Add(TempProfile(i))
                ElseIf TempProfile(i).X > cutOfBerm1.X Then
                    If CreatedCut = False Then NewProfile.AddRange({BeginningOfCut1, BeginningOfBerm1, cutOfBerm1}) : CreatedCut = True
                    Dim nsp As New SurfacePoint
                    nsp = TempProfile(i).Copy
                    NewProfile.Add(nsp)
                End If
            Next
            BermProfile.Add(cutOfBerm1)
            BermProfile.Add(BeginningOfBerm1)
            BermProfile.Add(BeginningOfCut1)
            XSectionArea = XSectionArea + Calc.CalculateArea(BermProfile)
        End If


        ' Only after every intersection has succeeded is the new surface placed in front. The berm
        ' top becomes Profiles(0), and the old ground becomes the next boundary down.
        Profiles.Insert(0, NewProfile)
        ' The berm material gets its own stratum to pair with the new top profile. It has a 40
        ' degree friction angle, also stored as 2π·40/360 ≈ 0.698 radians, a unit weight of 78,
        ' zero cohesion, and one SoilProperties entry per boring.
        newStratum = New Stratum
        newStratum.BoringLocations = Borings.Clone
        newStratum.SoilFrictionAngle = 40
        newStratum.SoilFrictionAngleR = Math.PI * 2 * 40 / 360
        For x As Integer = 1 To NumberOfBorings
            Dim NewSoilProperty As New SoilProperties
            NewSoilProperty.UnitWtAtCenter = 78
            NewSoilProperty.CohesionAtCenter = 0
            NewSoilProperty.CohesionAtBottom = 0
            NewSoilProperty.CohesionAtTop = 0
            newStratum.SoilProps.Add(NewSoilProperty)
        Next
        newStratum.SoilNote = "RK"
        Strata.Insert(0, newStratum)
        ' NumberOfStrata is raised by one to match the stratum just inserted at the front of
        ' Strata.
        NumberOfStrata = NumberOfStrata + 1
        Return True
    End Function

    ''' <summary>
    ''' Builds two stepped berms in one pass. The first face stops at the level of Elevation2
    ''' instead of at the ground, a second berm of Width2 runs from there, and only the second face
    ''' is intersected with the ground. XSectionArea is set only at the end, so any failure leaves
    ''' it unchanged.
    ''' </summary>
    Public Function AddContinuousBerm(ByVal Elevation1 As Double, ByVal Width1 As Double, ByVal Slope1 As Double, ByVal Elevation2 As Double, ByVal Width2 As Double, ByVal Slope2 As Double, ByRef XSectionArea As Double) As Boolean
        Dim b As Double
        Dim intercept As Double
        Dim index As Integer
        Dim newStratum As Stratum
        Dim theCutSlope As Double
        Dim NewProfile As Profile
        Dim bermProfile As Profile
        Dim CreatedCut As Boolean
        Dim theLine As Polyline
        Dim _profile As Profile = Profiles(0)
        Dim BeginningOfCut As New SurfacePoint
        BeginningOfCut.X = 0
        BeginningOfCut.Y = Elevation1
        b = 0
        index = -999
        Dim BeginningOfBerm As New SurfacePoint
        ' Here BeginningOfCut is only the probe at Elevation1, and the ground point it finds
        ' becomes BeginningOfBerm.
        If Calc.GetSurfaceIntersectionPoint(b, BeginningOfCut, _profile, index, BeginningOfBerm) = False Then
            Dim msg As String
            msg = "Could not create berm at specified elevation."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        Dim EndOfBerm As New SurfacePoint
        EndOfBerm.X = BeginningOfBerm.X + Width1
        EndOfBerm.Y = Elevation1
        ' Example: with Slope1 = 3 and EndOfBerm at (60, 25), the gradient is -1/3 and intercept =
        ' 25 + 60/3 = 45.
        theCutSlope = -1 / Slope1
        intercept = EndOfBerm.Y - theCutSlope * EndOfBerm.X

        Dim LineToInverse As New SurfacePoint
        LineToInverse.X = 10000
        LineToInverse.Y = theCutSlope * LineToInverse.X + intercept
        theLine = New Polyline(EndOfBerm, LineToInverse)
        Dim cutOfBerm As New SurfacePoint
        Dim ElevationCutOffProfile As New Profile
        ' A two-point level line at Elevation2, spanning X from -10000 to 10000, is the target for
        ' the first face, so cutOfBerm lands exactly at Elevation2.
        Dim p1 As New Point(-10000, Elevation2)
        Dim p2 As New Point(10000, Elevation2)
        ElevationCutOffProfile.Add(p1)
        ElevationCutOffProfile.Add(p2)
        If Calc.GetIntersectionPoint(theLine, ElevationCutOffProfile, cutOfBerm) = False Then
            Dim msg As String
            msg = "Could not create berm with specified paramters."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If

        BeginningOfCut = New SurfacePoint
        BeginningOfCut.X = 0
        BeginningOfCut.Y = Elevation2
        b = 0
        index = -999
        Dim EndOfPreviousBerm As New SurfacePoint
        ' The second berm starts where the first face reaches Elevation2 and runs Width2 further
        ' right at that elevation.
        EndOfPreviousBerm.X = cutOfBerm.X + Width2
        EndOfPreviousBerm.Y = Elevation2
        theCutSlope = -1 / Slope2
        intercept = EndOfPreviousBerm.Y - theCutSlope * EndOfPreviousBerm.X

        LineToInverse = New SurfacePoint
        LineToInverse.X = 10000
        LineToInverse.Y = theCutSlope * LineToInverse.X + intercept
        theLine = New Polyline(EndOfPreviousBerm, LineToInverse)
        Dim BeginningOfBerm2 As New SurfacePoint
        ' Only this last face is intersected with the ground, and BeginningOfBerm2 receives the
        ' point where it meets it.
        If Calc.GetIntersectionPoint(theLine, _profile, BeginningOfBerm2) = False Then
            Dim msg As String
            msg = "Could not create berm with specified paramters."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        '
        'Remove the appropriate section from the profile
        '
        NewProfile = New Profile
        bermProfile = New Profile
        CreatedCut = False
        For i As Integer = 0 To _profile.Count - 1
            ' As in AddBerm, five new points replace the span, or go in before the first vertex
            ' past it where no vertex lies under the berm.
            If _profile(i).X < BeginningOfBerm.X Then
                Dim nsp As New SurfacePoint
                nsp = _profile(i).Copy
                NewProfile.Add(nsp)
            ElseIf _profile(i).X >= BeginningOfBerm.X And _profile(i).X <= BeginningOfBerm2.X Then
                If CreatedCut = False Then
                    CreatedCut = True
                    NewProfile.Add(BeginningOfBerm)
                    NewProfile.Add(EndOfBerm)
                    NewProfile.Add(cutOfBerm)
                    NewProfile.Add(EndOfPreviousBerm)
                    NewProfile.Add(BeginningOfBerm2)
                End If
                bermProfile.Add(_profile(i))
            ElseIf _profile(i).X > BeginningOfBerm2.X Then
                If CreatedCut = False Then NewProfile.AddRange({BeginningOfBerm, EndOfBerm, cutOfBerm, EndOfPreviousBerm, BeginningOfBerm2}) : CreatedCut = True
                Dim nsp As New SurfacePoint
                nsp = _profile(i).Copy
                NewProfile.Add(nsp)
            End If
        Next
        ' The five new points are appended in reverse order, closing the ring from the covered
        ' ground back along the berm surface for the area calculation.
        bermProfile.Add(BeginningOfBerm2)
        bermProfile.Add(EndOfPreviousBerm)
        bermProfile.Add(cutOfBerm)
        bermProfile.Add(EndOfBerm)
        bermProfile.Add(BeginningOfBerm)
        XSectionArea = Calc.CalculateArea(bermProfile)

        ' The new surface and stratum are inserted the same way as in AddBerm, with the same soil
        ' values, so Profiles and Strata both gain one entry at the front.
        Profiles.Insert(0, NewProfile)
        newStratum = New Stratum
        newStratum.BoringLocations = Borings.Clone
        newStratum.SoilFrictionAngle = 40
        newStratum.SoilFrictionAngleR = Math.PI * 2 * 40 / 360
        For x As Integer = 1 To NumberOfBorings
            Dim NewSoilProperty As New SoilProperties
            NewSoilProperty.UnitWtAtCenter = 78
            NewSoilProperty.CohesionAtCenter = 0
            NewSoilProperty.CohesionAtBottom = 0
            NewSoilProperty.CohesionAtTop = 0
            newStratum.SoilProps.Add(NewSoilProperty)
        Next
        newStratum.SoilNote = "RK"
        Strata.Insert(0, newStratum)
        NumberOfStrata = NumberOfStrata + 1
        Return True
    End Function
    ''' <summary>
    ''' Returns False with a traced message if either intersection fails, leaving Profiles and
    ''' XSectionArea unchanged.
    ''' </summary>
    Public Function AddCut(ByVal Elevation As Double, ByVal Width As Double, ByVal Slope As Double, ByRef XSectionArea As Double) As Boolean

        'Purpose: To add a back cut to the profile type.
        'Parameters: Elevation- the elevation at which to add the back cut
        '            Width- the width of the back cut
        '            Slope- the slope of the back cut
        'Effects: Back cut will be added to all profiles.
        'Returns: True or False, sucessfulness of adding cut.
        '
        Dim i, index As Integer
        Dim b As Double
        Dim BeginningOfCut As SurfacePoint
        Dim cutOfBerm As SurfacePoint
        Dim CutInserted As Boolean
        Dim inverseLocationPoint As SurfacePoint
        Dim LineToInverse As SurfacePoint
        Dim theLine As Polyline

        Dim theCutSlope As Double

        Dim NewProfile As Profile

        Dim _profile As Profile = Profiles(0)
        'this works because the profiles have been created so that they start at the 
        'elevation of 0 from the time they are first created.
        inverseLocationPoint = New SurfacePoint
        inverseLocationPoint.X = 0
        inverseLocationPoint.Y = Elevation
        b = 0
        index = -999
        BeginningOfCut = New SurfacePoint
        If Calc.GetSurfaceIntersectionPoint(b, inverseLocationPoint, _profile, index, BeginningOfCut) = False Then
            Dim msg As String
            msg = "Could not create cut at specified elevation."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        Dim BeginningOfBerm As New SurfacePoint
        ' Unlike a berm, the bench of a cut runs Width to the left of the ground point.
        BeginningOfBerm.X = BeginningOfCut.X - Width
        BeginningOfBerm.Y = BeginningOfCut.Y
        ' Example: with BeginningOfCut at (100, 30), Width 10 and Slope 2, the bench starts at
        ' (90, 30), the gradient is -0.5, and bIntercept = 30 + 0.5 × 90 = 75.
        theCutSlope = -1 / Slope
        Dim bIntercept As Double
        bIntercept = BeginningOfBerm.Y - theCutSlope * BeginningOfBerm.X

        LineToInverse = New SurfacePoint
        ' The far endpoint lies to the left, so the negative gradient makes the face rise as it
        ' goes; in the example its Y is 0.5 × 10000 + 75 = 5075.
        LineToInverse.X = -10000
        LineToInverse.Y = theCutSlope * LineToInverse.X + bIntercept
        theLine = New Polyline(BeginningOfBerm, LineToInverse)
        cutOfBerm = New SurfacePoint
        If Calc.GetIntersectionPoint(theLine, _profile, cutOfBerm) = False Then
            Dim msg As String
            msg = "Could not create cut with specified paramters."
            ts.TraceEvent(TraceEventType.Information, 1, msg)
            Trace.WriteLine(msg)
            Return False
        End If
        '
        'Remove the appropriate section from the profile
        '
        CutInserted = False
        NewProfile = New Profile
        For i = 0 To _profile.Count - 1
            ' Points left of where the face meets the ground are kept. The three cut points go in
            ' before the first point at or beyond it, and points are kept only right of the cut
            ' start.
            If _profile(i).X < cutOfBerm.X Then
                Dim nsp As New SurfacePoint
                nsp = _profile(i).Copy
                NewProfile.Add(nsp)
            Else
                ' Example: for ground X 0, 20, 40, 70, 110 with cutOfBerm.X = 30 and
                ' BeginningOfCut.X = 100, points 0 and 20 are kept. Point 40 triggers the
                ' insertion of 30, 90 and 100 and is dropped, 70 is dropped, and 110 is kept,
                ' giving 0, 20, 30, 90, 100, 110.
                If CutInserted = False Then
                    CutInserted = True
                    NewProfile.Add(cutOfBerm)
                    NewProfile.Add(BeginningOfBerm)
                    NewProfile.Add(BeginningOfCut)
                    If _profile(i).X > BeginningOfCut.X Then NewProfile.Add(_profile(i).Copy)
                Else
                    If _profile(i).X > BeginningOfCut.X Then
                        Dim nsp As New SurfacePoint
                        nsp = _profile(i).Copy
                        NewProfile.Add(nsp)
                    End If
                End If
            End If
        Next
        ' The cut-away area lies between the old ground and the cut face and berm.
        Dim removed As New Profile
        For Each pt As Point In _profile
            If pt.X > cutOfBerm.X And pt.X < BeginningOfCut.X Then removed.Add(pt)
        Next
        ' The ring runs left to right over the old ground points strictly inside the cut, then
        ' back along BeginningOfCut, BeginningOfBerm and cutOfBerm, which closes it for
        ' CalculateArea.
        removed.Add(BeginningOfCut)
        removed.Add(BeginningOfBerm)
        removed.Add(cutOfBerm)
        XSectionArea = Calc.CalculateArea(removed)
        Dim x As Integer = 0
        ' The top surface is replaced rather than a new one inserted, so unlike the berm methods
        ' no stratum is added and the count of profiles is unchanged.
        Profiles.RemoveAt(x)
        Profiles.Insert(x, NewProfile)
        ' Both calls run only after Profiles(0) already holds the cut surface.
        CreateProfilesFromElevations(False)
        FixProfiles()
        Return True
    End Function
    ''' <summary>
    ''' Shifts the whole section sideways by Offset, and a negative value moves it left. The X of
    ''' every ground and piezometric point, each boring position, and each failure surface's wedge
    ''' distances all move by the same amount, so their relative positions are kept, and elevations
    ''' are not touched.
    ''' </summary>
    Public Sub OffsetProfiles(ByVal Offset As Double)
        For Each _profile As Profile In Profiles
            For Each p As Point In _profile
                p.X += Offset
            Next
        Next
        For Each _profile As Profile In PiezometricProfiles
            For Each p As Point In _profile
                p.X += Offset
            Next
        Next
        For i As Integer = 0 To Borings.Count - 1
            Borings(i) += Offset
        Next
        'active wedge start distance
        For Each fs As FailureSurface In FailureSurfaces
            fs.ActiveWedgeStartDistance += Offset
            fs.AssumedCriticalPassiveWedgeDistance += Offset
            For i As Integer = 0 To fs.PassiveWedgeLocations.Count - 1
                fs.PassiveWedgeLocations(i) += Offset
            Next
            ' Initialize is called only after all of this surface's distances have been shifted,
            ' so it runs on the new positions.
            fs.Initialize()
        Next
    End Sub

    Public Enum ScanType As Integer
        Levee = 1
        Bank = 2
    End Enum

End Class
