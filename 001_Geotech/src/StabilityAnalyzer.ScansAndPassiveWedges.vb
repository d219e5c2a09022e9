Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class StabilityAnalyzer


#Region "Member Constants"

    'these constants are used in assigning banks... If modifying them, check the purpose on where they're used. 


    'Used to mark the starting active wedge distance during range scan for failure surface analysis. I'm not really sure what it signifies.

#End Region

#Region ""

    ''' <summary>
    ''' This finds the starting active wedge distance and the farthest passive wedge distance for
    ''' the stratum, then runs the three-stage search in ScanStratum_2b. Results come back through
    ''' fs and the ByRef arguments.
    ''' </summary>
    Public Sub ScanStratum_2a(ByRef fs As FailureSurface, ByVal Scan_Type As ScanType, ByVal Offset As Double, ByVal Max_X As Double, ByRef report As System.IO.StreamWriter, ByRef CAW_X As Integer, ByRef CPW_X As Integer, ByRef MinFOS As Double)

        Try
            'Parameters:
            '    Scan_Type(bank - levee - hydrostatics loading)
            '    Offset:
            '       Bank -> Offset from the toe to start the scan from. 
            '       Levee -> N.A.
            '       Other -> N.A.

            '    max_Active_Wedge_X:
            '       Bank -> X location of the top of the bank
            '       Levee -> 
            '       Other -> 
            'NOTE:  I think starting distance for the Active Wedge X is whatever Offset is, but we need to make sure this value is less than the Max_X parameter


            'Mark that the failure surface is not ready for analysis.
            fs.Analyzed = False

            'initialize variables.
            MinFOS = 999999
            ' -999 marks that no critical wedge was found; MinFOS 999999 marks that no factor of
            ' safety was found.
            CAW_X = -999
            CPW_X = -999

            ' ********************************************************************
            ' get X limits of failure surface
            ' ********************************************************************
            Dim MaxX As Integer
            ' Bank starting points are taken from the first profile, while the end points below
            ' come from the profile of the stratum being checked.
            Dim iProfile As Profile = Profiles(0)

            ' *********************************************************************
            ' Find the X values that are locations which closely matches the 
            ' assumed failure surface elevation.
            ' *********************************************************************
            If Scan_Type = ScanType.Bank Then
                Dim j As Integer
                For j = 0 To iProfile.Count - 1
                    ' Points left of X = 0 are never candidates for the starting point.
                    If iProfile(j).X < 0 Then Continue For
                    'skip elevations larger than -5
                    If iProfile(j).Y > -5.0 Then Continue For
                    'This is the first point in the profile whose elevation is less than the 
                    'assumed failure surface elevation.
                    'If the elevation tolerance is zero then MaxX points to this location.
                    If iProfile(j).Y = -5.0 Then
                        ' CInt rounds halves to even, so an X of 12.5 becomes 12.
                        MaxX = CInt(iProfile(j).X)
                        Exit For
                    End If

                    'Hit this point only if assumed failure surface elevation value
                    'is between two elevation values. Compute the X value at which
                    ' assumed failure surface elevation is exactly met. A first point already below
                    ' has no point before it, and MaxX stays 0 as when no point lies below.
                    If j = 0 Then Exit For
                    MaxX = iProfile(j - 1).X
                    Dim slope As Double
                    Dim x1 As Double = iProfile(j - 1).X
                    Dim y1 As Double = iProfile(j - 1).Y
                    Dim x2 As Double = iProfile(j).X
                    Dim y2 As Double = iProfile(j).Y

                    ' calculate a slope for the line between the known points
                    If x1 = x2 Then
                        ' this is essentially a vertical wall, so no failure surface, skip on..
                        Continue For
                    End If
                    'Get slope of the line joining 2 points
                    slope = (y1 - y2) / (x1 - x2)

                    ' A horizontal segment would make the division below by zero. The scan moves
                    ' to the next segment and keeps the MaxX from the previous point.
                    If slope = 0 Then
                        'the line connecting the two points is horizontal, skip on..
                        Continue For
                    End If

                    ' solve for X when Y is equal to the max elevation
                    ' I've used the form m x + b
                    '
                    'get intercept
                    Dim intercept As Double = y1 - slope * x1
                    'compute min X value which produces Y value closest to:
                    '       ASSUMED FAILURE SURFACE ELEVATION.
                    ' Y = slope * X + intercept
                    MaxX = Floor((-5 - intercept) / slope)
                    ' stop looking upstream once found
                    Exit For
                Next j
                'account for offset from bank toe
                MaxX -= Offset
            Else
                'for other scan types the starting distance is the range scan starting distance.
                MaxX = RangeScanStartingActiveWedgeDistance
            End If
            ' ****************************************************************************
            '   Starting distance of the Active Wedge of the failure surface has now
            ' been computed, either as a value dependent on the elevations of the
            ' foundation points (i.e. bank) or as a fixed starting distance.
            ' ****************************************************************************
            'Assign starting distance to the active wedge
            fs.ActiveWedgeStartDistance = MaxX

            '**********************************************************************************
            '   This call is not quite clear. Assumed to have a purpose though.
            '**********************************************************************************
            CreateDistanceArray()


            '****************************************************************************
            '   Initialize the failure surface object. This puts the failure surface in 
            ' a well defined state by creating distances and indexes array.
            ' These arrays are initialized to default values (unknown).
            ' The arrays are also sorted so that they are in ascending order of distance
            ' for each failure surface and redundant values are eliminated.
            '****************************************************************************

            If Not fs.Initialize() Then
                Throw New Exception($"Failure Surface Not Initialized for Stratum {fs.StratumToCheck}.")
            End If


            '**************************************************************************
            ' Check every foundation point in the profile corresponding to the failure
            '   surfaces stratum, and compute the largest distance of a foundation
            ' point whose elevation is within tolerance to the assumed failure surface
            ' elevation. This largest distance will point to the FIRST (from the bank)
            ' point in the profile whose elevation is very close to the assumed
            ' failure surface elevation. For a simple geometry like a profile this
            ' may not be much of an issue. But, if there are many complex geologic
            ' inclusions in the river bank profile, then this is significant.
            '
            ' REMEMBER: Trashing the max distance, can result in REALLY SMALL active
            ' wedge surfaces!!!!


            Dim stratumProfile As Profile = Profiles.Item(fs.StratumToCheck)
            ' This stays at -9999 when no point matches, and after the -1 below it becomes -10000,
            ' so the start-beyond-end check throws for that stratum.
            Dim maxDistance As Integer = -9999
            'I started from 1 here cuz the 0th apart of the profile surface elevation is out of reach.
            For i As Integer = 1 To stratumProfile.Count - 1
                ' The last matching point in profile order wins, so with several points within 0.1
                ' of the surface elevation the end is taken from the one nearest the end of the
                ' list, not necessarily the largest X. The match is strict, so a difference of
                ' exactly 0.1 does not count.
                If System.Math.Abs(stratumProfile(i).Y - fs.AssumedFailureSurfaceElevation) < tolerance Then
                    'Get the max x
                    maxDistance = CInt(stratumProfile(i).X)
                End If
            Next i


            'NOTE: This "If" block needs to be analyzed more. on what it really mean to be performing.
            'Hmm, I reckon it's a form of sanity checking.
            If maxDistance > Max_X Then
                ' The end point is clamped first to the caller's Max_X, then to the surface's own
                ' MaxDistance; the smaller limit wins.
                maxDistance = Max_X
            End If
            'bug fix - no need to continue scanning after the failure surface's central block extends to meet the foundation 
            'point on the surface.
            If maxDistance > fs.MaxDistance Then
                maxDistance = fs.MaxDistance
            End If

            'This -1 over here is of grave importance

            maxDistance -= 1
            'if resulting failure surface endpoints results in an invalid failure surface then exit.
            If MaxX > maxDistance Then
                ' The start must not pass the end after the -1. For example, if both clamps leave
                ' 120, the end becomes 119, so a start of 120 or more is rejected and the scan
                ' does not run.
                Throw New Exception($"Could not determine end points of failure surface for stratum {fs.StratumToCheck}.")
            End If

            ' ScanStratum_2b sets the start distance, rebuilds the distance array and initializes
            ' fs again, so the setup above only serves to check the end points first.
            ScanStratum_2b(fs, Scan_Type, MaxX, maxDistance, report, CAW_X, CPW_X, MinFOS)

        Catch ex As Exception
            ' Errors end the scan here and are only traced. fs.Analyzed then stays False, while
            ' CAW_X, CPW_X and MinFOS may hold sentinels or partial search values. Callers should
            ' check fs.Analyzed before using them.
            ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
            Trace.WriteLine(ex.Message)
        End Try

    End Sub

    '	Scans for the min FOS for a stratum within a given X range. 
    '	If successful, then the failure surface is set for the calculated min FOS.
    '	NOTE: This routine ignores the check for the length of the passive wedge, it checks only for failure
    '	if the passive wedge to the toe of the bank.  Also ignores the check for the minimum distance between
    '	the active and passive wedges.  This is so levees can be scanned more cheaply.
    Public Sub ScanStratum_2b(ByRef fs As FailureSurface, ByVal Scan_Type As ScanType, ByVal startX As Double, ByVal endX As Double, ByRef report As System.IO.StreamWriter, ByRef CAW_X As Integer, ByRef CPW_X As Integer, ByRef MinFOS As Double)

        ' Names ending in 0 hold the values for the position being tested. Names ending in Min
        ' hold the lowest FS found so far and its values.
        Dim Act0 As Double, Pas0 As Double, Res0 As Double, ResB0 As Double, FS0 As Double, FSmin_CPW As Double, ResBlock As Double
        Dim Act As Double, Pas As Double, Res As Double, Rb As Double, BlockRes As Double
        Dim ActMin As Double, PasMin As Double, ResMin As Double, RbMin As Double, ResBlockMin As Double
        Dim second_CPW As Integer, CAW_W_ind As Integer
        Dim CPW_loc As Integer, CAW_loc As Integer
        Dim tempCPW_X As Integer

        Try

            'assuming all 3 X parameters passed here are valid
            'Mark the failure surface as not analyzed.
            fs.Analyzed = False
            'initialize variables.
            MinFOS = 999999
            CAW_X = -999
            CPW_X = -999

            ' **********************************************************************
            ' coming into the function, startX is either:
            '   - in levee scan/hydrostatic increase scan mode the range scan starting distance
            '   - in bank scan mode, computed to be at a certain point, a greater
            ' distance from the crest.
            ' **********************************************************************
            fs.ActiveWedgeStartDistance = startX
            ' CreateDistanceArray and Initialize are repeated because startX may differ from the
            ' start used by any earlier setup.
            CreateDistanceArray()

            If Not fs.Initialize() Then
                Throw New Exception($"Failure Surface Not Initialized for Stratum {fs.StratumToCheck}.")
            End If

            report.WriteLine("---------------------------------------------------------------------------")
            ' The stratum is right-aligned in three characters, and the elevation in eight with
            ' two decimals.
            report.WriteLine($" * * STR.{fs.StratumToCheck,3:D}  ELEV.{fs.AssumedFailureSurfaceElevation,8:F2}")
            report.WriteLine()
            report.WriteLine("      * * PASSIVE WEDGE SEARCH * *")
            report.WriteLine()
            report.WriteLine("           ACTIVE WEDGE DATA")
            report.WriteLine()

            Act0 = 0
            Res0 = 0
            Pas0 = 0
            ResB0 = 0
            ResBlock = 0
            FS0 = 0

            ' ********************************************************************
            ' For each starting distance, find the max Fos and associated CPW.
            ' Go about finding the passive wedge that has the largest factor of
            ' safety calculated by moving the passive wedge from the far downstream
            ' portion of the model up stream. 
            ' The loop below uses the variables that are named with a 0 as
            ' a suffix to keep track of the current factor of safety parameters.
            ' The variables with the Min suffix keep track of the minimum 
            ' factor of safety and its associated parameters.
            ' ********************************************************************

            Dim actsurfid As Integer

            'reset active wedge surfaces before analysis
            fs.ActiveWedgeSurfaces.Clear()
            actsurfid = fs.CreateActiveWedgeSurface(startX)

            'calculate the force due to the active wedge - given its surface index which has already been created
            Act0 = fs.CalculateActiveWedgeForce(actsurfid)

            'calculate the resistance of the active wedge
            Res0 = fs.CalculateActiveWedgeResistance(actsurfid)

            'ensure always having active wedge force of at least 0 to keep things from going squirrelly
            If Act0 < 0.0F Then Act0 = 0
            ' Negative forces and resistances are clamped to zero here, whereas
            ' AnalyzePassiveWedge rejects them.
            If Res0 < 0.0F Then Res0 = 0

            fs.PassiveWedgeSurfaces.Clear()
            If fs.CreatePassiveWedgeSurface(endX) < 0 Then
                'this needs to be more graceful
                Throw New Exception($"Could not create passive wedge at {endX}.")
            End If
            ' Index 0 is valid because the list was cleared just before, so the new surface is the
            ' only one.
            Pas0 = fs.CalculatePassiveWedgeForce(0)
            If Pas0 < 0 Then Pas0 = 0
            ResB0 = fs.CalculatePassiveWedgeResistance(0)
            If ResB0 < 0 Then ResB0 = 0
            ResBlock = fs.CalculateCentralBlockResistance(startX, endX)
            If ResBlock < 0 Then ResBlock = 0

            'factor of safety for the initial active and passive wedges
            FS0 = (Res0 + ResBlock + ResB0) / (Act0 - Pas0)

            report.WriteLine("    DISTANCE       DA          RA          RB        FS")
            report.WriteLine()
            report.WriteLine(String.Format("   {0,8:F2} {1,11:F1} {2,11:F1} {3,11:F1} {4,9:F3}", startX, Act0, Res0, ResBlock, FS0))
            report.WriteLine()
            report.WriteLine($"    A.W. LOC.{startX,8:F2} FT.   DA ={Act0,10:F1}   RA = {Res0,10:F1}")
            report.WriteLine($"    P.W. LOC.{endX,8:F2} FT.")
            report.WriteLine()
            report.WriteLine("   DISTANCE         DP             RP             RB            FS")
            report.WriteLine()

            'Mark the variable for storing the minimum factor of safety.
            MinFOS = FS0
            ' CAW_X and CPW_X are Integer, so startX and endX are rounded when stored here.
            CAW_X = startX
            CPW_X = endX

            Act = Act0
            Res = Res0
            Pas = Pas0
            Rb = ResB0
            BlockRes = ResBlock

            '***************************************************************
            ' if Act0 is too big for the Pas0 found, such that distance between AW and PW is less
            ' than 20 feet then start with nearby CPW and move downstream as far as
            ' possible - this prevents case where AW's vertical surface is close to PW
            FSmin_CPW = 999999
            second_CPW = -999
            PasMin = 999999
            RbMin = 999999
            ResBlockMin = 999999

            'This is just a sanity check...
            'For the current starting active wedge distance, find the min FOS and:
            'associated passive wedge.
            For tempCPW_X = CPW_X To CAW_X + 20 Step -5
                'Moving from the initial value for passive wedge distance, stide the passive
                ' wedges up stream until the smallest factor of safety is found. 

                ' reset passive wedge surfaces before analysis
                fs.PassiveWedgeSurfaces.Clear()
                ' The passive wedge steps upstream by 5 from endX to CAW_X + 20. For example, endX
                ' 100 and CAW_X 30 give 100, 95, ..., 50. If endX is below CAW_X + 20, nothing
                ' runs and the fallback below keeps the initial FS.
                If fs.CreatePassiveWedgeSurface(tempCPW_X) < 0 Then
                    Throw New Exception($"Could not create passive wedge at {tempCPW_X}.")
                End If


                'Calculate the passive wedge force due to the passive wedge surface passed (actual index)
                Pas0 = fs.CalculatePassiveWedgeForce(0)
                If Pas0 < 0 Then Pas0 = 0

                'If the active wedge force is less than the passive wedge force then we have a wider passive wedge force causing
                'no realistic failure.
                If Act0 < Pas0 Then
                    ' Positions where DP exceeds DA are dropped without a report row and cannot
                    ' become the minimum.
                    Continue For
                End If

                ResB0 = fs.CalculatePassiveWedgeResistance(0)
                If ResB0 < 0 Then ResB0 = 0
                ResBlock = fs.CalculateCentralBlockResistance(CAW_X, tempCPW_X)
                If ResBlock < 0 Then ResBlock = 0


                'NOTE: The FS is calculated here.
                FS0 = (Res0 + ResBlock + ResB0) / (Act0 - Pas0)
                report.WriteLine($"  {tempCPW_X,8:F2}    {Pas0,11:F1}    {ResB0,11:F1}    {ResBlock,11:F1}    {FS0,9:F3}")

                'test whether the current factor of safety is less than the
                ' minimum factor of safety and if it is then, store all the 
                ' related variables.
                If FS0 < FSmin_CPW Then
                    ' Strict less-than keeps the first position reached on a tie, which is the
                    ' most downstream one.
                    FSmin_CPW = FS0
                    second_CPW = tempCPW_X
                    PasMin = Pas0
                    RbMin = ResB0
                    ResBlockMin = ResBlock
                End If
            Next

            ' for full sampling, keep scanning near-PW until reach AW, Pas starts to increase again
            If second_CPW > -999 Then
                ' we found the new minimum FS for the particular Active wedge distance
                CPW_X = second_CPW
                MinFOS = FSmin_CPW
                Pas = PasMin
                Rb = RbMin
                BlockRes = ResBlockMin
            Else
                ' if our loop above failed to yield a possible new minimum FOS, 
                ' fall back on the initial FOS settings
                fs.ActiveWedgeSurfaces.Clear() 'reset active wedge surfaces before analysis
                ' Each fallback commits the best values found so far in the same form as the final
                ' commit. Each wedge list holds one surface at index 0, and the active wedge is
                ' locked.
                fs.CreateActiveWedgeSurface(CAW_X)
                fs.CriticalActiveWedge = 0
                fs.ActiveWedgeForces.Add(Act)
                fs.ActiveWedgeResistances.Add(Res)
                fs.ActiveWedgeStartDistance = CAW_X
                fs.ActiveWedgeLocked = True
                fs.PassiveWedgeLocations.Clear()
                fs.PassiveWedgeSurfaces.Clear()
                fs.CreatePassiveWedgeSurface(CPW_X)
                fs.CriticalPassiveWedge = 0
                fs.PassiveWedgeForces.Add(Pas)
                fs.PassiveWedgeResistances.Add(Rb)
                fs.AssumedCriticalPassiveWedgeDistance = CPW_X
                fs.PassiveWedgeLocations.Add(CPW_X)
                fs.PassiveWedgeLocations.Add(CPW_X)
                ' Cell (0, 0) pairs critical active wedge 0 with critical passive wedge 0.
                fs.CentralBlockResistances(0, 0) = BlockRes
                fs.FactorsOfSafety(0, 0) = MinFOS
                fs.Analyzed = True
                Return
            End If

            '*************************************************************
            'at this point we have found the min Fos and associated CPW given
            'the increasing CAW
            report.WriteLine()
            report.WriteLine("           PASSIVE WEDGE DATA")
            report.WriteLine()
            report.WriteLine($"    P.W. LOC.{CPW_X,8:F2} FT.   DP ={Pas,10:F1}   RP = {Rb,10:F1}")
            report.WriteLine()
            report.WriteLine("           ACTIVE WEDGE DATA")
            report.WriteLine()
            report.WriteLine("    DISTANCE       DA          RA          RB        FS")
            report.WriteLine()

            '**************************************************************
            ' Search for critical Active Wedge for the critical Passive Wedge
            ' beginning with the previously identified critical Active Wedge
            ' location
            '**************************************************************
            FSmin_CPW = 999999
            CAW_W_ind = -999
            ActMin = 999999
            ResMin = 999999
            ResBlockMin = 999999


            '**************************************************************
            ' Check the far upstream (from the downstream bank - rt. looking upstream)
            ' active wedge locations as well as the reduced active wedge force
            ' locations. The returns are stored in the array:
            '       fs.ActiveWedgeSurfaces 
            '**************************************************************
            Dim currftohead As Double
            Dim k As Integer = 0

            'for bank scans
            Dim tempMaxDistance As Integer
            If Scan_Type = ScanType.Bank Then
                ' This is the search window past the current critical active wedge: 150 for bank
                ' scans and 30 otherwise. It is re-extended whenever a lower FS is found.
                tempMaxDistance = 150
            Else
                tempMaxDistance = 30 'this is fairly arbitrary
            End If
            tempMaxDistance += CAW_X
            ' Starting one step back means the first pass of the loop tests CAW_X itself.
            CAW_loc = CAW_X - 5
            Do
                CAW_loc += 5
                If CAW_loc > tempMaxDistance Then Exit Do

                'don't allow CCAW to move upstream past PW - table's not the place to be
                If CAW_loc > CPW_X Then
                    Exit Do
                End If

                '*************************************************
                ' if a levee scan, give up if haven't matched the starting FS within five steps
                If Scan_Type = ScanType.Levee And k > 5 Then Exit Do


                'ensure room for the active wedge is kept available
                currftohead = fs.PassiveWedgeSurfaces.Item(0).MaxY
                currftohead *= 0.7
                'ensure a distance of at least 15 feet
                If currftohead < 15 Then currftohead = 15

                'a fixed distance is used
                currftohead = 15

                ' Only the fixed 15 reaches this test. With CPW_X 100 and a start of 40, the
                ' tested locations are 40, 45, ..., 85; 90 leaves a gap of 10 and ends the search.
                If (CPW_X - CAW_loc) < currftohead Then Exit Do

                'Reset active wedge surfaces before analysis
                fs.ActiveWedgeSurfaces.Clear()
                'Create an active wedge surface
                'NOTE: Two user options: on either downstream slip plane(toe) or just extended downstream.
                actsurfid = fs.CreateActiveWedgeSurface(CAW_loc)

                ' calculate the force due to the active wedge with this index
                Act0 = fs.CalculateActiveWedgeForce(actsurfid)

                'Get resistance
                Res0 = fs.CalculateActiveWedgeResistance(actsurfid)

                'skip active wedges with a negative force
                If Act0 < 0.0F Then Continue Do
                ' Unlike the initial active wedge, a negative DA skips the position instead of
                ' being clamped.
                If Res0 < 0.0F Then Res0 = 0

                'test whether active wedge force exceeds passive force before it is worth having the AW
                If Act0 < Pas Then Continue Do

                'compute central block resistance
                ResBlock = fs.CalculateCentralBlockResistance(CAW_loc, CPW_X)
                'ensure always having resistance at least 0 to keep things from going squirrelly
                If ResBlock < 0.0F Then ResBlock = 0

                'compute factor of safety
                FS0 = (Res0 + ResBlock + Rb) / (Act0 - Pas)

                report.WriteLine($"  {CAW_loc,8:F2}    {Act0,11:F1}    {Res0,11:F1}    {ResBlock,11:F1}    {FS0,9:F3}")

                If FS0 < FSmin_CPW Then
                    FSmin_CPW = FS0
                    CAW_W_ind = CAW_loc
                    ActMin = Act0
                    ResMin = Res0
                    ResBlockMin = ResBlock
                    ' k counts only consecutive rows that were written without improving the FS.
                    ' Positions skipped by Continue Do leave it unchanged.
                    k = 0
                    If Scan_Type = ScanType.Bank Then
                        tempMaxDistance = 150
                    Else
                        tempMaxDistance = 30 'this is fairly arbitrary
                    End If
                    ' Each new minimum pushes the window out again from the new location. For a
                    ' bank scan, a best at 70 extends the limit to 220.
                    tempMaxDistance += CAW_loc
                Else
                    'count the steps made without lowering the FS
                    k += 1
                End If
            Loop

            ' First find the min FOS along critical active wedge surfaces
            If CAW_W_ind > -999 Then
                ' The first step of the active search tests CAW_X itself against the same passive
                ' values, so when it is not skipped, the minimum taken here is never above the one
                ' from the passive search.
                CAW_X = CAW_W_ind
                MinFOS = FSmin_CPW
                Act = ActMin
                Res = ResMin
                BlockRes = ResBlockMin
            Else
                ' if our loop above failed to yield a possible new minimum FOS, 
                ' fall back on the prior FOS settings
                fs.ActiveWedgeSurfaces.Clear() 'reset active wedge surfaces before analysis
                fs.CreateActiveWedgeSurface(CAW_X)
                fs.CriticalActiveWedge = 0
                fs.ActiveWedgeForces.Add(Act)
                fs.ActiveWedgeResistances.Add(Res)
                fs.ActiveWedgeStartDistance = CAW_X
                fs.ActiveWedgeLocked = True
                fs.PassiveWedgeLocations.Clear()
                fs.PassiveWedgeSurfaces.Clear()
                fs.CreatePassiveWedgeSurface(CPW_X)
                fs.CriticalPassiveWedge = 0
                fs.PassiveWedgeForces.Add(Pas)
                fs.PassiveWedgeResistances.Add(Rb)
                fs.AssumedCriticalPassiveWedgeDistance = CPW_X
                fs.PassiveWedgeLocations.Add(CPW_X)
                fs.PassiveWedgeLocations.Add(CPW_X)
                fs.CentralBlockResistances(0, 0) = BlockRes
                fs.FactorsOfSafety(0, 0) = MinFOS
                fs.Analyzed = True
                Return
            End If

            report.WriteLine()
            report.WriteLine($"  C.A.W. LOC.{CAW_X,8:F2} FT.   DA ={Act,10:F1}   RA ={Res,10:F1}")
            report.WriteLine($"    P.W. LOC.{CPW_X,8:F2} FT.")
            report.WriteLine()
            report.WriteLine("   DISTANCE         DP             RP             RB            FS")
            report.WriteLine()

            ' Now try to lower the min FOS by moving the critical passive wedge
            ' for the critical active wedge
            FSmin_CPW = 999999
            second_CPW = -999
            PasMin = 999999
            RbMin = 999999
            ResBlockMin = 999999

            ' The final passive search reuses the critical active wedge's DA and RA and steps down
            ' by 5 to CAW_X + 4. For example, endX 100 and CAW_X 60 give 100, 95, ..., 65.
            For CPW_loc = endX To CAW_X + 4 Step -5
                'Reset the passive wedge surfaces.
                fs.PassiveWedgeSurfaces.Clear()
                'Create a new passive wedge surface at this location.
                'If createPassiveWedgeSurface results in a negative integer then this 
                'means that it was not able to find valid foundation points for the
                'passive wedge i.e. the X value is too large. We should have already
                'checked for this condition.
                If fs.CreatePassiveWedgeSurface(CPW_loc) < 0 Then
                    'out of CPWs to test - CAW_X is not able to reduce FOS low enough to ever fail
                    Throw New Exception(String.Format("Could not create passive wedge at {0}.", CPW_loc))
                End If


                'Compute the passive wedge force and resistance of the new passive wedge surface.
                Pas0 = fs.CalculatePassiveWedgeForce(0)

                If Pas0 < 0.0F Then Pas0 = 0
                ' As in the searches above, a passive wedge that outweighs the critical active
                ' force is dropped without a report row, so no negative FS becomes the minimum.
                If Act < Pas0 Then Continue For

                ResB0 = fs.CalculatePassiveWedgeResistance(0)

                'ensure always having passive wedge resistance of at least 0 to keep things 
                ' from going squirrelly

                If ResB0 < 0.0F Then ResB0 = 0

                'As CPW moves downstream the resblock increases and ResB0 decreases, FS tends to increase
                ' so the minimum FOS is sought by moving the CPW up stream
                ResBlock = fs.CalculateCentralBlockResistance(CAW_X, CPW_loc)

                'ensure always having resistance at least 0 to keep things from going squirrelly
                If ResBlock < 0.0F Then ResBlock = 0

                ' Act and Res are the critical active wedge values fixed by the search above; only
                ' the passive side and the central block change here.
                FS0 = (Res + ResBlock + ResB0) / (Act - Pas0)
                report.WriteLine($"  {CPW_loc,8:F2}    {Pas0,11:F1}    {ResB0,11:F1}    {ResBlock,11:F1}    {FS0,9:F3}")

                If FS0 < FSmin_CPW Then
                    FSmin_CPW = FS0
                    second_CPW = CPW_loc     'initial test - don't calculate Min FOS yet
                    PasMin = Pas0
                    RbMin = ResB0
                    ResBlockMin = ResBlock
                End If
            Next


            'get FOS that corresponds with the critical passive wedge
            If (second_CPW > -999) Then
                CPW_X = second_CPW
                MinFOS = FSmin_CPW
                Pas = PasMin
                Rb = RbMin
                BlockRes = ResBlockMin
            Else
                ' if previous failed to find minimum, before, fall back on prior values
                fs.ActiveWedgeSurfaces.Clear() 'reset active wedge surfaces before analysis
                fs.CreateActiveWedgeSurface(CAW_X)
                fs.CriticalActiveWedge = 0
                fs.ActiveWedgeForces.Add(Act)
                fs.ActiveWedgeResistances.Add(Res)
                fs.ActiveWedgeStartDistance = CAW_X
                fs.ActiveWedgeLocked = True
                fs.PassiveWedgeLocations.Clear()
                fs.PassiveWedgeSurfaces.Clear()
                fs.CreatePassiveWedgeSurface(CPW_X)
                fs.CriticalPassiveWedge = 0
                fs.PassiveWedgeForces.Add(Pas)
                fs.PassiveWedgeResistances.Add(Rb)
                fs.AssumedCriticalPassiveWedgeDistance = CPW_X
                fs.PassiveWedgeLocations.Add(CPW_X)
                fs.PassiveWedgeLocations.Add(CPW_X)
                fs.CentralBlockResistances(0, 0) = BlockRes
                fs.FactorsOfSafety(0, 0) = MinFOS
                fs.Analyzed = True
                Return
            End If

            '**************************************************************
            ' Now that we have found the minimum FOS,
            ' save the critical passive wedge so it can be retrieved after
            ' factor of safety is computed.
            '**************************************************************
            report.WriteLine()
            report.WriteLine($"  C.P.W. LOC.{CPW_X,8:F2} FT.      MIN FS ={MinFOS,7:f2}")
            report.WriteLine()

            '**************************************************************
            ' in order to add new CPW to passive wedge list, need to first
            ' reset passive wedge surfaces with critical passive wedge loc
            ' and as last step before adding new locations.
            '**************************************************************

            'reset active wedge surfaces before analysis
            fs.ActiveWedgeSurfaces.Clear()
            ' The critical wedges are rebuilt from scratch so that the surface lists hold only
            ' them. That is why CriticalActiveWedge, CriticalPassiveWedge and the (0, 0) array
            ' cells all refer to index 0.
            fs.CreateActiveWedgeSurface(CAW_X)
            fs.CriticalActiveWedge = 0
            fs.ActiveWedgeForces.Add(Act)
            fs.ActiveWedgeResistances.Add(Res)
            fs.ActiveWedgeStartDistance = CAW_X
            fs.ActiveWedgeLocked = True
            fs.PassiveWedgeLocations.Clear()
            fs.PassiveWedgeSurfaces.Clear()
            fs.CreatePassiveWedgeSurface(CPW_X)
            fs.CriticalPassiveWedge = 0
            fs.PassiveWedgeForces.Add(Pas)
            fs.PassiveWedgeResistances.Add(Rb)
            fs.AssumedCriticalPassiveWedgeDistance = CPW_X
            fs.PassiveWedgeLocations.Add(CPW_X)
            fs.PassiveWedgeLocations.Add(CPW_X)
            fs.CentralBlockResistances(0, 0) = BlockRes
            fs.FactorsOfSafety(0, 0) = MinFOS
            fs.Analyzed = True


        Catch ex As Exception
            ' As in ScanStratum_2a, a thrown error leaves fs.Analyzed False, and the ByRef results
            ' may hold values from an unfinished step.
            ts.TraceEvent(TraceEventType.Information, 1, ex.Message)
            Trace.WriteLine(ex.Message)
        End Try

    End Sub

    '	Add a new passive wedge at the next location becoming a
    '   new failure surface.
    Public Function AddNewPassiveWedge(ByVal iFS As Integer) As Boolean
        Dim fsnew As FailureSurface
        fsnew = FailureSurfaces(iFS)

        'increment X location by the increment for this model
        'get the last passive wedge so we can extend it by the passive wedge interval
        Dim iLast As Integer = fsnew.PassiveWedgeLocations.Count - 1
        Dim PW_X As Double
        If (iLast >= 0) Then
            PW_X = fsnew.PassiveWedgeLocations.Item(iLast)
        Else
            ' no passive wedges in list yet
            PW_X = fsnew.AssumedCriticalPassiveWedgeDistance
        End If
        PW_X = PW_X + 2
        If PW_X > fsnew.MaxDistance Then
            'PW is at an S-step
            Dim sLogMsg As String = "Cannot Create Passive Wedge"
            ts.TraceEvent(TraceEventType.Information, 2, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        End If
        ' The result is returned by assigning to the function name.
        AddNewPassiveWedge = AddNewPassiveWedge(iFS, PW_X)
    End Function

    ''' <summary>
    ''' The location list and the passive surface list must share indexes. Each rejection after the
    ''' location is added removes the entry again, so the lists stay the same length.
    ''' </summary>
    Public Function AddNewPassiveWedge(ByVal iFS As Integer, ByVal location As Double) As Boolean
        Dim fsnew As FailureSurface
        fsnew = FailureSurfaces(iFS)
        If location > fsnew.MaxDistance Then
            'PW is trying to extend an S step
            Dim sLogMsg As String = "Cannot Create Passive Wedge"
            ts.TraceEvent(TraceEventType.Information, 2, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        End If
        fsnew.PassiveWedgeLocations.Add(location)
        Dim iNew As Integer = fsnew.PassiveWedgeLocations.Count - 1
        Dim lError As Integer = fsnew.CreatePassiveWedgeSurface(fsnew.PassiveWedgeLocations.Item(iNew))
        If lError < 0 Then
            ' Add failed so remove newly added element so new failure surface stays valid
            fsnew.PassiveWedgeLocations.RemoveAt(iNew)
            Dim sLogMsg As String = "Cannot Create Passive Wedge"
            ts.TraceEvent(TraceEventType.Information, 2, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        ElseIf iNew <> lError Then
            ' Add succeeded but didn't add to same index as location array - Programming Error
            Dim sLogMsg As String = "Programming error - arrays out of sync"
            ' CreatePassiveWedgeSurface must return the index of the new surface, and that index
            ' must equal the position of the new location.
            ts.TraceEvent(TraceEventType.Information, 2, sLogMsg)
            Trace.WriteLine(sLogMsg)
            fsnew.PassiveWedgeLocations.RemoveAt(iNew)
            fsnew.PassiveWedgeSurfaces.RemoveAt(lError)
            Return False
        End If

        If AnalyzePassiveWedge(iFS, lError) Then
            Return True
        Else
            ' AnalyzePassiveWedge adds forces and resistances only when it succeeds, so on failure
            ' only the location and surface need removing.
            fsnew.PassiveWedgeLocations.RemoveAt(iNew)
            fsnew.PassiveWedgeSurfaces.RemoveAt(lError)
            Return False
        End If
    End Function

    '	Analyze the passive wedge<PWS index> given its:
    '   Active wedge critical index. To validate its factor of safety. 
    'assumes fs.Critical_AW already set
    Public Function AnalyzePassiveWedge(ByVal iFS As Integer, ByVal iPWS As Integer) As Boolean
        Dim CentralBlockForce As Double

        Dim fsnew As FailureSurface
        fsnew = FailureSurfaces(iFS)

        'Extract the passive wedge force of the passive wedge surface id (iPWS)
        Dim FpTempCentralBlockPassiveWedge As Double = fsnew.CalculatePassiveWedgeForce(iPWS)
        If FpTempCentralBlockPassiveWedge < 0.0F Then
            Dim sLogMsg As String = "SA: AFS: Bad Passive Wedge (Dp < 0). Stratum: " & fsnew.StratumToCheck.ToString & ", Passive Wedge: " & fsnew.PassiveWedgeSurfaces(iPWS)(0).X.ToString()
            ts.TraceEvent(TraceEventType.Information, 3, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        End If
        'Extract the passive wedge resistance of the passive wedge surface struc passed.
        Dim RpTempCentralBlockPassiveWedge As Double = fsnew.CalculatePassiveWedgeResistance(iPWS)
        If RpTempCentralBlockPassiveWedge < 0.0F Then
            Dim sLogMsg As String = "SA: AFS: Bad Passive Wedge (Rp < 0). Stratum: " & fsnew.StratumToCheck.ToString & ", Passive Wedge: " & fsnew.PassiveWedgeSurfaces(iPWS)(0).X.ToString()
            ts.TraceEvent(TraceEventType.Information, 4, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        End If
        'Compute the resistance of the central block given an active critical surface distance and passive surface distance.
        Dim RbTempCEntralBLockPassiveWedge As Double = fsnew.CalculateCentralBlockResistance(fsnew.ActiveWedgeSurfaces(fsnew.CriticalActiveWedge)(0).X, fsnew.PassiveWedgeSurfaces(iPWS)(0).X)
        If RbTempCEntralBLockPassiveWedge < 0.0F Then
            Dim sLogMsg As String = "SA: AFS: Bad Passive Wedge (Rb < 0). Stratum: " & fsnew.StratumToCheck.ToString & ", Passive Wedge: " & fsnew.PassiveWedgeSurfaces(iPWS)(0).X.ToString()
            ts.TraceEvent(TraceEventType.Information, 5, sLogMsg)
            Trace.WriteLine(sLogMsg)
            Return False
        End If

        'Add the passive wedge force, resistance to the arraylists carrying them.
        fsnew.PassiveWedgeForces.Add(FpTempCentralBlockPassiveWedge)
        fsnew.PassiveWedgeResistances.Add(RpTempCentralBlockPassiveWedge)

        ' add new computations to arrays
        Dim colmax As Integer = fsnew.PassiveWedgeForces.Count
        ' ReDim Preserve can only change the last dimension, so the first must stay
        ' MAX_Active_Wedges_Per_Surface. An upper bound of colmax leaves room for column iPWS.
        ReDim Preserve fsnew.CentralBlockResistances(fsnew.MAX_Active_Wedges_Per_Surface, colmax)
        fsnew.CentralBlockResistances(fsnew.CriticalActiveWedge, iPWS) = RbTempCEntralBLockPassiveWedge
        ReDim Preserve fsnew.CentralBlockForces(fsnew.MAX_Active_Wedges_Per_Surface, colmax)
        CentralBlockForce = 0
        ' Central block force is always recorded as zero for an added passive wedge.
        fsnew.CentralBlockForces(fsnew.CriticalActiveWedge, iPWS) = CentralBlockForce
        'active wedge critical force
        Dim ActWedgeForce As Double = fsnew.CriticalActiveWedgeForce
        Dim ActWedgeResistance As Double = fsnew.CriticalActiveWedgeResistance

        'compute new factor of safety
        ReDim Preserve fsnew.FactorsOfSafety(fsnew.MAX_Active_Wedges_Per_Surface, colmax)
        ' This is the same FS formula as the scan, using the stored critical active wedge force
        ' and resistance.
        Dim singleFs As Double = (ActWedgeResistance + RbTempCEntralBLockPassiveWedge + RpTempCentralBlockPassiveWedge) / (ActWedgeForce - FpTempCentralBlockPassiveWedge)
        fsnew.FactorsOfSafety(fsnew.CriticalActiveWedge, iPWS) = singleFs
        Return True
    End Function

#End Region

End Class
