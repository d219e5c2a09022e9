' Builds a drawing of a stability analysis by turning its profiles, failure wedges, strata data
' and results into a list of plot records, then hands that list and a ".dgn" file name to a
' StabilityPlot. Each record is an ArrayList. After a leading header record, each starts with a
' numeric record type, mostly followed by color and level, and then coordinates or values. The
' blocks are appended in a fixed order that the plot reads positionally. One scratch list, Record,
' is filled, cloned into PlotRecords and cleared for every record, so each block must end with
' that clone-and-clear pair. The method's result is StabilityPlot's DGN_Created flag.
Option Infer On
Imports GeotechPlotLibrary
Imports GeotechPlotLibrary.StabilityPlot
Partial Public Class StabilityAnalyzer

#Region " Public Methods "

#Region "Export To Microstation"
	''' <summary>
	''' Reads the class's analysis state (Profiles, PiezometricProfiles, FailureSurfaces, Borings,
	''' Strata, the titles and extents), so it is meant to run after analysis has filled those
	''' collections.
	''' </summary>
	Public Function ExportToMicrostation() As Boolean

		Dim RecordType As Integer
		Dim Color As Integer
		Dim Level As Integer

		Dim PlotRecords As New ArrayList
		Dim Record As New ArrayList

		Dim i As Integer
		Dim numStrata As Integer
		Dim stratIndex As Integer
		Dim numBoringSets As Integer
		Dim bSet As Integer
		Dim numPiezoSets As Integer
		Dim numSets As Integer
		Dim surfaceIndex As Integer
		Dim surface As Integer
		Dim jndex As Integer
		Dim A As Double
		Dim B As Double
		Dim ULY As Double
		Dim LRY As Double
		Dim BoringX As Double
		Dim IntersectionPoint As Point
		Dim BoringLine As Polyline

		Dim nextY As Double
		Dim TitlePoint As Point
		Dim strataPoint As Point
		Dim OKtoWrite As Boolean
		Dim intersection1 As Boolean
		Dim intersection2 As Boolean
		Dim StrataThickness As Double
		Dim midpoint As Double
		Dim FS As FailureSurface
		Dim numCalcs As Double
		Dim iCalc As Integer
		Dim activeLeft As Double
		Dim passiveLeft As Double
		Dim Station As Double
		Dim Elevation As Double
		Dim posNeg As Integer
		Dim passiveNeg As Boolean
		Dim critActiveWedge As Integer
		Dim critPassiveWedge As Integer
		Dim pointIndex As Integer

		Dim exportSuccessful As Boolean

		' A and B are passed into the boring-station record (88) and the label and frame records
		' (91 to 93, 96) below.
		GetExtent(LRY, ULY, A, B)		' This is replacement for GetExtents in Form Stability. LRY is sent in position supplied by ULY
		' and vice versa.		' We need to alter the XY here.

		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)
		Record.Add(0)

		' The header record is nine zeros, the two scale increments, a constant 1.0 and the
		' direction control. It has no record type of its own and is distinguished only by being
		' the first entry in PlotRecords.
		Record.Add(VerticalPlotScaleIncrement)
		Record.Add(HorizontalPlotScaleIncrement)
		Record.Add(1.0)

		Record.Add(PlotDirectionControl)
		PlotRecords.Add(Record.Clone)
		Record.Clear()

		' Write inteceptor profiles (6.15.92B)
		' Write inteceptor profiles  (11/06/00)
		RecordType = 97
		' Each strata profile becomes one type-97 record: 97, color 3, level 0, then an X, Y, pen
		' code triple per point. The first point gets code 3 and every later point gets 2; for
		' three points that is 97,3,0,x1,y1,3,x2,y2,2,x3,y3,2.
		numStrata = Profiles.Count
		For i = 0 To numStrata - 1
			Record.Add(RecordType)
			Color = 3
			Level = 0
			Record.Add(Color)
			Record.Add(Level)
			' Level is written as 0 in the record header above and then reused as the pen code 2
			' for every vertex after the first.
			Level = 2
			numBoringSets = Profiles(i).Count
			OKtoWrite = True
			For bSet = 0 To numBoringSets - 1
				Record.Add(Profiles(i).Item(bSet).X)
				Record.Add(Profiles(i).Item(bSet).Y)
				If OKtoWrite Then
					Record.Add(3)
					OKtoWrite = False
				Else
					Record.Add(Level)
				End If
			Next bSet

			PlotRecords.Add(Record.Clone)
			Record.Clear()
		Next i

		' Write piezometric profiles
		RecordType = 95
		' Piezometric lines follow the same triple layout as type 97, but with type 95, color 7,
		' and level 2 both in the header and as the pen code for points after the first.
		numPiezoSets = PiezometricProfiles.Count
		For i = 0 To numPiezoSets - 1
			Record.Add(RecordType)
			Color = 7
			Level = 2
			Record.Add(Color)
			Record.Add(Level)
			numSets = PiezometricProfiles.Item(i).Count
			OKtoWrite = True
			For bSet = 0 To numSets - 1
				Record.Add(PiezometricProfiles.Item(i).Item(bSet).X)
				Record.Add(PiezometricProfiles.Item(i).Item(bSet).Y)
				If OKtoWrite Then
					Record.Add(3)
					OKtoWrite = False
				Else
					Record.Add(Level)
				End If
			Next bSet
			PlotRecords.Add(Record.Clone)
			Record.Clear()
		Next i

		' Write Failure Surfaces
#Region " Write Failure Surfaces "
		RecordType = 90
		' Only analyzed surfaces are drawn. Each one writes a level-1 record with the critical
		' active wedge's X, Y pairs (no pen codes), then one level-2 record per passive wedge
		' other than the critical one. Under Option Infer the loop variable j is inferred as
		' Integer.
		surface = GetNumberOfFailureSurfaces()
		For surfaceIndex = 0 To surface - 1
			FS = CType(FailureSurfaces(surfaceIndex), FailureSurface)
			If FS.Analyzed Then

				Color = 3
				Level = 1

				Record.Add(RecordType)
				Record.Add(Color)
				Record.Add(Level)

				critActiveWedge = FS.CriticalActiveWedge

				For pointIndex = 0 To FS.ActiveWedgeSurfaces(critActiveWedge).Count - 1
					Record.Add(FS.ActiveWedgeSurfaces(critActiveWedge)(pointIndex).X)
					Record.Add(FS.ActiveWedgeSurfaces(critActiveWedge)(pointIndex).Y)
				Next

				PlotRecords.Add(Record.Clone)
				Record.Clear()

				Color = 3
				Level = 2

				For i = 0 To FS.PassiveWedgeSurfaces.Count - 1
					If (i <> FS.CriticalPassiveWedge) Then

						Record.Add(RecordType)
						Record.Add(Color)
						Record.Add(Level)
						For j = 0 To FS.GetNumberOfSurfacePoints(i) - 1
							Record.Add(FS.GetSurfacePointX(i, j))
							Record.Add(FS.GetSurfacePointY(i, j))
						Next
						PlotRecords.Add(Record.Clone)
						Record.Clear()
					End If
				Next
			End If
		Next
#End Region

		' Write Effective Stresses
		RecordType = 85
		' For each analyzed surface, the scan covers stations between the first X of the critical
		' active wedge and the first X of the critical passive wedge. Each strength crossover
		' there becomes a record of 85, 3, 1, station, elevation and a sign.
		surface = GetNumberOfFailureSurfaces()
		For surfaceIndex = 0 To surface - 1
			FS = CType(FailureSurfaces(surfaceIndex), FailureSurface)
			If FS.Analyzed Then

				Color = 3
				Level = 1

				critActiveWedge = FS.CriticalActiveWedge
				critPassiveWedge = FS.CriticalPassiveWedge

				activeLeft = FS.ActiveWedgeSurfaces(critActiveWedge)(0).X
				passiveLeft = FS.PassiveWedgeSurfaces(critPassiveWedge)(0).X

				' Starts at 1 because the sign test reads the entry at i - 1. Exit For stops the
				' scan at the first station past passiveLeft, so later entries are never examined.
				For i = 1 To FS.Distances.Count - 1
					Station = FS.Distances.Item(i)

					If Station < activeLeft Then
						Continue For
					ElseIf Station > passiveLeft Then
						Exit For
					End If

					If FS.EffectiveStrengths.Item(i).CrossOver Then

						Elevation = FS.Elevations.Item(i)

						passiveNeg = False

						' The sign is -1 when the previous point's current-stratum strength is
						' below the next stratum's strength, else +1. For example, current 400
						' against next 600 gives -1.
						If FS.EffectiveStrengths.Item(i - 1).CurrentStrataStrength < FS.EffectiveStrengths.Item(i - 1).NextStrataStrength Then
							passiveNeg = True
						End If

						Record.Add(RecordType)
						Record.Add(Color)
						Record.Add(Level)
						Record.Add(Station)
						Record.Add(Elevation)

						If passiveNeg Then
							posNeg = -1
						Else
							posNeg = +1
						End If

						Record.Add(posNeg)

						PlotRecords.Add(Record.Clone)
						Record.Clear()
					End If

				Next
			End If
		Next

		' Write strata numbers in wedge
		RecordType = 88
		Color = 3
		Level = 0
		Record.Add(RecordType)
		Record.Add(Color)
		Record.Add(Level)
		Record.Add(A)
		Record.Add(B)

		' A single type-88 record: 88, 3, 0, A, B, then the station of every boring.
		For i = 0 To NumberOfBorings - 1
			Record.Add(Borings.Item(i))
		Next i

		PlotRecords.Add(Record.Clone)
		Record.Clear()

		'--------------------------------------
		' Write stratum type labels withing strata
		' 8.5.95 replace with VBA script.
		'-------------------------------------
		RecordType = 87
		Color = 3
		Level = 0
		' For each boring, a vertical line at the boring's X is intersected with each profile and
		' the one below it. The inner loop reads Profiles(i + 1) up to i = NumberOfStrata - 1, so
		' Profiles needs NumberOfStrata + 1 entries.
		For bSet = 0 To NumberOfBorings - 1
			BoringX = Borings.Item(bSet)

			BoringLine = New Polyline
			' The line spans Y from 10000 to -10000, so a profile is only found if it crosses that
			' range at the boring.
			nextY = 10000
			TitlePoint = New Point(BoringX, nextY)
			BoringLine.Add(TitlePoint)
			nextY = -10000
			TitlePoint = New Point(BoringX, nextY)
			BoringLine.Add(TitlePoint)

			For i = 0 To NumberOfStrata - 1
				IntersectionPoint = New Point
				intersection1 = Calc.GetIntersectionPoint(Profiles(i), BoringLine, IntersectionPoint)
				If intersection1 Then
					strataPoint = New Point
					intersection2 = Calc.GetIntersectionPoint(Profiles(i + 1), BoringLine, strataPoint)
					If intersection2 Then
						StrataThickness = Math.Abs(IntersectionPoint.Y - strataPoint.Y)
						If StrataThickness >= tolerance Then
							' Both label heights are measured up from the Profiles(i + 1)
							' intersection. With that at 100 and the other at 120, the thickness
							' is 20, the first height 110 and the second 104. Strata thinner than
							' tolerance get no label.
							midpoint = strataPoint.Y + StrataThickness / 2
							Record.Add(RecordType)
							Record.Add(Color)
							Record.Add(Level)
							Record.Add(BoringX)
							Record.Add(midpoint)
							Record.Add(-999)
							' Data fields in order: unit weight at center, friction angle, 1-based
							' stratum number, cohesion at center and bottom, placeholders of -999,
							' the second height, another -999, and the soil note.
							Record.Add(Strata.Item(i).SoilProps(bSet).UnitWtAtCenter)
							Record.Add(Strata.Item(i).SoilFrictionAngle)
							Record.Add(i + 1)
							Record.Add(Strata.Item(i).SoilProps(bSet).CohesionAtCenter)
							Record.Add(Strata.Item(i).SoilProps(bSet).CohesionAtBottom)
							Record.Add(-999)
							Record.Add(-999.0)
							midpoint = strataPoint.Y + StrataThickness / 5
							Record.Add(midpoint)
							Record.Add(-999)
							Record.Add(Strata.Item(i).SoilNote)
							PlotRecords.Add(Record.Clone)
							Record.Clear()
						End If
					End If
				End If
			Next
		Next bSet

		' 12.02.91B: Update Plotting technology
		RecordType = 82
		' Type 82 carries zero coordinates and the strata and boring counts. The type-98 records
		' that follow vary in length with these counts.
		Color = 0 ' Black
		Level = 0
		Record.Add(RecordType)
		Record.Add(Color)
		Record.Add(Level)
		Record.Add(0.0)
		Record.Add(0.0)
		Record.Add(NumberOfStrata)
		Record.Add(NumberOfBorings)
		PlotRecords.Add(Record.Clone)
		Record.Clear()

		' 12.02.91B Add strata properties to VBA script

		RecordType = 98
		For stratIndex = 0 To NumberOfStrata - 1
			Record.Add(RecordType)
			Record.Add(1)
			Record.Add(" ")
			' The 1-based stratum number is implicitly turned to text and parsed back as a Double.
			' Each 98 record has 7 + 3 × NumberOfBorings items, so 4 borings give 19.
			numCalcs = Double.Parse(stratIndex + 1)
			Record.Add(numCalcs)
			Record.Add(" ")
			For jndex = 0 To NumberOfBorings - 1
				Record.Add(Strata.Item(stratIndex).SoilProps(jndex).UnitWtAtCenter)
			Next jndex
			For jndex = 0 To NumberOfBorings - 1
				Record.Add(Strata.Item(stratIndex).SoilProps(jndex).CohesionAtCenter)
			Next
			For jndex = 0 To NumberOfBorings - 1
				Record.Add(Strata.Item(stratIndex).SoilProps(jndex).CohesionAtBottom)
			Next jndex

			Record.Add(Strata.Item(stratIndex).SoilFrictionAngle)
			Record.Add(Strata.Item(stratIndex).SoilNote)
			PlotRecords.Add(Record.Clone)
			Record.Clear()

		Next stratIndex

		' Add critical stationing and elevation 
		RecordType = 89
		' Type 89 is a fixed record with zero station and elevation.
		Record.Add(RecordType)
		Record.Add(1)
		Record.Add(0.0)
		Record.Add(0.0)
		PlotRecords.Add(Record.Clone)
		Record.Clear()

		'---------------------
		' Add failure resistances and forces to VBA script.
		'---------------------
		For surface = 0 To GetNumberOfFailureSurfaces() - 1
			' For each non-critical passive wedge, an 81 marker record is followed by a 79 result
			' record. The 79 record holds the 1-based surface number, a per-surface wedge counter
			' and the critical active wedge's values paired with this passive wedge.
			FS = CType(FailureSurfaces(surface), FailureSurface)
			If FS.Analyzed Then
				' Reset per surface. If passive wedges 0, 1 and 2 have 1 as critical, wedge 0 gets
				' counter 1 and wedge 2 gets counter 2.
				jndex = 0
				' Properly used in plotting failure surface
				' Distinguished from left & right wedges.

				For iCalc = 0 To FS.PassiveWedgeSurfaces.Count - 1
					If iCalc <> FS.CriticalPassiveWedge Then
						RecordType = 81
						Record.Add(RecordType)
						PlotRecords.Add(Record.Clone)
						Record.Clear()

						RecordType = 79
						Record.Add(RecordType)
						' Distinctive Failure Surface. Passed via Valuve.
						Record.Add(surface + 1)
						jndex = jndex + 1
						Record.Add(jndex)
						Record.Add(-999)
						Record.Add(-999)
						Record.Add(-999)
						Record.Add(FS.AssumedFailureSurfaceElevation)
						Record.Add(FS.ActiveWedgeResistances(FS.CriticalActiveWedge))
						Record.Add(FS.CentralBlockResistances(FS.CriticalActiveWedge, iCalc))
						Record.Add(FS.PassiveWedgeResistances(iCalc))
						Record.Add(FS.ActiveWedgeForces(FS.CriticalActiveWedge))
						Record.Add(FS.PassiveWedgeForces(iCalc))
						Record.Add(FS.FactorsOfSafety(FS.CriticalActiveWedge, iCalc))
						PlotRecords.Add(Record.Clone)
						Record.Clear()
					End If
				Next
			End If
		Next surface

		'****
		'***  Add label record
		'****

		RecordType = 93
		' Records 93, 92 and 91 carry identical bodies (3, 0, LRY, ULY, A, B) and differ only in
		' type.
		Level = 0

		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(0)
		Record.Add(LRY)
		Record.Add(ULY)
		Record.Add(A)
		Record.Add(B)

		PlotRecords.Add(Record.Clone)
		Record.Clear()


		RecordType = 92
		Level = 0

		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(0)
		Record.Add(LRY)
		Record.Add(ULY)
		Record.Add(A)
		Record.Add(B)

		PlotRecords.Add(Record.Clone)
		Record.Clear()

		RecordType = 91
		Level = 0

		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(0)
		Record.Add(LRY)
		Record.Add(ULY)
		Record.Add(A)
		Record.Add(B)

		PlotRecords.Add(Record.Clone)
		Record.Clear()


		RecordType = 103

		' Types 103 and 104 each hold color 3 and one title line.
		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(TitleLine1)
		PlotRecords.Add(Record.Clone)
		Record.Clear()

		RecordType = 104

		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(TitleLine2)
		PlotRecords.Add(Record.Clone)
		Record.Clear()

		RecordType = 96
		Level = 0

		' The type-96 frame record repeats the extents and appends PlotSize.
		Record.Add(RecordType)
		Record.Add(3)
		Record.Add(Level)
		Record.Add(LRY)
		Record.Add(ULY)
		Record.Add(A)
		Record.Add(B)
		Record.Add(PlotSize)         'Adjusted for Size factor
		PlotRecords.Add(Record.Clone)
		Record.Clear()
		'----Create file name----------

		Dim strOutputFileName As String = IO.Path.Combine(DefaultOutputFolder, IO.Path.GetFileNameWithoutExtension(InputFileName)) + ".dgn"

		'-----Create a StabilityPlot object-----

		Dim mySP As New StabilityPlot(PlotRecords, strOutputFileName)
		' The method's result is DGN_Created as read right after the plot is built from
		' PlotRecords.
		exportSuccessful = mySP.DGN_Created

		Return exportSuccessful

	End Function

#End Region	' End Export to Microstation


#End Region

End Class
