' Searches a stratified ground section for the critical sliding-block failure surface. A failure
' surface is made of an active wedge, a central block and a passive wedge, and the critical one
' has the lowest factor of safety. The two profile routines rebuild or extend the stratum profiles
' in Profiles, using the extent MinX and MaxX that GetExtent sets. AnalyzeFailureSurface and
' ScanStratum call CreateDistanceArray, then Initialize on a FailureSurface, and only then build
' and evaluate wedges. Both compute the factor of safety as the active, central block and passive
' resistances divided by the active force minus the passive force. ScanStratum also writes each
' trial to a text report.
Option Explicit On

Imports System.Math
Imports System.IO

Partial Public Class StabilityAnalyzer


#Region "Method Prototype  --  GetMinimumFactor of Safety "
	''' <summary>
	''' For each profile after the first whose last point is not at MaxX, copies points from the
	''' profile just above it, then closes the profile at MaxX. The copied points are those that
	''' follow the shared end point and lie no higher than it. MaxX comes from GetExtent, so that
	''' call must come first. Profile 0 is never changed.
	''' </summary>
	Public Sub MergeProfiles(ByRef Profs As System.Collections.Generic.List(Of Profile))
		Dim lastIndex, i, j, k, l, m, n, wCount As Integer
		Dim maxp As SurfacePoint
		Dim PofB As Profile
		Dim PofW As Profile
		Dim Y As Integer
		Dim SInsertedAtRight As Boolean
		Dim PointMatched As Boolean
		Dim bank As Object

		n = Profs.Count - 1

		bank = Strata(0).IsWater

		GetExtent()

		For i = 1 To n
			PofB = Profs(i)
			maxp = PofB.Item(PofB.Count - 1)
			If maxp.X <> MaxX Then
				' Y is an Integer, so the end elevation is rounded to a whole number before it
				' filters points and closes the profile.
				Y = maxp.Y
				SInsertedAtRight = False
				j = i - 1
				PofW = Profs(j)
				PointMatched = False
				l = -1
				k = PofB.Count
				lastIndex = PofB.Count - 1
				wCount = PofW.Count
				m = l
				' The points of PofW up to and including the one equal to PofB's end point are
				' only matched, not copied. Each later point is copied when its Y is not above Y.
				' Example: PofB ends at (40,-10) and PofW continues (50,-12), (60,-5); (50,-12) is
				' added and (60,-5) is skipped. If no point matches, nothing is copied.
				Do While m < wCount
					m += 1
					If m = wCount Then Exit Do
					If PointMatched = False Then
						PointMatched = PofB.Item(lastIndex).Equal(PofW.Item(m))
					Else
						If PofW.Item(m).Y > Y Then Continue Do
						PofB.Add(New SurfacePoint(PofW.Item(m).X, PofW.Item(m).Y, i))
						k += 1
					End If
				Loop

				maxp = PofB.Item(PofB.Count - 1)
				' If the profile still stops short of MaxX, a point at the end elevation closes
				' it. In the example with MaxX 100, that point is (100,-10).
				If maxp.X < MaxX Then
					With PofB
						.Add(New SurfacePoint(MaxX, Y, i))
					End With
				End If

			End If
		Next

	End Sub
	''' <summary>
	''' Rebuilds each soil profile as a horizontal line at the elevation of its first point, clipped
	''' against profile iStartSoil-1 (index 0, or 1 when hasRock). Every crossing is also inserted
	''' into that upper profile. Example: at elevation -20 with crossings at x = -30, 15 and 60, the
	''' soil profile runs from (-30,-20) to (15,-20), and all three crossings go into the upper
	''' profile.
	''' </summary>
	Public Sub CreateProfilesFromElevations(ByVal hasRock As Boolean)
		Dim PofW As Profile, PofO As Profile
		Dim n, i As Integer
		Dim jArray As New ArrayList
		Dim iStartSoil As Integer = 1

		n = Profiles.Count - 1
		' jArray is indexed like Profiles. The leading zeros only hold the places of the profiles
		' that are not rebuilt, so jArray(i) is the saved elevation of profile i.
		jArray.Add(0)
		If hasRock Then iStartSoil = 2 : jArray.Add(0)
		For i = iStartSoil To n
			' The elevation must be read before Clear, since the first point is the only input
			' kept from the old profile.
			jArray.Add(Profiles(i).Item(0).Y)
			Profiles(i).Clear()
		Next 'i

		GetExtent()

		PofW = Profiles(iStartSoil - 1)

		'here is the heart of the function...
		For i = iStartSoil To n
			Dim b10 As Boolean
			Dim b20 As Boolean
			PofO = Profiles(i)
			Dim intersect As New SurfacePoint
			Dim ptInterval As SurfacePoint
			Dim ptSearch As SurfacePoint
			Dim Skip As Integer
			Dim AngleOfMotion As Double
			ptInterval = New SurfacePoint
			ptInterval.X = 0.0#
			ptInterval.Y = jArray(i)

			'if the profile extends past the left banklimit, then
			'mimic the left banking line but, ensure it is beneath the ground profile
			If MinX <= 0.0 Then
				AngleOfMotion = PI
				Dim inter As Boolean
				intersect = New SurfacePoint()
				inter = Calc.GetSurfaceIntersectionPoint(AngleOfMotion, ptInterval, PofW, Skip, intersect)
				If inter Then
					intersect.ProfileId = i
					PofO.InsertPoint(intersect)
					intersect.ProfileId = iStartSoil - 1
					PofW.InsertPoint(intersect)
				Else
					PofO.Add(New SurfacePoint(MinX, ptInterval.Y, i))
				End If
			Else
				'otherwise just attach it the ground surface at the min limit
				PofO.Add(New SurfacePoint(MinX, ptInterval.Y, i))

			End If
			' b20 keeps the rightward search going. b10 is True only on the first pass, so only
			' the first crossing to the right, or MaxX when there is none, becomes the right end
			' of the soil profile. Every further crossing is still inserted into the upper
			' profile.
			b20 = True
			b10 = True
			AngleOfMotion = 0.0
			ptSearch = ptInterval.Copy
			Do While b20
				intersect = New SurfacePoint
				'we have to find the intersection point
				Dim inter As Boolean
				inter = Calc.GetSurfaceIntersectionPoint(AngleOfMotion, ptSearch, PofW, Skip, intersect)
				If inter Then
					intersect.ProfileId = i
					If b10 Then PofO.InsertPoint(intersect)
					intersect.ProfileId = iStartSoil - 1
					PofW.InsertPoint(intersect)
				Else
					If b10 Then PofO.Add(New SurfacePoint(MaxX, ptSearch.Y, i))
					b20 = False
				End If
				ptSearch = intersect.Copy
				' Starting one unit past the last crossing keeps the next search from beginning on
				' the crossing just found.
				ptSearch.X += 1.0
				b10 = False 'blendpoint reduncancies
			Loop
		Next 'i
	End Sub
	''' <summary>
	''' Finds the critical active wedge of failure surface iFS against its critical passive wedge,
	''' then keeps only the extra passive wedges that AnalyzePassiveWedge accepts. Any error is
	''' caught and traced, and FS.Analyzed is set only when every step completes.
	''' </summary>
	Public Sub AnalyzeFailureSurface(ByRef iFS As Integer)
		Try

			If Not ValidProfiles Then Throw New Exception("Invalid Profiles - Cannot Analyze.")
			Dim ActiveWedgeStartDistance As Double ' Active
			Dim ActiveWedgeForce As Double ' Active
			Dim PassiveWedgeForce As Double ' Passive
			Dim ActiveWedgeResistance As Double ' Active
			Dim PassiveWedgeResistance As Double ' Passive
			Dim CentralBlockResistance As Double
			Dim FOS As Double
			Dim MinimumFactorOfSafety As Double
			Dim NumberOfNonFactorLoops As Integer
			Dim LoopVar As Integer
			Dim ActiveWedge_Num As Integer
			Dim CentralBlockForce As Double
			Dim PW As Integer
			Dim pws As String

			Dim FS As FailureSurface = FailureSurfaces(iFS)
			' Only a flat failure surface is handled, so both assumed elevations must be equal.
			If FS.AssumedFailureSurfaceElevation <> FS.AssumedFailureSurfaceElevation2 Then Throw New Exception("Sloped Failure Surfaces Are Not Implemented.")

			CreateDistanceArray()
			If Not FS.Initialize Then Throw New Exception(String.Format("Failure Surface Not Initialized: {0}", iFS + 1))
			FS.CreateFailureSurfaces()

			' The passive side stays fixed to CriticalPassiveWedge for the whole active search, so
			' its force and resistance are computed once.
			PassiveWedgeForce = FS.CalculatePassiveWedgeForce(FS.CriticalPassiveWedge)
			PassiveWedgeResistance = FS.CalculatePassiveWedgeResistance(FS.CriticalPassiveWedge)
			FS.PassiveWedgeForces.Add(PassiveWedgeForce)
			FS.PassiveWedgeResistances.Add(PassiveWedgeResistance)

			NumberOfNonFactorLoops = 0
			MinimumFactorOfSafety = 999999
			ActiveWedgeStartDistance = FS.ActiveWedgeStartDistance
			' The active wedge start moves right in 5-unit steps. The loop ends after five trials
			' in a row that do not lower the minimum. Example: FS values 2.0, 1.8, 1.9, 1.95, 2.1,
			' 2.2, 2.3 keep 1.8 from the second trial and stop after the seventh.
			Do While NumberOfNonFactorLoops < 5
				' On the first pass the start equals FS.ActiveWedgeStartDistance, so wedge 0 from
				' CreateFailureSurfaces is used. Later passes build a new wedge at the shifted
				' start.
				If ActiveWedgeStartDistance > FS.ActiveWedgeStartDistance Then
					ActiveWedge_Num = FS.CreateActiveWedgeSurface(ActiveWedgeStartDistance)
				Else
					ActiveWedge_Num = 0
				End If

				ActiveWedgeForce = FS.CalculateActiveWedgeForce(ActiveWedge_Num)
				ActiveWedgeResistance = FS.CalculateActiveWedgeResistance(ActiveWedge_Num)
				CentralBlockForce = 0
				CentralBlockResistance = FS.CalculateCentralBlockResistance(ActiveWedgeStartDistance, FS.AssumedCriticalPassiveWedgeDistance)
				FOS = (ActiveWedgeResistance + CentralBlockResistance + PassiveWedgeResistance) / (ActiveWedgeForce - PassiveWedgeForce)
				FS.ActiveWedgeForces.Add(ActiveWedgeForce)

				' The index returned when the resistance is added is the row for this trial's
				' central block values and FS, in the column of the critical passive wedge.
				PW = FS.ActiveWedgeResistances.Add(ActiveWedgeResistance)
				FS.CentralBlockForces(PW, FS.CriticalPassiveWedge) = CentralBlockForce
				FS.CentralBlockResistances(PW, FS.CriticalPassiveWedge) = CentralBlockResistance
				FS.FactorsOfSafety(PW, FS.CriticalPassiveWedge) = FOS
				If MinimumFactorOfSafety > FOS Then
					MinimumFactorOfSafety = FOS
					FS.CriticalActiveWedge = ActiveWedge_Num
					NumberOfNonFactorLoops = 0
				Else
					NumberOfNonFactorLoops += 1
				End If

				If FS.ActiveWedgeLocked Then Exit Do
				ActiveWedgeStartDistance += 5#
				PW = PW + 1
				' PW+1 is the row the next trial would use. Reaching MAX_Active_Wedges_Per_Surface
				' ends the search and traces a message.
				If PW >= FS.MAX_Active_Wedges_Per_Surface Then
					pws = "Progam Limit Exceeded - Number of Test Active Wedges"
					ts.TraceEvent(TraceEventType.Information, 1, pws)
					Trace.WriteLine(pws)
					Exit Do
				End If
			Loop
			' The critical wedge's values are recomputed from CriticalActiveWedge, because the
			' last trial of the loop need not be the critical one.
			FS.CriticalActiveWedgeForce = FS.CalculateActiveWedgeForce(FS.CriticalActiveWedge)
			FS.CriticalActiveWedgeResistance = FS.CalculateActiveWedgeResistance(FS.CriticalActiveWedge)
			ActiveWedgeForce = FS.CriticalActiveWedgeForce
			ActiveWedgeResistance = FS.CriticalActiveWedgeResistance
			CentralBlockForce = 0#

			LoopVar = 1
			' Passive wedges from index 1 on are checked. A rejected wedge is removed from both
			' lists and LoopVar is not advanced, because the next wedge has moved into that index.
			' Wedge 0 is never removed.
			Do While LoopVar <= FS.PassiveWedgeSurfaces.Count - 1
				If AnalyzePassiveWedge(iFS, LoopVar) = False Then
					FS.PassiveWedgeLocations.RemoveAt(LoopVar)
					FS.PassiveWedgeSurfaces.RemoveAt(LoopVar)
				Else
					LoopVar += 1
				End If
			Loop

			FS.Analyzed = True
		Catch ex As System.Exception
			ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
			Trace.WriteLine(ex.Message)
		End Try
	End Sub

