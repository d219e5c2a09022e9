' Defines 2D points, tagged surface points and ordered point lists used as elevation profiles,
' with X as the horizontal position and Y as the elevation. Points compare within a fixed
' tolerance, and SurfacePoint adds a profile number that must also match. Polyline stores points
' in an untyped ArrayList, so Option Strict Off lets its members call X, Y, Clone and Copy on
' items through late binding. Profile keeps its points sorted by X through InsertPoint and carries
' merge and elevation settings that its clone and copy preserve.
Option Strict Off
Imports System.Math
Public Class Point
    Public X As Double
    Public Y As Double
    Const Tolerance As Double = 0.01
    Public Sub New()
    End Sub
    Public Sub New(ByRef X As Double, ByRef Y As Double)
        Me.X = X
        Me.Y = Y
    End Sub
    ''' <summary>
    ''' Each axis is checked on its own, so the match region is a square, not a circle: (0,0) equals
    ''' (0.01,0.01) even though they are about 0.014 apart.
    ''' </summary>
    Public Function Equal(ByRef checkPt As Point) As Boolean
        If Abs(checkPt.X - X) > Tolerance Then Return False
        If Abs(checkPt.Y - Y) > Tolerance Then Return False
        Return True
    End Function
    Public Function Clone() As Point
        Dim Pt As New Point(X, Y)
        Return Pt
    End Function
End Class
Public Class SurfacePoint
    Inherits Point
    Public ProfileId As Integer
    Const Tolerance As Double = 0.01
    Public Note As String
    Public Sub New()
        MyBase.New()
        ' -999 marks a point not yet assigned to a profile; Same compares this number exactly.
        ProfileId = -999
    End Sub
    Public Sub New(ByRef ptX As Double, ByRef ptY As Double, ByRef profId As Integer)
        MyBase.X = ptX
        MyBase.Y = ptY
        ProfileId = profId
        Note = ""
    End Sub
    Public Function Same(ByRef checkPt As SurfacePoint) As Boolean
        If Abs(checkPt.X - X) > Tolerance Then Return False
        If Abs(checkPt.Y - Y) > Tolerance Then Return False
        If ProfileId <> checkPt.ProfileId Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Clone and Copy both build the new point with the parameterless constructor and do not copy
    ''' Note, so the copy's Note is Nothing.
    ''' </summary>
    Public Function Clone() As SurfacePoint
        Dim Pt As New SurfacePoint
        Pt.X = X
        Pt.Y = Y
        Pt.ProfileId = ProfileId
        Return Pt
    End Function
    Public Function Copy() As SurfacePoint
        Dim PT As New SurfacePoint
        PT.X = Me.X
        PT.Y = Me.Y
        PT.ProfileId = ProfileId
        Return PT
    End Function
End Class
Public Class Polyline
    Inherits ArrayList
    Public Sub New()
    End Sub
    Public Sub New(ByRef PT1 As Point, ByRef PT2 As Point)
        Clear()
        Add(PT1)
        Add(PT2)
    End Sub
    Public Function Copy() As Polyline
        Dim Template As New Polyline
        For IX As Integer = 0 To Count - 1
            Dim Pt As New Point
            ' Clone is resolved on each item's runtime type, so SurfacePoint items come back as
            ' SurfacePoints with their ProfileId.
            Pt = MyBase.Item(IX).Clone()
            Template.Add(Pt)
        Next
        Return Template
    End Function
    Public Function MaxY() As Double
        Dim MaxVal As Double = Double.NegativeInfinity
        If Count = 0 Then Return MaxVal
        For I As Integer = 0 To Count - 1
            Dim P As Point = CType(MyBase.Item(I), Point)
            If P.Y > MaxVal Then MaxVal = P.Y
        Next
        Return MaxVal
    End Function
    ''' <summary>
    ''' The strict greater-than keeps the first peak: for (0,5),(3,7),(6,7) the result is 3. An
    ''' empty list gives negative infinity.
    ''' </summary>
    Public Function MaxYX() As Double
        Dim MaxY As Double = Double.NegativeInfinity
        Dim MAXY_X As Double = Double.NegativeInfinity
        If Count = 0 Then Return MAXY_X
        For I As Integer = 0 To Count - 1
            Dim P As Point = CType(MyBase.Item(I), Point)
            If P.Y > MaxY Then
                MaxY = P.Y
                MAXY_X = P.X
            End If
        Next
        Return MAXY_X
    End Function
End Class
Public Class Profile
    Inherits Polyline
    Public Merge As Boolean = False
    Public SpecifiedElevationOnly As Boolean = False
    Public SpecifiedElevation As Double = 999999
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Keeps points in ascending X; a point whose X equals existing ones goes after them, so
    ''' inserting X=2 into 1,2,4 gives 1,2,2,4.
    ''' </summary>
    Public Sub InsertPoint(ByVal Pt As SurfacePoint)
        If MyBase.Count = 0 Then
            MyBase.Add(Pt)
            Return
        End If
        For I As Integer = 0 To MyBase.Count - 1
            If Pt.X < MyBase.Item(I).X Then
                MyBase.Insert(I, Pt)
                Return
            End If
        Next
        MyBase.Add(Pt)
    End Sub
    Public Overrides Function Clone() As Object
        Dim Pf As New Profile
        For I As Integer = 0 To Me.Count - 1
            Pf.Add(MyBase.Item(I).Clone())
        Next
        Pf.Merge = Merge
        Pf.SpecifiedElevationOnly = SpecifiedElevationOnly
        Pf.SpecifiedElevation = SpecifiedElevation
        Return Pf
    End Function
    ''' <summary>
    ''' Calls Copy on each item, so every item must expose Copy, as SurfacePoint does.
    ''' </summary>
    Public Function Copy() As Profile
        Dim Pf As New Profile
        For I As Integer = 0 To Me.Count - 1
            Pf.Add(MyBase.Item(I).Copy())
        Next
        Pf.Merge = Merge
        Pf.SpecifiedElevationOnly = SpecifiedElevationOnly
        Pf.SpecifiedElevation = SpecifiedElevation
        Return Pf
    End Function
    Public Function IsHorizontal() As Boolean
        If Count = 0 Then Return False
        Dim Elevation As Double = MyBase.Item(0).Y
        For I As Integer = 1 To Count - 1
            ' Uses exact equality, unlike the tolerance used by Equal.
            If (MyBase.Item(I).Y <> Elevation) Then Return False
        Next
        Return True
    End Function
    Public Function MinY() As Double
        ' An empty profile gives 999999, the same value SpecifiedElevation starts with.
        If Count = 0 Then Return 999999
        Dim Min As Double = Me.Item(0).Y
        For I As Integer = 1 To Count - 1
            If Me.Item(I).Y < Min Then
                Min = Me.Item(I).Y
            End If
        Next
        Return Min
    End Function
End Class
