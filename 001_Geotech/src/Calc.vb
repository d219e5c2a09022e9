Imports System.Math
Module Calc
    Public Function GetSurfaceIntersectionPoint(ByVal Pt As Point, ByVal Line2 As Polyline, ByRef IntersectedSegment As Integer) As Boolean
        'This proceducre is used to determine if ther IS an intersection between the Pt coordinate and the Line2 polyline.  It does not return
        'the point of intersection.  The point of intersection is basically the same as the x,y coordinate of Pt, but the x,y  coordinate
        'of the point may not lie exactly on the Line2 polyline and the elevation may be slightly different as well
        IntersectedSegment = -999

        Dim IntersectionPoint As New Point
        Dim V As Double = 0.1
        For i As Integer = 1 To Line2.Count - 1
            Dim Pt1 As Point = Line2(i - 1)
            Dim Pt2 As Point = Line2(i)
            ' A segment counts only if it crosses the short diagonal from (X+0.1, Y+0.1) to
            ' (X-0.1, Y-0.1). A segment running exactly along that diagonal's direction is
            ' parallel and is never matched. IntersectedSegment is the index of the segment's end
            ' vertex, and -999 means no hit.
            Dim IsIntersection = intsek(Pt.X + V, Pt.Y + V, Pt.X - V, Pt.Y - V, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y, IntersectionPoint.X, IntersectionPoint.Y)
            If IsIntersection = True Then
                IntersectedSegment = i
                Return True
            End If
        Next
        Return False
    End Function
    Public Function GetSurfaceIntersectionPoint(ByVal Ang As Double, ByVal Pt As SurfacePoint, ByVal Line2 As Polyline, ByRef IntersectedSegment2 As Integer, ByRef IntersectionPoint As SurfacePoint) As Boolean


        'Multiple Intersection Points is possible, so those will be stored in an ArrayList
        'The closest Intersection Point will then be selected.
        Dim Indexes As New ArrayList
        Dim IntersectionPoints As New ArrayList
        Dim IntersectionPts As New Polyline


        'Two points are needed to form a linear line
        'so the angle of the line is used to form a second point 10000 units away from the first point
        'Form two points.  One close to the original point 
        'Pt1 is very to the original point
        'Use the angle to calculate the location of Pt1 which is very close to the original point Pt
        'Pt2 is far away from Pt in the direction of Ang
        Dim Pt1 As New SurfacePoint
        ' Starting 0.5 behind Pt lets a crossing up to 0.5 behind Pt still count. Ang is in
        ' radians. With Ang = 0 and Pt = (100,50), the ray runs from (99.5,50) to (10099.5,50), so
        ' crossings farther out are missed.
        Pt1.X = Pt.X - Cos(Ang) * 0.5 'Shift the new point back toward Pt by 0.5 ft
        Pt1.Y = Pt.Y - Sin(Ang) * 0.5 'Shift the new point back toward Pt by 0.5 ft
        Dim Pt2 As New SurfacePoint
        Pt2.X = Pt1.X + Cos(Ang) * 10000 'Make second point far away
        Pt2.Y = Pt1.Y + Sin(Ang) * 10000 'Make second point far away


        'Find all intersection points between the TOE and all profile data
        For i As Integer = 1 To Line2.Count - 1

            Dim PtTmp1 As Point = Line2(i - 1)
            Dim PtTmp2 As Point = Line2(i)

            'Get Intersectionpoint 
            Dim IsIntersection = intsek(Pt1.X, Pt1.Y, Pt2.X, Pt2.Y, PtTmp1.X, PtTmp1.Y, PtTmp2.X, PtTmp2.Y, IntersectionPoint.X, IntersectionPoint.Y)

            If IsIntersection = True Then
                'Add to list of all intersection points
                Indexes.Add(i)
                ' IntersectionPoint is reused as the output buffer for every segment, so each hit
                ' must be cloned before the next call overwrites it.
                IntersectionPoints.Add(IntersectionPoint.Clone)
            End If

        Next

        ' With no crossing, IntersectedSegment2 and IntersectionPoint are left as the caller
        ' passed them. IntersectionPoint must not be Nothing, since its X and Y are written.
        If IntersectionPoints.Count = 0 Then
            Return False
        ElseIf IntersectionPoints.Count = 1 Then
            IntersectedSegment2 = Indexes(0)
            IntersectionPoint = IntersectionPoints(0).Clone
            Return True
        Else
            Dim k As Integer = -999
            Dim ShortestDistance As Double = 999999
            For i As Integer = 0 To IntersectionPoints.Count - 1
                Dim CurrentDistance As Double = Calc.Distance(Pt1, IntersectionPoints(i))
                ' Distances are measured from Pt1, not Pt. A strict "<" keeps the earliest segment
                ' on a tie.
                If CurrentDistance < ShortestDistance Then
                    ShortestDistance = CurrentDistance
                    k = i
                End If
            Next
            IntersectedSegment2 = Indexes(k)
            IntersectionPoint = IntersectionPoints(k).Clone
            Return True
        End If
    End Function
    Public Function GetSurfaceIntersectionPoints(ByVal Ang As Double, ByVal Pt As SurfacePoint, ByVal Line2 As Polyline, ByRef IntersectionPoint As SurfacePoint) As List(Of SurfacePoint)

        'Multiple Intersection Points is possible, so those will be stored in a list
        Dim IntersectionPoints As New List(Of SurfacePoint)
        Dim IntersectionPts As New Polyline


        'Two points are needed to form a linear line
        'so the angle of the line is used to form a second point 10000 units away from the first point
        'Form two points.  One close to the original point 
        'Pt1 is very to the original point
        'Use the angle to calculate the location of Pt1 which is very close to the original point Pt
        'Pt2 is far away from Pt in the direction of Ang
        Dim Pt1 As New SurfacePoint
        Pt1.X = Pt.X - Cos(Ang) * 0.5 'Shift the new point back toward Pt by 0.5 ft
        Pt1.Y = Pt.Y - Sin(Ang) * 0.5 'Shift the new point back toward Pt by 0.5 ft
        Dim Pt2 As New SurfacePoint
        Pt2.X = Pt1.X + Cos(Ang) * 10000 'Make second point far away
        Pt2.Y = Pt1.Y + Sin(Ang) * 10000 'Make second point far away


        'Find all intersection points between the TOE and all profile data
        For i As Integer = 1 To Line2.Count - 1

            Dim PtTmp1 As Point = Line2(i - 1)
            Dim PtTmp2 As Point = Line2(i)

            'Get Intersectionpoint 
            Dim IsIntersection = intsek(Pt1.X, Pt1.Y, Pt2.X, Pt2.Y, PtTmp1.X, PtTmp1.Y, PtTmp2.X, PtTmp2.Y, IntersectionPoint.X, IntersectionPoint.Y)

            If IsIntersection = True Then
                'Add to list of all intersection points
                IntersectionPoints.Add(IntersectionPoint.Clone)
            End If

        Next
        ' Crossings come back in Line2 segment order, not sorted by distance. The ByRef
        ' IntersectionPoint is left holding the last crossing found.
        Return IntersectionPoints

    End Function

    Public Function GetSurfaceIntersectionPoint(ByVal Line1 As Polyline, ByVal Line2 As Polyline, ByRef IntersectedSegment1 As Integer, ByRef IntersectedSegment2 As Integer, ByRef IntersectionPoint As Point) As Boolean
        For j As Integer = 1 To Line1.Count - 1

            Dim PtTmp1 As Point = Line1(j - 1)
            Dim PtTmp2 As Point = Line1(j)

            'Loop through the TOE file and find the closest point
            For i As Integer = 1 To Line2.Count - 1

                Dim Pt1 As Point = Line2(i - 1)
                Dim Pt2 As Point = Line2(i)

                'Get Intersectionpoint 
                Dim IsIntersection = intsek(PtTmp1.X, PtTmp1.Y, PtTmp2.X, PtTmp2.Y, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y, IntersectionPoint.X, IntersectionPoint.Y)

                ' This is the first crossing in Line1-then-Line2 order, not the one nearest either
                ' start. The ByRef outputs are set only on a hit.
                If IsIntersection = True Then
                    IntersectedSegment1 = j
                    IntersectedSegment2 = i
                    Return True
                End If
            Next
        Next
        Return False


    End Function



    ''' <summary>
    ''' Get Intersection points between two polylines.
    ''' The intersection point is stored in "IntersectionPoint". 
    ''' Function returns true at the first intersection found between Line1 and Line2
    ''' </summary>
    Public Function GetIntersectionPoint(ByRef Line1 As Polyline, ByRef Line2 As Polyline, ByRef IntersectionPoint As Point) As Boolean
        Dim IsIntersection As Boolean = False
        For j As Integer = 1 To Line1.Count - 1

            Dim PtTmp1 As Point = Line1(j - 1)
            Dim PtTmp2 As Point = Line1(j)

            'Loop through the TOE file and find the closest point
            For i As Integer = 1 To Line2.Count - 1

                Dim Pt1 As Point = Line2(i - 1)
                Dim Pt2 As Point = Line2(i)

                'Get Intersectionpoint 
                IsIntersection = intsek(PtTmp1.X, PtTmp1.Y, PtTmp2.X, PtTmp2.Y, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y, IntersectionPoint.X, IntersectionPoint.Y)

                If IsIntersection = True Then
                    Return True
                End If

            Next
        Next
        Return False
    End Function



    ''' <summary>
    ''' Determines if there is an intersection between two line segments
    ''' </summary>
    Public Function intsek(ByVal line1_x1 As Double, _
        ByVal line1_y1 As Double, _
        ByVal line1_x2 As Double, _
        ByVal line1_y2 As Double, _
        ByVal line2_x1 As Double, _
        ByVal line2_y1 As Double, _
        ByVal line2_x2 As Double, _
        ByVal line2_y2 As Double, _
        ByRef intersection_point_x As Double, _
        ByRef intersection_point_y As Double) As Boolean

        'Calculates the intersection point between two line segments. When the lines are parallel
        'or the segments do not intersect it returns false, otherwise true.
        'line1_x1, line1_y1, line1_x2, line1_y2 are X and Y coordinates of the first line
        '                                       and second line (third and fourth arguments)
        'line2_x1, line2_y1, line2_x2, line2_y2 are coordinates of the second line, x1 and y1 are 
        '                                       coordinates of the starting node for the two 
        '                                       lines and x2 and y2 are the coordinates of the 
        '                                       end node for the two lines. Variables are passed
        '                                       by value to improve the speed of the sub.
        'intersection_point_x, intersection_point_y you do not have to enter a value for these
        '                                       variables because their values are calculated when
        '                                       the sub is called. The coordinates returned are
        '                                       relative to the coordinate system defined for the 
        '                                       two lines. Variables are passed by reference so their
        '                                       values can be updated for use in other computations.


        Dim distance_along_first_line As Double
        Dim distance_along_second_line As Double
        Dim denominator As Double
        Dim x_diff1 As Double
        Dim x_diff2 As Double
        Dim x_diff3 As Double
        Dim y_diff1 As Double
        Dim y_diff2 As Double
        Dim y_diff3 As Double
        x_diff1 = line1_x2 - line1_x1
        x_diff2 = line2_x1 - line2_x2
        y_diff1 = line1_y2 - line1_y1
        y_diff2 = line2_y1 - line2_y2
        denominator = x_diff1 * y_diff2 - x_diff2 * y_diff1
        ' Near-parallel segments below this cross-product threshold count as no intersection, even
        ' when they overlap.
        If Abs(denominator) < 0.00000001 Then
            ' The lines are parallel or one line has zero length
            Return False
        End If
        x_diff3 = line2_x1 - line1_x1
        y_diff3 = line2_y1 - line1_y1
        ' Each factor is a fraction of its segment measured from its first point. For (0,0)-(2,2)
        ' against (0,2)-(2,0): denominator = 8, both factors = 4/8 = 0.5, point (1,1).
        distance_along_first_line = (x_diff3 * y_diff2 - x_diff2 * y_diff3) / denominator
        distance_along_second_line = (x_diff1 * y_diff3 - x_diff3 * y_diff1) / denominator
        ' Both ends are inclusive, so a crossing exactly at a shared vertex is reported by both
        ' neighbouring segments. The outputs are written only when this returns True.
        If (distance_along_second_line >= 0) And (distance_along_second_line <= 1) And (distance_along_first_line >= 0) And (distance_along_first_line <= 1) Then
            ' The line segements intersect; compute their intersection point.
            intersection_point_x = (distance_along_first_line * x_diff1 + line1_x1)
            intersection_point_y = (distance_along_first_line * y_diff1 + line1_y1)
            Return True
        Else
            ' The line segements do not intersect.
            Return False
        End If
    End Function

    Public Function CalculateArea(ByRef pts As ArrayList) As Double


        Dim PolygonArea As Double = 0
        Dim AreaPos As Double
        Dim AreaNeg As Double
        Dim Pt2 As Point
        Dim Pt1 As Point
        AreaPos = 0
        AreaNeg = 0
        Pt1 = New Point
        Pt2 = New Point

        'Sum positive values => Area

        For i As Integer = 0 To pts.Count - 2
            Pt1 = pts(i)
            Pt2 = pts(i + 1)
            AreaPos = AreaPos + Pt1.X * Pt2.Y

        Next

        'Add last one
        Pt1 = pts(pts.Count - 1)
        Pt2 = pts(0)
        AreaPos = AreaPos + Pt1.X * Pt2.Y


        'Sum negative values => Area
        For i As Integer = 0 To pts.Count - 2
            Pt1 = pts(i)
            Pt2 = pts(i + 1)
            AreaNeg = AreaNeg + Pt1.Y * Pt2.X

        Next

        'Add last one
        Pt1 = pts(pts.Count - 1)
        Pt2 = pts(0)
        AreaNeg = AreaNeg + Pt1.Y * Pt2.X

        ' Total area of polygon
        PolygonArea = Abs(AreaPos - AreaNeg) / 2

        Return PolygonArea

    End Function
    Public Function Distance(ByRef pt1 As Point, ByVal pt2 As Point) As Double
        '
        '  Calculate distance between pt1 and pt2
        '
        Return Sqrt((pt1.X - pt2.X) * (pt1.X - pt2.X) + (pt1.Y - pt2.Y) * (pt1.Y - pt2.Y))
    End Function

    Public Function ProfileIsSingleElevationOnly(ByRef profile As Polyline) As Boolean

        Dim FirstPointElevation As Double = profile(0).Y
        For i As Integer = 1 To profile.Count - 1
            ' Every point is compared with the first point, not with its neighbour, so all
            ' elevations must stay within 0.01 of the first one.
            If Abs(profile(i).Y - FirstPointElevation) > 0.01 Then Return False
        Next
        Return True

    End Function

    Public Function CalculateVerticalDistance(ByRef pt As Point, ByRef Profile As Polyline, ByRef Distance As Double) As Boolean
        Distance = -999999
        Dim CopiedPt As Point = pt.Clone
        ' The vertical test line reaches 10000 above and below pt. The result is positive when the
        ' profile lies above pt. If the profile crosses that vertical more than once, the first
        ' crossing in profile order wins.
        CopiedPt.Y = CopiedPt.Y + 10000
        Dim CopiedPt2 As Point = pt.Clone
        CopiedPt2.Y = CopiedPt2.Y - 10000
        Dim pl As New Polyline(CopiedPt, CopiedPt2)
        Dim PIntersection As New Point
        Dim IsIntersection As Boolean = GetIntersectionPoint(pl, Profile, PIntersection)
        ' Distance stays -999999 when no segment crosses the vertical line.
        If IsIntersection Then Distance = PIntersection.Y - pt.Y
        Return IsIntersection
    End Function
    Public Function ReducePoints(ByRef Prof As Profile, ByVal NumPts As Integer) As Profile
        Dim InitMaxErrLim As Double = 0.25
        Dim PtsRemoved As Boolean
        Dim MaxErrLim As Double
        Dim ReducedProf As New Profile
        MaxErrLim = InitMaxErrLim

        'Copy the desired profile
        ReducedProf = Prof.Copy

        'Remove points until the number of points is reduced to the desired level (num_pts)
        Do While ReducedProf.Count > NumPts

            'Check the normal error between every three consective points.
            'Remove those who fall within the Max Error limit
            PtsRemoved = False
            'Stay one point away from the end.
            'since collinear points for the first and last point are not calculated
            For i As Integer = 0 To ReducedProf.Count - 3
                Dim pto1 As Point = ReducedProf(i)
                Dim pto2 As Point = ReducedProf(i + 1)
                Dim pto3 As Point = ReducedProf(i + 2)

                ' Calculate the sides
                Dim a As Double
                a = Sqrt((pto1.X - pto2.X) * (pto1.X - pto2.X) + (pto1.Y - pto2.Y) * (pto1.Y - pto2.Y))
                Dim b As Double
                b = Sqrt((pto1.X - pto3.X) * (pto1.X - pto3.X) + (pto1.Y - pto3.Y) * (pto1.Y - pto3.Y))
                Dim c As Double
                c = Sqrt((pto2.X - pto3.X) * (pto2.X - pto3.X) + (pto2.Y - pto3.Y) * (pto2.Y - pto3.Y))

                ' Calculate the Area of the Triangle using Heron's formula. For three points in a
                ' line, rounding can make the product slightly negative; the area is then 0.
                Dim s As Double
                s = (a + b + c) / 2
                Dim area As Double
                area = Sqrt(Max(0, s * (s - a) * (s - b) * (s - c)))

                ' The normal error --> height of the right triangle
                Dim norm_error As Double
                ' This is the height of the middle point above the chord from pto1 to pto3. For
                ' (0,0),(1,0.2),(2,0): a = c ≈ 1.0198, b = 2, area = 0.2, so norm_error = 0.2,
                ' which is within 0.25 and the point is removed.
                norm_error = 2 * area / b 'base = side between two three points

                ' Check to see if this Normal Error is within the Max Error Limit
                'If so, remove the middle point and set a flag
                If norm_error <= MaxErrLim Then
                    ' Only a middle point of a triple is ever removed, so the first and last
                    ' points always survive. NumPts must be at least 2 or the loop cannot end.
                    ReducedProf.RemoveAt(i + 1)
                    PtsRemoved = True
                    ' After each removal the scan restarts from the start of the profile with the
                    ' same limit.
                    Exit For 'Restart with the same Max Error Limit
                End If
            Next

            If PtsRemoved = False Then 'If the previous screen did not remove any points,
                'then increase the error limit
                MaxErrLim += InitMaxErrLim
            End If
        Loop

        'Return reduced profile
        Return ReducedProf

    End Function

    Public Function RangeBetween(ByRef Range As String, ByRef UpstreamRange As String, ByRef DownstreamRange As String) As Boolean
        ' Equality ignores case, but the U/D prefix checks below are case-sensitive. Ranges are
        ' ordered by the number after the prefix and any dash, so "U10" lies above "U9".
        Dim Number = Function(r As String) Val(Mid(r, 2).Replace("-", ""))
        If String.Equals(Range, UpstreamRange, StringComparison.OrdinalIgnoreCase) Or String.Equals(Range, DownstreamRange, StringComparison.OrdinalIgnoreCase) Then Return True

        If UpstreamRange.StartsWith("U") And DownstreamRange.StartsWith("U") Then
            If (Range.StartsWith("U") AndAlso (Number(UpstreamRange) > Number(Range) And Number(Range) > Number(DownstreamRange))) Then
                Return True
            Else
                Return False
            End If
        ElseIf UpstreamRange.StartsWith("D") And DownstreamRange.StartsWith("D") Then
            If (Range.StartsWith("D") AndAlso (Number(UpstreamRange) < Number(Range) And Number(Range) < Number(DownstreamRange))) Then
                Return True
            Else
                Return False
            End If
        ElseIf Range.StartsWith("U") AndAlso Number(Range) > Number(UpstreamRange) Then 'Zero = downstream profile
            Return False
        ElseIf Range.StartsWith("D") AndAlso Number(Range) > Number(DownstreamRange) Then 'Zero = downstream profile
            Return False
        Else
            Return True
        End If

    End Function


