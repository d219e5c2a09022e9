' Plain data holders with public fields and no behaviour: soil columns made of chunks, per-column
' soil properties, and a strength record.
Option Strict Off
Option Explicit On

Imports System.Math

Public Class SoilColumn
    Public SurfaceLength As Double = 0
    Public Weight As Double = 0
    Public Force As Double = 0
    Public SoilFrictionAngle As Double
    Public Height As Double = 0
    Public Width As Double = 0
    Public Chunks As New System.Collections.ArrayList
End Class

Public Class Chunk
    Public Weight As Double = 0
    Public Properties As SoilProperties
    Public Height As Double = 0
    Public Area As Double = 0
    Public Pts As New System.Collections.ArrayList
End Class

''' <summary>
''' The file readers fill the centre and bottom cohesion and derive the top as twice the centre
''' minus the bottom.
''' </summary>
Public Class SoilProperties
    Public UnitWtAtCenter As Double
    Public CohesionAtTop As Double
    Public CohesionAtCenter As Double
    Public CohesionAtBottom As Double
End Class

Public Class SoilStrength
    ''' <summary>
    ''' -999 marks a strength that has not been set yet.
    ''' </summary>
    Public CurrentStrataStrength As Double = -999
    Public NextStrataStrength As Double = -999   ' Only set if CrossOver = True
    Public EffectiveStrength As Double = -999
    Public StrengthUsedCurrent As Boolean = False
    Public CrossOver As Boolean = False
End Class
