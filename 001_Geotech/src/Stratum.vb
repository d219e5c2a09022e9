' Describes one soil stratum along a horizontal X axis, with one property record in SoilProps for
' each X position in BoringLocations. Each lookup finds the first boring at or beyond X and
' interpolates linearly between that boring and the one before it. Outside the boring range it
' uses the first or last boring's value. GetCohesionAtPoint also blends top and bottom cohesion by
' where a point sits between UpperProfile and LowerProfile. New does not create BoringLocations,
' so callers must fill it in ascending order, with a matching SoilProps entry per location, before
' any lookup.
Option Explicit On

''' <summary>
''' Class Stratum is used to set up Soil Objects for input and analysis
''' This one is for the side walls of the tunnel liner
''' </summary>
Public Class Stratum

    'Unit Weight of Water is constant
    Private Const Unit_Wt_H2O As Double = 62.5

    ''' <summary>
    ''' Every lookup scans this list from index 0 and stops at the first location at or beyond X, so
    ''' the entries must ascend. Index i pairs with SoilProps(i).
    ''' </summary>
    Public BoringLocations As ArrayList          'boring locations within stratum being described

    ''' <summary>
    ''' Nothing in this class keeps the degree and radian values in step, so whoever sets one must
    ''' set the other.
    ''' </summary>
    Public SoilFrictionAngle As Double           'Friction angle in DEGREES
    Public SoilFrictionAngleR As Double          'Friction angle in radians

    ''' <summary>
    ''' Members such as UnitWtAtCenter and CohesionAtTop are called late-bound on each entry, so
    ''' every entry must provide them.
    ''' </summary>
    Public SoilProps As ArrayList                'arraylist of soil props at each boring


    'User soil note for a given stratum
    Public SoilNote As String
    'This is the general soil name used to select from the global list of soil props
    Public SelectorPair(2) As String

    ''' <summary>
    ''' Only GetCohesionAtPoint reads the two profiles.
    ''' </summary>
    Public UpperProfile As Profile 'this is the surface used for bounderies on side walls
    Public LowerProfile As Profile 'this is the surface used for the bounderies on side walls

    Public Sub New()
        SoilProps = New ArrayList    'This Stratum's soil layers
    End Sub
   
   
    ''' <summary>
    ''' Returns unit_wt at the X requested
    ''' </summary>
    Public Function GetUnitWtAtCenter(ByVal X As Double) As Double
        Dim iBoring As Integer
        Dim m As Double
        Dim unit_wt As Double
        ' After Exit For, iBoring is the first boring with X <= location. If no boring qualifies,
        ' the loop ends with iBoring = Count. Example: borings at 0, 100 and 200 with X = 150 give
        ' iBoring = 2, m = (150-100)/100 = 0.5, and a unit weight halfway between SoilProps(1) and
        ' SoilProps(2).
        For iBoring = 0 To BoringLocations.Count - 1
            If X <= BoringLocations(iBoring) Then
                Exit For
            End If
        Next
        ' Below the first boring, or with an empty location list, the first boring's value is
        ' used. Past the last boring, the last boring's value is used.
        If iBoring = 0 Then
            GetUnitWtAtCenter = SoilProps(0).UnitWtAtCenter
        ElseIf iBoring = BoringLocations.Count Then
            GetUnitWtAtCenter = SoilProps(iBoring - 1).UnitWtAtCenter
        Else
            ' At this point X > location(iBoring-1) and X <= location(iBoring). With ascending
            ' locations the denominator is therefore positive and m lies in (0, 1].
            m = (X - BoringLocations(iBoring - 1)) / (BoringLocations(iBoring) - BoringLocations(iBoring - 1))
            unit_wt = SoilProps(iBoring - 1).UnitWtAtCenter + m * (SoilProps(iBoring).UnitWtAtCenter - SoilProps(iBoring - 1).UnitWtAtCenter)
            GetUnitWtAtCenter = unit_wt
        End If

    End Function

    ''' <summary>
    ''' Returns top cohesion at the X requested
    ''' </summary>
    Public Function GetCohesionAtTop(ByVal X As Double) As Double
        Dim iBoring As Integer
        Dim m As Double
        Dim c As Double
        ' Same search and clamp scheme as GetUnitWtAtCenter, applied to cohesion at the top.
        For iBoring = 0 To BoringLocations.Count - 1
            If X <= BoringLocations(iBoring) Then
                Exit For
            End If
        Next
        If iBoring = 0 Then
            GetCohesionAtTop = SoilProps(0).CohesionAtTop
        ElseIf iBoring = BoringLocations.Count Then
            GetCohesionAtTop = SoilProps(iBoring - 1).CohesionAtTop
        Else
            m = (X - BoringLocations(iBoring - 1)) / (BoringLocations(iBoring) - BoringLocations(iBoring - 1))
            c = SoilProps(iBoring - 1).CohesionAtTop + m * (SoilProps(iBoring).CohesionAtTop - SoilProps(iBoring - 1).CohesionAtTop)
            GetCohesionAtTop = c
        End If
    End Function

    Public Function GetCohesionAtCenter(ByVal X As Double) As Double
        Dim iBoring As Integer
        Dim m As Double
        Dim c As Double
        ' Same scheme, applied to cohesion at the center.
        For iBoring = 0 To BoringLocations.Count - 1
            If X <= BoringLocations(iBoring) Then
                Exit For
            End If
        Next
        If iBoring = 0 Then
            GetCohesionAtCenter = SoilProps(0).CohesionAtCenter
        ElseIf iBoring = BoringLocations.Count Then
            GetCohesionAtCenter = SoilProps(iBoring - 1).CohesionAtCenter
        Else
            m = (X - BoringLocations(iBoring - 1)) / (BoringLocations(iBoring) - BoringLocations(iBoring - 1))
            c = SoilProps(iBoring - 1).CohesionAtCenter + m * (SoilProps(iBoring).CohesionAtCenter - SoilProps(iBoring - 1).CohesionAtCenter)
            GetCohesionAtCenter = c
        End If
    End Function
    Public Function GetCohesionAtPoint(ByVal X As Double, ByVal Y As Double, ByRef Cohesion As Double) As Boolean
        'Finds distance from Pt to top and bottom of profiles
        Dim DT As Double
        Dim DB As Double
        Dim p As New Point(X, Y)
        Dim bOK As Boolean = False
        ' If either distance call fails, the method returns False and leaves Cohesion unchanged.
        bOK = Calc.CalculateVerticalDistance(p, UpperProfile, DT)
        If Not bOK Then Return False
        DT = System.Math.Abs(DT)
        bOK = Calc.CalculateVerticalDistance(p, LowerProfile, DB)
        If Not bOK Then Return False
        DB = System.Math.Abs(DB)
        ' W is 1 on the upper profile and 0 on the lower one. Example: DT = 2 and DB = 6 give W =
        ' 0.75, so the result is bottom + 0.75 × (top − bottom). Abs makes the result independent
        ' of the sign of the returned distances.
        Dim W As Double = DB / (DT + DB)
        Dim iBoring As Integer
        Dim m As Double
        Dim c1 As Double
        Dim c2 As Double
        For iBoring = 0 To BoringLocations.Count - 1
            If X <= BoringLocations(iBoring) Then
                Exit For
            End If
        Next
        If iBoring = 0 Then
            Cohesion = (SoilProps(0).CohesionAtTop - SoilProps(0).CohesionAtBottom) * W + SoilProps(0).CohesionAtBottom 'Linear interpolation 
        ElseIf iBoring = BoringLocations.Count Then
            Cohesion = (SoilProps(iBoring - 1).CohesionAtTop - SoilProps(iBoring - 1).CohesionAtBottom) * W + SoilProps(iBoring - 1).CohesionAtBottom  'Linear interpolation 
        Else
            ' Top and bottom cohesion are first interpolated across X between the two borings,
            ' then blended vertically with W.
            m = (X - BoringLocations(iBoring - 1)) / (BoringLocations(iBoring) - BoringLocations(iBoring - 1))
            c1 = SoilProps(iBoring - 1).CohesionAtTop + m * (SoilProps(iBoring).CohesionAtTop - SoilProps(iBoring - 1).CohesionAtTop)
            c2 = SoilProps(iBoring - 1).CohesionAtBottom + m * (SoilProps(iBoring).CohesionAtBottom - SoilProps(iBoring - 1).CohesionAtBottom)
            Cohesion = (c1 - c2) * W + c2
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns average center cohesion between X1 and X2
    ''' </summary>
    Public Function GetAverageCohesionAtCenter(ByVal X1 As Double, ByVal X2 As Double) As Double
        ' Spans lying wholly before the first boring or wholly after the last take that end
        ' boring's value. An empty location list fails here, because BoringLocations(0) is read
        ' first.
        If X1 <= BoringLocations(0) And X2 <= BoringLocations(0) Then Return SoilProps(0).CohesionAtCenter
        Dim iB As Integer = BoringLocations.Count - 1
        If X1 >= BoringLocations(iB) And X2 >= BoringLocations(iB) Then Return SoilProps(iB).CohesionAtCenter
        If X1 = X2 Then Return GetCohesionAtCenter(X1)
        ' Swapping the ends makes X1 < X2, which the segment walk below relies on.
        If X1 > X2 Then
            Dim T As Double
            T = X1
            X1 = X2
            X2 = T
        End If
        Dim iX1, iX2, index As Integer
        For iX1 = 0 To iB
            If X1 <= BoringLocations(iX1) Then Exit For
        Next
        For iX2 = 0 To iB
            If X2 <= BoringLocations(iX2) Then Exit For
        Next
        Dim X, m, c As Double
        ' Both ends fall in one boring interval, which must be interior because the edge cases
        ' have already returned. The average of a linear function equals its value at the
        ' midpoint.
        If iX1 = iX2 Then
            X = (X1 + X2) / 2
            m = (X - BoringLocations(iX1 - 1)) / (BoringLocations(iX1) - BoringLocations(iX1 - 1))
            c = SoilProps(iX1 - 1).CohesionAtCenter + m * (SoilProps(iX1).CohesionAtCenter - SoilProps(iX1 - 1).CohesionAtCenter)

            Return c
        End If
        Dim D0 As Double = 0
        Dim c0 As Double = 0

        Dim D1, D2 As Double
        ' The loop keeps c0 as a running length-weighted average over length D0. The first piece
        ' runs from X1 to the next boring, each middle piece is a full boring interval, and the
        ' last piece ends at X2. Example: borings at 0 and 100 with center cohesion 10 and 30, X1
        ' = 50 and X2 = 150. The first piece gives c = 25 over 50, the tail beyond the last boring
        ' gives 30 over 50, and the result is 27.5.
        For index = iX1 To iX2
            If index = iX1 Then
                If index = 0 Then
                    ' When X1 lies before the first boring, that stretch uses the first boring's
                    ' value, since there is nothing to interpolate against.
                    D0 = BoringLocations(0) - X1
                    c0 = SoilProps(0).CohesionAtCenter
                Else
                    X = (X1 + BoringLocations(index)) / 2
                    m = (X - BoringLocations(index - 1)) / (BoringLocations(index) - BoringLocations(index - 1))
                    c = SoilProps(index - 1).CohesionAtCenter + m * (SoilProps(index).CohesionAtCenter - SoilProps(index - 1).CohesionAtCenter)
                    c0 = c
                    D0 = BoringLocations(index) - X1
                End If
            ElseIf index = iX2 Then
                ' iX2 = iB + 1 means X2 lies past the last boring, so the tail takes the last
                ' boring's constant value.
                If iX2 > iB Then
                    D1 = X2 - BoringLocations(iB)
                    c0 = (SoilProps(iB).CohesionAtCenter * D1 + c0 * D0) / (D1 + D0)
                    Return c0
                End If
                X = (X2 + BoringLocations(index - 1)) / 2
                m = (X - BoringLocations(index - 1)) / (BoringLocations(index) - BoringLocations(index - 1))
                c = SoilProps(index - 1).CohesionAtCenter + m * (SoilProps(index).CohesionAtCenter - SoilProps(index - 1).CohesionAtCenter)
                D1 = X2 - BoringLocations(index - 1)
                c0 = (c * D1 + c0 * D0) / (D1 + D0)
                Return c0
            Else
                D2 = BoringLocations(index) - BoringLocations(index - 1)
                ' The mean of the two end values is the exact average of a linear interpolation
                ' over the full interval.
                X = (SoilProps(index - 1).CohesionAtCenter + SoilProps(index).CohesionAtCenter) / 2
                c0 = (X * D2 + c0 * D0) / (D2 + D0)
                D0 += D2
            End If
        Next

        Return c0
    End Function
    ''' <summary>
    ''' Returns bottom cohesion at the X requested
    ''' </summary>
    Public Function GetCohesionAtBottom(ByVal X As Double) As Double
        Dim iBoring As Integer
        Dim m As Double
        Dim c As Double
        For iBoring = 0 To BoringLocations.Count - 1
            If X <= BoringLocations(iBoring) Then
                Exit For
            End If
        Next
        If iBoring = 0 Then
            GetCohesionAtBottom = SoilProps(0).CohesionAtBottom
        ElseIf iBoring = BoringLocations.Count Then
            GetCohesionAtBottom = SoilProps(iBoring - 1).CohesionAtBottom
        Else
            m = (X - BoringLocations(iBoring - 1)) / (BoringLocations(iBoring) - BoringLocations(iBoring - 1))
            c = SoilProps(iBoring - 1).CohesionAtBottom + m * (SoilProps(iBoring).CohesionAtBottom - SoilProps(iBoring - 1).CohesionAtBottom)
            GetCohesionAtBottom = c
        End If
    End Function
    ''' <summary>
    ''' Returns true if material is water 
    ''' </summary>
    Public Function IsWater() As Boolean
        ' Only the first boring's unit weight is checked. It counts as water when it is within 0.2
        ' of the constant Unit_Wt_H2O.
        If Math.Abs(SoilProps(0).UnitWtAtCenter - Unit_Wt_H2O) < 0.2 Then Return True
        Return False
    End Function
End Class