#End Region


	''' <summary>
	''' Searches one stratum in four stages: a first active/passive pair, a passive search, an
	''' active search against the best passive wedge, and a second passive search against the best
	''' active wedge. Results return in CAW_X, CPW_X and MinFOS and are stored in fs as one locked
	''' active wedge and one passive wedge. On an exception, fs.Analyzed stays False and the outputs
	''' keep their last assigned values.
	''' </summary>
	Public Sub ScanStratum(ByRef fs As FailureSurface, _
	 ByVal Scan_Type As ScanType, _
	 ByVal Offset As Double, _
	 ByVal Max_X As Double, _
	 ByRef report As System.IO.StreamWriter, _
	 ByRef CAW_X As Integer, _
	 ByRef CPW_X As Integer, _
	 ByRef MinFOS As Double)

		Const RangeScanStartingActiveWedgeDistance As Integer = 10 ' distance from bank

		Dim distance As Integer
		Dim DA As Double
		Dim DP As Double
		Dim RP As Double
		Dim RA As Double
		Dim RB As Double
		Dim FOS As Double
		Dim CritDA As Double
		Dim CritDP As Double
		Dim CritRA As Double
		Dim CritRP As Double
		Dim CritRB As Double
		Dim CPW As Integer
		Dim MinDA As Double
		Dim MinDP As Double
		Dim MinRA As Double
		Dim MinRP As Double
		Dim MinRB As Double
		Dim MinFOShere As Double
		Dim StartX As Integer
		Dim MaxScanX As Integer
		Dim Num As Integer
		Dim NumberOfNonFactorLoops As Integer
		Dim CAF_X As Integer 'X co-ord of Critical Active Force 
		Try
			fs.Analyzed = False
			MinFOS = 999999
			CAW_X = -999
			CPW_X = -999
			Dim bank As Profile = Profiles(0)
			If Scan_Type = ScanType.Bank Then
				' Walks the ground profile from right to left and stops at the first point at or
				' above -5. Points below -5 are skipped. If no point qualifies, or the last point
				' already lies above -5 so that no segment crosses it, StartX stays 0.
				For i As Integer = bank.Count - 1 To 0 Step -1
					If bank(i).Y < -5 Then Continue For
					If bank(i).Y = -5 Then
						'if a point is already on it
						StartX = bank(i).X
						Exit For
					End If
					If i = bank.Count - 1 Then Exit For
					Dim LX, LY, RX, RY, b, m As Double
					LX = bank(i).X
					LY = bank(i).Y
					RX = bank(i + 1).X
					RY = bank(i + 1).Y
					If LX = RX Then Continue For
					m = (LY - RY) / (LX - RX)
					If m = 0 Then Continue For
					b = LY - m * LX
					' StartX is where the segment between the found point and the lower point to
					' its right reaches -5, rounded down. Example: (20,0) and (30,-10) give m = -1
					' and b = 20, so x = 25.
					StartX = Math.Floor((-5 - b) / m)
					Exit For
				Next
				' Offset moves the start to the left of that crossing; a range scan instead starts
				' 10 units out.
				StartX = StartX - Offset
			Else
				StartX = RangeScanStartingActiveWedgeDistance
			End If

			fs.ActiveWedgeStartDistance = StartX

			CreateDistanceArray()

			If Not fs.Initialize() Then Throw New Exception(String.Format("Failure Surface Not Initialized for Stratum {0}.", fs.StratumToCheck))

			'Set the max x-distance to look for the passive wedge
			Dim p As Profile = Profiles(fs.StratumToCheck)
			Dim MAX_X2 As Integer = -9999
			For i As Integer = 1 To p.Count - 1
				' MAX_X2 ends as the X of the last point, in list order from index 1, that lies
				' within tolerance of the failure elevation.
				If Math.Abs(p(i).Y - fs.AssumedFailureSurfaceElevation) < tolerance Then
					MAX_X2 = p(i).X
				End If
			Next

			'fs.MaxDistance <- is really a minimum distance to the left of the 
			'left most intersecton with the failure surface elevation, or the
			'channel bottom. We overload the Property.
			If MAX_X2 > Max_X Then
				MAX_X2 = Max_X
			End If
			If MAX_X2 > fs.MaxDistance Then
				MAX_X2 = fs.MaxDistance
			End If
			' After the caps by Max_X and fs.MaxDistance, MAX_X2 is reduced by 1. If no point
			' matched, it stays -9999 before this step, so the check below throws for any StartX
			' above -10000.
			MAX_X2 = MAX_X2 - 1
			If (StartX > MAX_X2) Then
				Dim msg As String
				msg = String.Format("Could not determine end points of failure surface for stratum {0}.", fs.StratumToCheck)
				Throw New Exception(msg)
			End If


			'Write the header information
			report.WriteLine("---------------------------------------------------------------------------")
			report.WriteLine(String.Format(" * * STR.{0,3:D}  ELEV.{1,8:F2}", fs.StratumToCheck, fs.AssumedFailureSurfaceElevation))
			report.WriteLine()
			report.WriteLine("      * * PASSIVE WEDGE SEARCH * *")
			report.WriteLine()
			report.WriteLine("           ACTIVE WEDGE DATA")
			report.WriteLine()
			DA = 0.0#
			RA = 0.0#
			DP = 0.0#
			RP = 0.0#
			RB = 0.0#
			FOS = 0
			fs.ActiveWedgeSurfaces.Clear()
			Num = fs.CreateActiveWedgeSurface(StartX)
			'we have only one active wedge at this time w/ one paw
			DA = fs.CalculateActiveWedgeForce(Num)
			RA = fs.CalculateActiveWedgeResistance(Num)
			' Negative forces and resistances are clamped to zero, here and in every search below.
			If DA < 0 Then DA = 0
			If RA < 0 Then RA = 0
			fs.PassiveWedgeSurfaces.Clear()
			If fs.CreatePassiveWedgeSurface(MAX_X2) < 0 Then
				Throw New Exception(String.Format("Could not create passive wedge at {0}.", MAX_X2))
			End If

			'we have only one passive wedge at this time w/ one paw
			DP = fs.CalculatePassiveWedgeForce(0)
			If DP < 0 Then DP = 0
			RP = fs.CalculatePassiveWedgeResistance(0)
			If RP < 0 Then RP = 0
			RB = fs.CalculateCentralBlockResistance(StartX, MAX_X2)
			If RB < 0 Then RB = 0
			' The first trial pairs the wedge at StartX with the passive wedge at MAX_X2. Its
			' values become the stored result if the next search keeps no trial.
			FOS = (RA + RB + RP) / (DA - DP)
			report.WriteLine("    DISTANCE       DA          RA          RB        FS")
			report.WriteLine()
			report.WriteLine(String.Format("   {0,8:F2} {1,11:F1} {2,11:F1} {3,11:F1} {4,9:F3}", StartX, DA, RA, RB, FOS))
			report.WriteLine()
			report.WriteLine(String.Format("    A.W. LOC.{0,8:F2} FT.   DA ={1,10:F1}   RA = {2,10:F1}", StartX, DA, RA))
			report.WriteLine(String.Format("    P.W. LOC.{0,8:F2} FT.", MAX_X2))
			report.WriteLine()
			report.WriteLine("   DISTANCE         DP             RP             RB            FS")
			report.WriteLine()
			MinFOS = FOS
			CAW_X = StartX
			CPW_X = MAX_X2
			CritDA = DA
			CritRA = RA
			CritDP = DP
			CritRP = RP
			CritRB = RB
			MinFOShere = 999999
			CPW = -999
			MinDP = 999999
			MinRP = 999999
			MinRB = 999999
			' The passive wedge moves left from CPW_X in 5-unit steps until it would come within
			' 20 of the active wedge. Example: CPW_X 99 and CAW_X 25 try 99, 94, …, 49. A passive
			' force above DA skips the trial.
			For distance = CPW_X To CAW_X + 20 Step -5
				fs.PassiveWedgeSurfaces.Clear()
				If fs.CreatePassiveWedgeSurface(distance) < 0 Then
					Throw New Exception(String.Format("Could not create passive wedge at {0}.", distance))
				End If
				'we have only one passive wedge at this time w/ one paw
				DP = fs.CalculatePassiveWedgeForce(0)
				If DP < 0 Then DP = 0
				If DA < DP Then Continue For
				RP = fs.CalculatePassiveWedgeResistance(0)
				If RP < 0 Then RP = 0
				RB = fs.CalculateCentralBlockResistance(CAW_X, distance)
				If RB < 0 Then RB = 0
				FOS = (RA + RB + RP) / (DA - DP)
				report.WriteLine(String.Format("  {0,8:F2}    {1,11:F1}    {2,11:F1}    {3,11:F1}    {4,9:F3}", distance, DP, RP, RB, FOS))
				If FOS < MinFOShere Then
					MinFOShere = FOS
					CPW = distance
					MinDP = DP
					MinRP = RP
					MinRB = RB
				End If
			Next
			If CPW > -999 Then
				CPW_X = CPW
				MinFOS = MinFOShere
				CritDP = MinDP
				CritRP = MinRP
				CritRB = MinRB
			Else
				fs.ActiveWedgeSurfaces.Clear()
				fs.CreateActiveWedgeSurface(CAW_X)
				fs.CriticalActiveWedge = 0
				fs.ActiveWedgeForces.Add(CritDA)
				fs.ActiveWedgeResistances.Add(CritRA)
				fs.ActiveWedgeStartDistance = CAW_X
				fs.ActiveWedgeLocked = True
				fs.PassiveWedgeLocations.Clear()
				fs.PassiveWedgeSurfaces.Clear()
				fs.CreatePassiveWedgeSurface(CPW_X)
				fs.CriticalPassiveWedge = 0
				fs.PassiveWedgeForces.Add(CritDP)
				fs.PassiveWedgeResistances.Add(CritRP)
				fs.AssumedCriticalPassiveWedgeDistance = CPW_X

				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.CentralBlockResistances(0, 0) = CritRB
				fs.FactorsOfSafety(0, 0) = MinFOS
				fs.Analyzed = True
				Exit Sub
			End If
			report.WriteLine()
			report.WriteLine("           PASSIVE WEDGE DATA")
			report.WriteLine()
			report.WriteLine(String.Format("    P.W. LOC.{0,8:F2} FT.   DP ={1,10:F1}   RP = {2,10:F1}", CPW_X, CritDP, CritRP))
			report.WriteLine()
			report.WriteLine("           ACTIVE WEDGE DATA")
			report.WriteLine()
			report.WriteLine("    DISTANCE       DA          RA          RB        FS")
			report.WriteLine()
			'Next Active Wedge from Passive Wedge

			MinFOShere = 999999
			CAF_X = -999
			MinDA = 999999
			MinRA = 999999
			MinRB = 999999
			NumberOfNonFactorLoops = 0
			If Scan_Type = ScanType.Bank Then
				MaxScanX = 150
			Else
				MaxScanX = 30
			End If
			MaxScanX = MaxScanX + CAW_X
			distance = CAW_X - 5
			Do
				distance += 5
				If distance > MaxScanX Then Exit Do
				If (distance > CPW_X) Then Exit Do
				If (Scan_Type = ScanType.Levee) And (NumberOfNonFactorLoops > 5) Then Exit Do

				Dim paw As Double = fs.PassiveWedgeSurfaces(0).MaxY
				paw = 0.7 * paw
				If paw < 15 Then paw = 15
				paw = 15
				'PASSIVE WEDGE AND ACTIVE WEDGE CAN'T BE TOO CLOSE
				If (CPW_X - distance) < paw Then Exit Do

				fs.ActiveWedgeSurfaces.Clear()
				Num = fs.CreateActiveWedgeSurface(distance)
				DA = fs.CalculateActiveWedgeForce(Num)
				RA = fs.CalculateActiveWedgeResistance(Num)

				' A negative driving force, or one below the critical passive force, skips the
				' trial without counting it toward the levee stop.
				If DA < 0 Then Continue Do
				If RA < 0 Then RA = 0

				If DA < CritDP Then Continue Do

				RB = fs.CalculateCentralBlockResistance(distance, CPW_X)

				If RB < 0 Then RB = 0
				' The passive side is fixed to the critical passive wedge from the previous
				' search, so only DA, RA and RB change per trial.
				FOS = (RA + RB + CritRP) / (DA - CritDP)

				report.WriteLine(String.Format("  {0,8:F2}    {1,11:F1}    {2,11:F1}    {3,11:F1}    {4,9:F3}", distance, DA, RA, RB, FOS))
				If FOS < MinFOShere Then
					MinFOShere = FOS
					CAF_X = distance
					MinDA = DA
					MinRA = RA
					MinRB = RB
					NumberOfNonFactorLoops = 0
					If Scan_Type = ScanType.Bank Then
						MaxScanX = 150
					Else
						MaxScanX = 30
					End If
					MaxScanX = MaxScanX + distance
				Else
					NumberOfNonFactorLoops += 1
				End If
			Loop
			If CAF_X > -999 Then
				CAW_X = CAF_X
				MinFOS = MinFOShere
				CritDA = MinDA
				CritRA = MinRA
				CritRB = MinRB
			Else
				fs.ActiveWedgeSurfaces.Clear()
				fs.CreateActiveWedgeSurface(CAW_X)
				fs.CriticalActiveWedge = 0
				fs.ActiveWedgeForces.Add(CritDA)
				fs.ActiveWedgeResistances.Add(CritRA)
				fs.ActiveWedgeStartDistance = CAW_X
				fs.ActiveWedgeLocked = True
				fs.PassiveWedgeLocations.Clear()
				fs.PassiveWedgeSurfaces.Clear()
				fs.CreatePassiveWedgeSurface(CPW_X)
				fs.CriticalPassiveWedge = 0
				fs.PassiveWedgeForces.Add(CritDP)
				fs.PassiveWedgeResistances.Add(CritRP)
				fs.AssumedCriticalPassiveWedgeDistance = CPW_X

				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.CentralBlockResistances(0, 0) = CritRB
				fs.FactorsOfSafety(0, 0) = MinFOS
				fs.Analyzed = True
				Exit Sub
			End If
			report.WriteLine()
			report.WriteLine(String.Format("  C.A.W. LOC.{0,8:F2} FT.   DA ={1,10:F1}   RA ={2,10:F1}", CAW_X, CritDA, CritRA))
			report.WriteLine(String.Format("    P.W. LOC.{0,8:F2} FT.", CPW_X))
			report.WriteLine()
			report.WriteLine("   DISTANCE         DP             RP             RB            FS")
			report.WriteLine()
			MinFOShere = 999999
			CPW = -999
			MinDP = 999999
			MinRP = 999999
			MinRB = 999999
			' This second passive search runs against the critical active wedge. It starts from
			' MAX_X2 again and goes down to within 4 of CAW_X, closer than the first search's 20.
			For distance = MAX_X2 To CAW_X + 4 Step -5
				fs.PassiveWedgeSurfaces.Clear()
				If fs.CreatePassiveWedgeSurface(distance) < 0 Then
					Throw New Exception(String.Format("Could not create passive wedge at {0}.", distance))
				End If
				'we have only one passive wedge at this time w/ one paw
				DP = fs.CalculatePassiveWedgeForce(0)
				If DP < 0 Then DP = 0
				' As in the searches above, a passive wedge that outweighs the driving force is
				' skipped, so no negative FS becomes the minimum.
				If CritDA < DP Then Continue For
				RP = fs.CalculatePassiveWedgeResistance(0)
				If RP < 0 Then RP = 0
				RB = fs.CalculateCentralBlockResistance(CAW_X, distance)
				If RB < 0 Then RB = 0
				FOS = (CritRA + RB + RP) / (CritDA - DP)
				report.WriteLine(String.Format("  {0,8:F2}    {1,11:F1}    {2,11:F1}    {3,11:F1}    {4,9:F3}", distance, DP, RP, RB, FOS))
				If FOS < MinFOShere Then
					MinFOShere = FOS
					CPW = distance
					MinDP = DP
					MinRP = RP
					MinRB = RB
				End If
			Next
			If CPW > -999 Then
				CPW_X = CPW
				MinFOS = MinFOShere
				CritDP = MinDP
				CritRP = MinRP
				CritRB = MinRB
			Else
				fs.ActiveWedgeSurfaces.Clear()
				fs.CreateActiveWedgeSurface(CAW_X)
				fs.CriticalActiveWedge = 0
				fs.ActiveWedgeForces.Add(CritDA)
				fs.ActiveWedgeResistances.Add(CritRA)
				fs.ActiveWedgeStartDistance = CAW_X
				fs.ActiveWedgeLocked = True
				fs.PassiveWedgeLocations.Clear()
				fs.PassiveWedgeSurfaces.Clear()
				fs.CreatePassiveWedgeSurface(CPW_X)
				fs.CriticalPassiveWedge = 0
				fs.PassiveWedgeForces.Add(CritDP)
				fs.PassiveWedgeResistances.Add(CritRP)
				fs.AssumedCriticalPassiveWedgeDistance = CPW_X

				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.PassiveWedgeLocations.Add(CPW_X)
				fs.CentralBlockResistances(0, 0) = CritRB
				fs.FactorsOfSafety(0, 0) = MinFOS
				fs.Analyzed = True
				Exit Sub
			End If
			report.WriteLine()
			report.WriteLine(String.Format("  C.P.W. LOC.{0,8:F2} FT.      MIN FS ={1,7:f2}", CPW_X, MinFOS))
			report.WriteLine()
			' Replaces fs's wedge lists with one active and one passive wedge at the critical
			' locations and locks the active wedge. Slot (0,0) of the result tables holds the
			' critical central block resistance and FS.
			fs.ActiveWedgeSurfaces.Clear()
			fs.CreateActiveWedgeSurface(CAW_X)
			fs.CriticalActiveWedge = 0
			fs.ActiveWedgeForces.Add(CritDA)
			fs.ActiveWedgeResistances.Add(CritRA)
			fs.ActiveWedgeStartDistance = CAW_X
			fs.ActiveWedgeLocked = True
			fs.PassiveWedgeLocations.Clear()
			fs.PassiveWedgeSurfaces.Clear()
			fs.CreatePassiveWedgeSurface(CPW_X)
			fs.CriticalPassiveWedge = 0
			fs.PassiveWedgeForces.Add(CritDP)
			fs.PassiveWedgeResistances.Add(CritRP)
			fs.AssumedCriticalPassiveWedgeDistance = CPW_X

			fs.PassiveWedgeLocations.Add(CPW_X)
			fs.PassiveWedgeLocations.Add(CPW_X)
			fs.CentralBlockResistances(0, 0) = CritRB
			fs.FactorsOfSafety(0, 0) = MinFOS
			fs.Analyzed = True

		Catch ex As System.Exception

			ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
			Trace.WriteLine(ex.Message)
		End Try
	End Sub
End Class