End Module
Public Class CIRangeReader
    Private ConnString As String
    Public Sub New(ByVal ConnectionString As String)
        ConnString = ConnectionString
    End Sub
    Public Function Read(ByVal River_Code As Integer, ByVal Baseline_Year As String, ByVal Revet_Code As String, ByVal Range As String, ByVal SurveyYear As String) As Profile

        'Reads from the MASTER table
        Dim SPDist As New List(Of Double)
        Dim SPElev As New List(Of Double)

        'Read using connection string
        Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnString)

            'Stores a specific year's ranged topographic data (Master table) into
            'lists SPDist (distance) and SPElev (elevation, or LIDAR if the elevation value is not available)

            Dim tmpElev As Double = -999

            Dim surveyYearFound As Boolean = False
            Dim cnt As Integer = 0


            'Order the records by distance and select elevations to making plotting easier with MSChart
            Dim cmd As New System.Data.OleDb.OleDbCommand("Select * from MASTER Where REVETMENT_LOCATION=@locationCode And RANGE=@range Order By DISTANCE;", conn)
            ' OLE DB parameters bind by position, so they must be added in the order their
            ' placeholders appear in the SQL.
            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd.Parameters.AddWithValue("@range", Range)

            conn.Open()

            Dim rdr As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()


            While rdr.Read()

                tmpElev = -999

                ' SurveyYear names a column of MASTER.
                tmpElev = rdr(SurveyYear)

                ' -999 marks a missing survey value. LIDAR fills the gap only when it is above
                ' -900.
                If tmpElev = -999 AndAlso rdr("LIDAR") > -900 Then
                    tmpElev = rdr("LIDAR")
                End If

                ' Rows with neither a survey nor a usable LIDAR value are dropped.
                If tmpElev > -999 Then
                    surveyYearFound = True
                    cnt = cnt + 1
                    SPDist.Add(rdr("DISTANCE"))
                    SPElev.Add(tmpElev)
                End If

            End While

            rdr.Close()
            conn.Close()

        End Using


        Dim Prf As New Profile

        ' This returns before Prf(0) is read, so an empty profile keeps its default flags.
        If SPDist.Count = 0 Then

            Return Prf

        End If


        Dim ptFirst = False

        For i As Integer = 0 To SPDist.Count - 1
            Dim sp As New SurfacePoint
            sp.X = SPDist(i)
            sp.Y = SPElev(i)
            sp.ProfileId = 0
            Prf.Add(sp)
        Next
        Prf.SpecifiedElevationOnly = Prf.IsHorizontal
        If Prf.SpecifiedElevationOnly Then Prf.SpecifiedElevation = Prf(0).Y
        Return Prf
    End Function

    Public Function Read_2(ByVal River_Code As Integer, ByVal Baseline_Year As String, ByVal Revet_Code As String, ByVal Range As String, ByVal SurveyYear As String) As Profile

        Dim Prf As Profile
        Dim X_CurrentField As Double
        Dim Y_CurrentField As Double

        Dim Y_CurrentOffset As Double


        'First Stores the survey for the baseline year 
        Dim PrfHydro As New Profile
        Dim PrfHydroAnchorPoints As New Profile
        Dim Y_HydroOffset As Double
        Dim X_HydroOffset As Double
        Prf = New Profile

        'Read using connection string
        Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnString)

            'Stores a specific year's ranged topographic data (Master table) into
            'the LIDAR, baseline and survey year profiles

            Dim tmpElev As Integer = -999

            Dim baselineYearfound = False
            Dim cnt As Integer = 0


            'Order the records by distance and select elevations to making plotting easier with MSChart
            Dim cmd As New System.Data.OleDb.OleDbCommand("Select * from MASTER Where REVETMENT_LOCATION=@locationCode And RANGE=@range Order By DISTANCE;", conn)
            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd.Parameters.AddWithValue("@range", Range)

            conn.Open()

            Dim rdr As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
            ' Each row can add a point to three profiles: the LIDAR anchors, the baseline (Prf)
            ' and the survey year. Values of -900 or less are treated as missing.
            While rdr.Read()
                If rdr("LIDAR") > -900 Then
                    Dim tmpSp As New SurfacePoint
                    tmpSp.X = rdr("DISTANCE")
                    tmpSp.Y = rdr("LIDAR")
                    tmpSp.ProfileId = 0
                    tmpSp.Note = "LID"
                    PrfHydroAnchorPoints.Add(tmpSp)
                End If

                If rdr("BASE") > -900 Then
                    Dim tmpSp As New SurfacePoint

                    tmpSp.X = rdr("DISTANCE")
                    tmpSp.Y = rdr("BASE")
                    tmpSp.ProfileId = 0
                    tmpSp.Note = "BAS"
                    Prf.Add(tmpSp)
                End If
                If rdr(SurveyYear) > -900 Then
                    Dim tmpSp As New SurfacePoint
                    tmpSp.X = rdr("DISTANCE")
                    tmpSp.Y = rdr(SurveyYear)
                    tmpSp.ProfileId = 0
                    tmpSp.Note = "HYD"
                    PrfHydro.Add(tmpSp)
                End If
            End While


            rdr.Close()
            conn.Close()

        End Using


        Dim FinalProfile As New Profile

        Dim foundBaseline As Boolean = False
        Y_CurrentField = -999
        X_CurrentField = -999
        ' If there are no survey points, X_CurrentField stays -999, so no LIDAR or baseline point
        ' qualifies.
        If PrfHydro.Count > 0 Then
            X_CurrentField = PrfHydro(0).X
            Y_CurrentField = PrfHydro(0).Y
        End If

        'Find points from the LIDAR profile that are located in front (to the left) 
        'of the first point of this year's profile
        For Each pt As SurfacePoint In PrfHydroAnchorPoints

            ' The last LIDAR point left of the first survey point becomes the anchor
            ' (X_HydroOffset, Y_HydroOffset) for the baseline correction.
            If pt.X < X_CurrentField Then

                FinalProfile.Add(pt.Clone)
                Y_HydroOffset = pt.Y
                X_HydroOffset = pt.X


            Else

                Exit For
            End If

        Next


        Dim YActual As Double = -999
        Dim XActual As Double = -999
        For Each pt As SurfacePoint In Prf
            XActual = pt.X
            YActual = pt.Y
            ' Sorted by distance, an anchor was found only if the first LIDAR point lies left of
            ' the first survey point.
            If PrfHydroAnchorPoints.Count > 0 AndAlso PrfHydroAnchorPoints(0).X < X_CurrentField Then
                ' This interpolates along the straight line from the anchor to the first survey
                ' point. With the anchor at (10,20) and the first survey point at (30,10), XActual
                ' = 20 gives 10 - (10 * -10) / 20 = 15.
                Y_CurrentOffset = Y_CurrentField - ((X_CurrentField - XActual) * (Y_CurrentField - Y_HydroOffset)) / (X_CurrentField - X_HydroOffset)


                'Keep all the points that lie between the first and second profiles with an offset correction
                'Only keep if the elevation is actually shifted, and the actual elevation value is not screwed up
                If XActual > X_HydroOffset And XActual < X_CurrentField And Y_CurrentOffset < YActual Then
                    'Screen out data that go beyond the OHWM
                    If YActual > Y_HydroOffset Then
                        ' Baseline points higher than the anchor are lowered to the anchor
                        ' elevation and marked "FLT".
                        pt.Y = Y_HydroOffset
                        pt.Note = "FLT"
                    End If

                    FinalProfile.Add(pt.Clone)
                End If
            Else
                ' Without LIDAR points left of the first survey point, every baseline point left
                ' of it is kept unchanged.
                If XActual < X_CurrentField Then
                    FinalProfile.Add(pt.Clone)
                End If
            End If

        Next


        'Then, add this year's profile
        For Each pt As SurfacePoint In PrfHydro

            ' The final order is LIDAR points, then baseline points, then survey points. Each
            ' block is ascending in X.
            FinalProfile.Add(pt.Clone)


        Next

        FinalProfile.SpecifiedElevationOnly = FinalProfile.IsHorizontal()
        If FinalProfile.SpecifiedElevationOnly Then
            FinalProfile.SpecifiedElevation = FinalProfile(0).Y
        End If


        Return FinalProfile

    End Function


End Class
