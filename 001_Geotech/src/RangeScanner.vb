' Runs slope stability scans one range at a time and writes the results to a text report, to
' per-range .OUT, plot and .UPL files, and to database tables. ScanRanges drives a scan from
' ranges stored in the database. ScanSurvey drives one from a survey file that ReadSurveyFile must
' load first into the shared Ranges, Stations and CrossSections dictionaries. For each range, both
' build a StabilityAnalyzer from a subsurface file and replace its top profile with the measured
' ground surface, adding a lowered rock profile from GetRock when stone berm data exist. They then
' pass the analyzer to ScanRange_2, which scans the eligible strata and keeps the lowest factor of
' safety; ScanRange_3 scans one chosen stratum instead. Every run first inserts a PROGRAM_RUNS
' row, and the identity value of that row tags the SAFETY rows the run writes.
Option Explicit On
Imports SvyDrv
Imports System.Data.OleDb
Imports System.IO

Public Class RangeScanner
    ''' <summary>
    ''' The four connection strings serve different tables. CI holds END_POINTS and the stone berm
    ''' surveys, Geotech holds RANGE_INDEX, RiverData feeds CIRangeReader surface profiles, and
    ''' SafetyFactors receives the PROGRAM_RUNS and SAFETY inserts.
    ''' </summary>
    Private mConnStringGeotech As String
    Private mConnStringCI As String
    Private mConnStringRiverData As String
    Private mConnStringSafetyFactors As String
    ''' <summary>
    ''' Folder that is joined with the FILE_NAME values from RANGE_INDEX to locate each subsurface
    ''' file.
    ''' </summary>
    Private mSubSurfaceFileDirectory As String
    Private Scan_Type As ScanType
    ''' <summary>
    ''' Holds the reader for the range being scanned and is replaced for every range. ScanRange_2
    ''' and ScanRange_3 pass it to the plot export, so it should belong to the analyzer being
    ''' scanned.
    ''' </summary>
    Private SSFR As SSFileReader
    ''' <summary>
    ''' ReadSurveyFile fills Ranges, Stations and CrossSections together under the same counter,
    ''' which starts at 1. One key therefore reads all three, and ScanSurvey relies on that.
    ''' </summary>
    Public Ranges As New Dictionary(Of Integer, String)
    Public Stations As New Dictionary(Of Integer, String)
    Public CrossSections As New Dictionary(Of Integer, ICrossSection)
    ''' <summary>
    ''' Every message in this class goes both to this TraceSource and to Trace.WriteLine.
    ''' </summary>
    Private ReadOnly ts As New TraceSource("StabilityWithUplift")
    ''' <summary>
    ''' Only stores the settings; no connection or file is opened until a scan method runs.
    ''' </summary>
    Sub New(ByVal connStringCI As String, ByVal connStringGeotech As String, ByVal connStringRiverData As String, ByVal subSurfaceFileDirectory As String, ByVal connStringSafetyFactors As String)
        mConnStringCI = connStringCI
        mConnStringGeotech = connStringGeotech
        mConnStringRiverData = connStringRiverData
        mSubSurfaceFileDirectory = subSurfaceFileDirectory
        mConnStringSafetyFactors = connStringSafetyFactors
    End Sub
    ''' <summary>
    ''' This form leaves every connection string and the subsurface folder as Nothing.
    ''' ReadSurveyFile needs none of them, but every scan method opens connections and files with
    ''' them.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Scans each CI range from Upper_Range through Lower_Range at one revetment and writes
    ''' SF-&lt;Revet_Code&gt;&lt;B|L&gt;.txt into Output_Folder. It returns False when no END_POINTS
    ''' row starts the span or no RANGE_INDEX row overlaps it. A range that lacks an SS file, a
    ''' readable SS file or CI surface data is only traced and skipped, and the method still returns
    ''' True.
    ''' </summary>
    Public Function ScanRanges(River_Code As Integer, Baseline_Year As String, Revet_Name As String, Revet_Code As String, Upper_Range As String, Lower_Range As String, Survey_Year As String, Scan_Type As ScanType, AW_Offset As Double, Output_Folder As String) As Boolean
        Dim UpperSeqID As Long = 0
        Dim LowerSeqID As Long = 0
        Dim SCAN_TYPE_DSCR As String
        Dim FilenameRoot As String
        Dim AW_Description As String
        Dim RangeList As New Dictionary(Of Integer, String)
        Dim StationList As New Dictionary(Of Integer, String)
        Dim program_run_id As String
        Dim safetyReport As StreamWriter
        Dim Line As String

        Dim ValuesRead As Boolean
        Dim LOfficeFilename As String


        Dim rangeSSfileList As List(Of String)
        Dim ssFileXref As Dictionary(Of String, String)
        Dim SummaryRec As String


        ' Any ScanType other than Bank is treated as levee. The description text selects
        ' RANGE_INDEX rows and is written to the report and tables, while the letter ends the
        ' report file name.
        If Scan_Type = Geotech.RangeScanner.ScanType.Bank Then
            SCAN_TYPE_DSCR = "BANK"
            FilenameRoot = "B"
            AW_Description = String.Format("A. W. FROM RIVER = {0}", AW_Offset)
        Else
            SCAN_TYPE_DSCR = "LEVEE"
            FilenameRoot = "L"
            AW_Description = ""
        End If


        program_run_id = ""
        '********************************************************
        'record the run start with parameters in PROGRAM_RUNS table
        '********************************************************
        Using con As New OleDbConnection(Me.mConnStringSafetyFactors)
            ' The run row is inserted before any range check, so a PROGRAM_RUNS record exists even
            ' when the method later returns False.
            con.Open()
            Dim cmd As OleDbCommand = New OleDbCommand
            cmd.CommandType = CommandType.Text
            ' OleDb binds the ? placeholders by position, not by the names given to AddWithValue.
            ' The parameters must therefore be added in the column order of this statement.
            cmd.CommandText = "INSERT INTO PROGRAM_RUNS ([PROGRAM_VERSION],[RUN_DATE],[RUN_TIME],[LOCATION_NAME],[SCAN_TYPE],[A_W_OFFSET],[SURVEY]) VALUES (?,?,?,?,?,?,?)"
            cmd.Parameters.AddWithValue("@program_version", "0.0.0.1")
            cmd.Parameters.AddWithValue("@run_date", Date.Today.ToShortDateString)
            cmd.Parameters.AddWithValue("@run_time", DateTime.Now.TimeOfDay)
            cmd.Parameters.AddWithValue("@location_name", Revet_Name)
            cmd.Parameters.AddWithValue("@scan_type", SCAN_TYPE_DSCR)
            cmd.Parameters.AddWithValue("@a_w_offset", AW_Offset)
            cmd.Parameters.AddWithValue("@survey", Survey_Year)
            cmd.Connection = con
            Dim recsAffected As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            Dim cmd_gid As New OleDbCommand
            ' @@IDENTITY is read on the same open connection right after the insert, so it yields
            ' the key of the PROGRAM_RUNS row just added. Closing the connection between the two
            ' commands would lose it.
            cmd_gid.CommandText = "SELECT @@IDENTITY"
            cmd_gid.Connection = con
            ' The key is carried as a string into ScanRange_2, which stores it in SAFETY.RUN_ID.
            program_run_id = cmd_gid.ExecuteScalar().ToString
            cmd_gid.Dispose()
            con.Close()
        End Using

        'first find the seq_id values of upper range and lower range
        'we do that so that we can grab only those ranges which fall within the upper and lower range and not all the ranges in CI DB
        Using conCI As New OleDbConnection(Me.mConnStringCI)
            Dim cmd As OleDbCommand
            Dim rdr As OleDbDataReader
            Dim found_upper As Boolean
            Dim found_lower As Boolean
            Dim foundFirstRange As Boolean
            ' Parameters are added in the order river, year, location to match the WHERE clause,
            ' because binding is positional. Ordering by SEQ_ID lets the loop below walk down the
            ' ranges between the two named limits.
            Dim sqlStr As String = "Select * from END_POINTS Where RIVER_CODE=@riverCode And YEAR=@baselineYear And REVET_LOCATION=@locationCode " & _
            "Order By SEQ_ID"


            foundFirstRange = False
            found_upper = False
            found_lower = False

            cmd = New OleDbCommand(sqlStr, conCI)
            cmd.Parameters.AddWithValue("@riverCode", River_Code)
            cmd.Parameters.AddWithValue("@baselineYear", Baseline_Year)
            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)

            conCI.Open()
            rdr = cmd.ExecuteReader()

            ' Rows before the one whose RANGE equals Upper_Range are skipped. From that row on,
            ' every row is stored, up to and including the first row equal to Lower_Range, where
            ' reading stops. Example: SEQ_IDs 7 to 12, with the upper range at 8 and the lower at
            ' 10, give RangeList keys 8, 9 and 10. If Upper_Range never matches, RangeList stays
            ' empty; if Lower_Range never follows it, every later row is collected and LowerSeqID
            ' keeps 0.
            While (rdr.Read())
                If rdr("RANGE") = Upper_Range Then
                    found_upper = True
                    foundFirstRange = True
                    'this range in CI DB matches the upper range limit, so find the corresponding seq_id
                    UpperSeqID = rdr("SEQ_ID")
                Else
                    ' found_upper is reset on every non-matching row, but foundFirstRange stays
                    ' True once set, so collection goes on.
                    found_upper = False
                End If

                If Not foundFirstRange Then
                    Continue While
                End If

                ' Both lists are keyed by SEQ_ID, so a repeated SEQ_ID in the result makes Add
                ' throw.
                RangeList.Add(rdr("SEQ_ID"), rdr("RANGE"))
                StationList.Add(rdr("SEQ_ID"), rdr("STATION"))


                'this range in CI DB matches the lower range limit, so find the corresponding seq_id
                If rdr("RANGE") = Lower_Range Then
                    found_lower = True
                    LowerSeqID = rdr("SEQ_ID")
                    Exit While
                End If
            End While
            rdr.Close()
            conCI.Close()
        End Using


        '2.Read SS Files list for this range from SS Index Table
        '3.Read all data from those SS files that fall between upper and lower ranges
        '4.Sort the data segments in ascending order by upper range. like 25-00, 26-345, 28-00, etc
        '5.Y coordinate is lower range in the file being read except for the last range, which is the Upper Range. Find Y for the upper range.
        '6.get geologic profile for each segment from SS File

        '1.Find seq_ids for upper and lower ranges

        If RangeList.Count = 0 Then
            ' An empty list means Upper_Range was not found for this river, baseline year and
            ' revetment.
            SummaryRec = String.Format("No data found for in LOCATIONS table for {0} {1}", River_Code, Revet_Code)
            Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
            Trace.WriteLine(SummaryRec)
            Return False
        End If

        ssFileXref = New Dictionary(Of String, String)
        rangeSSfileList = New List(Of String)

        Using con2 As New OleDbConnection(Me.mConnStringGeotech)
            Dim cmd2 As OleDbCommand
            Dim rdr2 As OleDbDataReader
            Dim found_upper As Boolean
            Dim found_lower As Boolean
            Dim foundFirstRange As Boolean
            Dim UpperRangeSeqID As Long
            Dim LowerRangeSeqID As Long
            Dim sqlStr2 As String


            ssFileXref.Clear()
            rangeSSfileList.Clear()
            found_upper = False
            found_lower = False
            foundFirstRange = False

            'find seq_ids for the first range and last range
            '2.Read SS Files list for this range from SS Index Table
            'find all ss files between our first range and last range
            'sort records in RANGE_INDEX table in ascending order by seq_id, based on upper_range_seq_id
            sqlStr2 = "Select * from RANGE_INDEX Where TYPE IN ('MRLLIMIT','MRRLIMIT','ATCRLMIT') And RIVER_CODE=@riverCode And REVETMENT_CODE=@locationCode And SCAN_TYPE=@scanType Order By UPPER_RANGE_SEQ_ID"

            ' Parameters again follow the WHERE order (river, revetment, scan type). Only the
            ' three listed TYPE values and rows of the current scan type come back, sorted by
            ' their upper SEQ_ID.
            cmd2 = New OleDbCommand(sqlStr2, con2)
            cmd2.Parameters.AddWithValue("@riverCode", River_Code)
            cmd2.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd2.Parameters.AddWithValue("@scanType", SCAN_TYPE_DSCR)
            con2.Open()
            rdr2 = cmd2.ExecuteReader()

            While (rdr2.Read())
                ' Each RANGE_INDEX row covers SEQ_IDs from UPPER_RANGE_SEQ_ID to
                ' LOWER_RANGE_SEQ_ID. The two tests below keep only rows that overlap the
                ' requested span from UpperSeqID to LowerSeqID.
                UpperRangeSeqID = rdr2("UPPER_RANGE_SEQ_ID")
                LowerRangeSeqID = rdr2("LOWER_RANGE_SEQ_ID")

                'lower range of the SS File is less than the upper range limit we received in argument. so skip the record
                If LowerRangeSeqID < UpperSeqID Then
                    Continue While
                End If

                'upper range of the SS file record is greater than our lower range limit, so skip it
                If UpperRangeSeqID > LowerSeqID Then
                    Continue While
                End If

                'the SS file range is greater than our upper range of interest and its lower range is lessed than our lower range of interest.
                'so use this SS file
                '3.Read all data from those SS files that fall between upper and lower ranges
                For Each rangeInfo In RangeList
                    ' Within an overlapping row, each requested range whose SEQ_ID lies inside the
                    ' row's span is mapped to that row's file. Example: for a request of 10 to 20,
                    ' a row spanning 5 to 12 maps the ranges at 10, 11 and 12, while a row
                    ' spanning 21 to 30 was skipped above because 21 > 20. A range covered by two
                    ' rows makes Add throw on the duplicate range name.
                    If rangeInfo.Key >= UpperRangeSeqID And rangeInfo.Key <= LowerRangeSeqID Then
                        ssFileXref.Add(rangeInfo.Value, rdr2("FILE_NAME"))
                    End If
                Next

                ' This list only records that some index row matched; the per-range lookup uses
                ' ssFileXref.
                rangeSSfileList.Add(rdr2("FILE_NAME"))

            End While

            rdr2.Close()
            con2.Close()

        End Using

        ' Without an overlapping RANGE_INDEX row no range can be scanned, so the method stops
        ' before creating the report.
        If rangeSSfileList.Count = 0 Then
            SummaryRec = String.Format("No SS File found for : {0} {1} {2} {3}", River_Code, Revet_Code, Upper_Range, Lower_Range)
            Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
            Trace.WriteLine(SummaryRec)
            Return False
        End If


        'send l. office file name for each range
        'for each file name, call SS file reader, Call CI range reader Then call analyzer
        'call SS reader with ss file name
        'call CI reader with river code, location code, type and range
        'call ata from CI reader to SS analyzer







        LOfficeFilename = Output_Folder & "\SF-" & Revet_Code & FilenameRoot & ".txt"


        ' Opened with append False, so an earlier report for the same revetment and scan type is
        ' overwritten. It stays open through the whole loop, and ScanRange_2 writes one line per
        ' scanned range into it.
        safetyReport = New StreamWriter(LOfficeFilename, False)
        Line = "REVETMENT=" & Revet_Name & "  CI DATABASE SURVEY=" & Survey_Year & "  " & SCAN_TYPE_DSCR & "  " & AW_Description
        safetyReport.WriteLine(Line)
        Line = "STATION       RANGE     MIN. S.F.   ELEVATION    LAYER  LOCATION   FILENAME"
        safetyReport.WriteLine(Line)
        Line = "----------    -----     ---------   ---------    -----  --------   --------"
        safetyReport.WriteLine(Line)


        Dim spm As Integer
        spm = 0

        For Each rangeInfo In RangeList

            'rangeInfo.Key = SEQ_ID
            'rangeInfo.Value = RANGE from CI DB
            Dim ssFile As String = ""

            ' Ranges in RangeList with no SS file mapping are traced and skipped. ssFile receives
            ' the name, but the lines below look it up again by range.
            If Not ssFileXref.TryGetValue(rangeInfo.Value, ssFile) Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "No SS File for: " & rangeInfo.Value.ToString)
                Trace.WriteLine("No SS File for: " & rangeInfo.Value.ToString)
                Continue For
            End If
            Me.ts.TraceEvent(TraceEventType.Information, 2, String.Format("Scan Range: {0} SS: {1}", rangeInfo.Value, ssFileXref(rangeInfo.Value)))
            Trace.WriteLine(String.Format("Scan Range: {0} SS: {1}", rangeInfo.Value, ssFileXref(rangeInfo.Value)))
            Dim station As String
            Dim rangeAnalyzer As StabilityAnalyzer
            Dim str As String

            ' StationList was filled with the same SEQ_ID keys as RangeList, so this lookup cannot
            ' miss.
            station = StationList(rangeInfo.Key)
            rangeAnalyzer = New StabilityAnalyzer
            ' Each range gets a fresh analyzer, and the reader is bound to it so that Read fills
            ' that analyzer's profiles, strata and borings. The reader is kept on the instance for
            ' the plot export in ScanRange_2.
            Me.SSFR = New SSFileReader(rangeAnalyzer)
            Dim ssFilePath As String = Path.Combine(mSubSurfaceFileDirectory, ssFileXref(rangeInfo.Value))


            If Not SSFR.Read(ssFilePath) Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "Could not read SS file:" & ssFileXref(rangeInfo.Value))
                Trace.WriteLine("Could not read SS file:" & ssFileXref(rangeInfo.Value))
                Continue For
            End If

            '================================================================================
            'get surface profile for this range from CI database
            '================================================================================
            Dim rr As CIRangeReader = New CIRangeReader(mConnStringRiverData)
            ' Ground surface for this range, taken from the river data database for the given
            ' baseline and survey years.
            Dim surface_profile As Profile = rr.Read_2(River_Code, Baseline_Year, Revet_Code, rangeInfo.Value, Survey_Year)

            If surface_profile.Count = 0 Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "No Data Found in CI Database for " & Revet_Code & " " & rangeInfo.Value)
                Trace.WriteLine("No Data Found in CI Database for " & Revet_Code & " " & rangeInfo.Value)
                Continue For
            End If

            '================================================================================
            'add the leftmost point on the range as a dummy point so that the intersect functin
            'below works okay for a sloping surface
            '================================================================================
            Dim point1 As New SurfacePoint
            ' The dummy point copies the first point's elevation, so the surface extends level out
            ' to X = -200. A first point (0, 105.2) gets (-200, 105.2) in front of it.
            point1.X = -200
            point1.Y = surface_profile(0).Y
            surface_profile.Insert(0, point1)


            ' Walks the SS profiles from the deepest upward and stops at the first one whose
            ' highest point is above the ground surface's highest point. If none is, the For loop
            ' ends with k2 = -1 and nothing is removed.
            Dim maxY As Double = surface_profile.MaxY()
            Dim k2 As Integer
            For k2 = rangeAnalyzer.Profiles.Count - 1 To 0 Step -1
                If rangeAnalyzer.Profiles(k2).MaxY() > maxY Then
                    Exit For
                End If
            Next
            ' Drops every profile and stratum above index k2, removing from k2-1 down to 0 so the
            ' remaining indices stay valid, and keeps NumberOfStrata in step. Example: profile
            ' maxima 110, 108, 104, 95 and 90 against a surface maximum of 100 give k2 = 2. The
            ' 110 and 108 profiles and the first two strata go, and the 104 profile becomes index
            ' 0, which the surface replaces below.
            If k2 > 0 Then
                For k3 = k2 To 1 Step -1
                    rangeAnalyzer.Profiles.RemoveAt(k3 - 1)
                    rangeAnalyzer.Strata.RemoveAt(k3 - 1)
                    rangeAnalyzer.NumberOfStrata -= 1
                Next
            End If

            ' The rock profile starts as a copy of the surface, and GetRock lowers it in place
            ' under stone berms when as-built records exist.
            Dim rockProfile As Profile = surface_profile.Copy

            Dim rock_as_built_found = GetRock(River_Code, Revet_Code, rangeInfo.Value, Survey_Year, rockProfile)

            If rock_as_built_found = True Then
                ' The rock layer gets a 40 degree friction angle (about 0.698 rad) and, for each
                ' boring from 1 to NumberOfBorings, one SoilProperties entry with unit weight 78
                ' and no cohesion. It reuses a clone of the analyzer's boring locations.
                Dim rockStratum As New Stratum
                rockStratum.BoringLocations = rangeAnalyzer.Borings.Clone
                rockStratum.SoilFrictionAngle = 40
                rockStratum.SoilFrictionAngleR = 40 * Math.PI / 180.0

                For k1 = 1 To rangeAnalyzer.NumberOfBorings
                    Dim sp As New SoilProperties
                    sp.UnitWtAtCenter = 78
                    sp.CohesionAtCenter = 0.0
                    sp.CohesionAtBottom = 0.0
                    sp.CohesionAtTop = 0.0
                    rockStratum.SoilProps.Add(sp)
                Next

                ' The RK note marks this stratum as rock. ScanRange_2 counts such strata to shift
                ' its start index and skips them, and ScanRange_3 refuses them.
                rockStratum.SoilNote = "RK"
                rangeAnalyzer.Strata.Insert(0, rockStratum)
                rangeAnalyzer.NumberOfStrata += 1
            End If

            ' The top SS profile is replaced in every case. With rock, the surface becomes profile
            ' 0 and the rock profile profile 1, so the rock stratum inserted at index 0 lies
            ' between them.
            rangeAnalyzer.Profiles.RemoveAt(0)
            If rock_as_built_found = True Then
                rangeAnalyzer.Profiles.Insert(0, rockProfile)
            End If
            rangeAnalyzer.Profiles.Insert(0, surface_profile)

            'at this point we should have each profile in the RR as a corresponding MSP stratum and their profiles also. so upper_profile and lower_profile in each stratum is filled in now
            'call this function instead of MergeProfiles2
            rangeAnalyzer.CreateProfilesFromElevations(rock_as_built_found)
            ' Both calls run after the surface and rock profiles are in place and before the
            ' strata get their bounding profiles below.
            rangeAnalyzer.MergeProfiles(rangeAnalyzer.Profiles)

            ' Stratum k is bounded above by profile k and below by profile k+1, so Profiles must
            ' hold at least NumberOfStrata + 1 entries at this point.
            For k = 0 To rangeAnalyzer.NumberOfStrata - 1
                rangeAnalyzer.Strata(k).UpperProfile = rangeAnalyzer.Profiles(k)
                rangeAnalyzer.Strata(k).LowerProfile = rangeAnalyzer.Profiles(k + 1)
            Next

            'loop through the profiles found in ci database for this range and use their station numbers
            'this sub scanstratum basically replicates sub scanstratum in msp

            spm += 1
            Dim new_spm_code As String
            ' spm counts only ranges that reach this point, giving consecutive codes SPM00001,
            ' SPM00002 and so on. The code names the .OUT, .UPL and plot files of the range;
            ' skipped ranges use no number.
            new_spm_code = String.Format("SPM{0:00000}", spm)

            str = String.Format("         {0}", Revet_Name)


            ' Example: station "123+45.67" becomes "12345.67" and is cut to its first six
            ' characters, "12345.", and range "25-00" is written as "2500".
            Dim stationWork = station.Replace("+", "").TrimStart()

            Dim stationLength = stationWork.Length
            If stationLength > 6 Then
                stationLength = 6
            End If

            'the format for the next line is: STA xxxxxx RRR +nn TO PPPPP, where the dashes have to be stripped from RRR
            'the possible lengths of xxxxxx (station numbers) are 1 thru 6
            Dim str2 As String = String.Format("    STA {0,-6} {1} {2} TO {3}", stationWork.Substring(0, stationLength), rangeInfo.Value.ToString.Replace("-", ""), ssFileXref(rangeInfo.Value), new_spm_code)

            ' The title lines are stored on the analyzer, and ScanRange_2 passes them to the plot
            ' export.
            rangeAnalyzer.TitleLine1 = str
            rangeAnalyzer.TitleLine2 = str2

            'rangeInfo.Value = RANGE from CI
            ScanRange_2(rangeAnalyzer, River_Code, Revet_Name, Revet_Code, rangeInfo.Value, Survey_Year, Scan_Type, AW_Offset, Output_Folder, new_spm_code, safetyReport, program_run_id, station)
            ' Flushing after each range keeps the report complete up to the last finished range if
            ' a later one throws.
            safetyReport.Flush()


        Next
        ' The method returns True regardless of how many ranges were actually scanned.
        safetyReport.Close()

        ScanRanges = True
        ValuesRead = True

        Return ValuesRead


    End Function
    ''' <summary>
    ''' Scans the strata of a prepared analyzer, placing a level trial surface at each stratum's
    ''' upper profile, and keeps the lowest non-negative factor of safety. The result goes to the
    ''' .OUT file, the plot files, the report line and the trace. When runID is not Nothing, it also
    ''' goes to a .UPL file and a SAFETY row. The function returns True when it finishes.
    ''' </summary>
    Public Function ScanRange_2(ByRef Analyzer As StabilityAnalyzer, River_Code As Integer, Revet_Name As String, Revet_Code As String, Range As String, Survey_Year As String, Scan_Type As ScanType, AW_Offset As Double, Output_Folder As String, File_Name_Root As String, ByRef safetyReport As StreamWriter, runID As String, Station As String) As Boolean

        Dim StratumNumber As Integer
        Dim kElev As Integer
        Dim AW2PassWdgOffset As Integer
        Dim iStratum As Integer = 1
        Dim maxElev As Integer
        Dim minFOS As Double
        Dim minFOS_AWD As Integer
        Dim minFOS_PWD As Integer
        Dim output_line As String
        Dim scanDist As Double

        Dim FS As Double
        Dim fileName As String
        Dim plotFileRoot As String
        Dim outfileOUT As StreamWriter
        Dim SCAN_TYPE_DSCR As String
        Dim FilenameRoot As String
        Dim OutputFile As String
        Dim Upl As StabilityFileWriter
        Dim upl_filename As String
        Dim ValuesRead As Boolean

        If Scan_Type = Geotech.RangeScanner.ScanType.Bank Then
            SCAN_TYPE_DSCR = "BANK"
            FilenameRoot = "B"
        Else
            SCAN_TYPE_DSCR = "LEVEE"
            FilenameRoot = "L"
        End If

        ' The analyzer's largest X is handed to ScanStratum_2a as the scan distance.
        scanDist = Analyzer.GetMaxX
        OutputFile = Output_Folder & "\" & File_Name_Root & ".OUT"
        ' One .OUT file per range, named after File_Name_Root (the SPM code from both callers) and
        ' overwritten if it exists. ScanStratum_2a writes into it.
        outfileOUT = New StreamWriter(OutputFile, False)
        outfileOUT.WriteLine
        outfileOUT.WriteLine("      *** RANGE SCAN STABILITY ANALYSIS * VERSION: 0.0.0.1 ***")
        outfileOUT.WriteLine
        outfileOUT.WriteLine

        'For strata with RK notes, we don't have to scan in elevation from top down to bottom. rather we use the elevation from data from as built surveys
        'to set the elevation in a strata. So first find the number of rock strata or strata with note RK.
        'We have to add that number to total number of strata to figure out the number of iterations needed on the top most stratum
        Dim rockStrataCount As Integer
        rockStrataCount = 0
        ' Counts every RK stratum anywhere in the list, not just those at the top.
        For i As Integer = 0 To Analyzer.NumberOfStrata - 1
            Dim mStratum As Stratum
            mStratum = CType(Analyzer.Strata.Item(i), Stratum)
            If mStratum.SoilNote = "RK" Then
                rockStrataCount = rockStrataCount + 1
            End If
        Next
        ' Scanning starts at index 1 plus the rock count, so stratum 0 is never scanned. With one
        ' rock stratum, which ScanRanges places at index 0, stratum 1 is also passed over.
        ' Example: five strata with one RK stratum give kStratum values 2 to 4.
        iStratum = iStratum + rockStrataCount

        ' These starting values are what gets reported and stored when no stratum is scanned or
        ' every FS is negative: 999999, layer 0 and elevation -999999.
        minFOS = 999999
        StratumNumber = 0
        maxElev = -999999
        minFOS_AWD = 0
        minFOS_PWD = 0

        For kStratum As Integer = iStratum To Analyzer.NumberOfStrata - 1

            'Scan_Type (levee,bank) is passed to analyzer (from GUI) and analyzer passes it to stratum
            Dim mStratum As Stratum
            mStratum = CType(Analyzer.Strata.Item(kStratum), Stratum)
            ' A rock stratum lying beyond the start index is still skipped here.
            If mStratum.SoilNote = "RK" Then
                Continue For
            End If

            ' The trial surface is level, at the elevation of the first point of the stratum's
            ' upper profile. The active wedge is locked to start at that point's X, and the
            ' passive wedge sits at the profile's last X, which is its only entry in
            ' PassiveWedgeLocations.
            Dim failSurface As New FailureSurface(Analyzer)
            With failSurface
                .StratumToCheck = kStratum
                .AssumedFailureSurfaceElevation = Analyzer.Profiles(kStratum)(0).Y
                .AssumedFailureSurfaceElevation2 = .AssumedFailureSurfaceElevation
                .Sloped = False
                .ActiveWedgeLocked = True
                .ActiveWedgeStartDistance = Analyzer.Profiles(kStratum)(0).X

                Dim lastPointIndex As Integer = Analyzer.Profiles(kStratum).Count - 1
                .AssumedCriticalPassiveWedgeDistance = Analyzer.Profiles(kStratum)(lastPointIndex).X
                .PassiveWedgeLocations.Add(.AssumedCriticalPassiveWedgeDistance)
            End With

            ' The surface joins the analyzer's FailureSurfaces before the scan. AW2PassWdgOffset,
            ' kElev and FS are read back after ScanStratum_2a returns.
            Dim FS_Index As Integer = Analyzer.FailureSurfaces.Add(failSurface)
            'edited version of sub ScanStratum
            Analyzer.ScanStratum_2a(failSurface, Scan_Type, AW_Offset, scanDist, outfileOUT, AW2PassWdgOffset, kElev, FS)

            ' Negative factors are traced and kept out of the minimum. The Elev shown in the
            ' message is that of the last kept minimum (or -999999), not of this stratum.
            If FS < 0.0 Then
                Dim message As String
                message = String.Format("Negative FOS calculated. FOS={0}, Strata={1}, Elev={2}, AW={3}, PW={4}", FS, kStratum + 1, maxElev, AW2PassWdgOffset, kElev)

                Me.ts.TraceEvent(TraceEventType.Information, 1, message)
                Trace.WriteLine(message)
            ElseIf FS < minFOS Then
                minFOS = FS
                StratumNumber = kStratum
                maxElev = CInt(failSurface.AssumedFailureSurfaceElevation)
            End If

        Next
        outfileOUT.Close()

        fileName = File_Name_Root
        plotFileRoot = String.Format("{0}\{1}", Output_Folder, fileName)
        ' A scan of a .upl file has read no SS file, so the plot scales come from the analyzer.
        If Me.SSFR Is Nothing Then Me.SSFR = New SSFileReader(Analyzer) With {.ESCALA = Analyzer.VerticalPlotScaleIncrement, .SCLFAC = Analyzer.HorizontalPlotScaleIncrement, .JSIDE = Analyzer.PlotDirectionControl}
        ' The plot files share the root Output_Folder\<File_Name_Root> with the .OUT file and
        ' carry the two title lines set by the caller.
        Analyzer.ExportToMultiStabilityPlotFile(plotFileRoot, Me.SSFR, Analyzer.TitleLine1, Analyzer.TitleLine2)

        ' The columns are station, range, minimum FS to three decimals, elevation to one decimal,
        ' the zero-based layer index, the scan type and the file root.
        If Not IsNothing(safetyReport) Then
            output_line = String.Format("{0,10}    {1,5}  {2,9:F3}    {3,9:F1}    {4,5:D}   {5,5}       {6,-8}", Station.TrimStart(), Range, minFOS, maxElev, StratumNumber, SCAN_TYPE_DSCR, fileName)
            safetyReport.WriteLine(output_line)
        End If

        output_line = String.Format("{0}       {1,9:F3} {2,9:F1} {3,5:D} {4,5}", Revet_Code, minFOS, maxElev, StratumNumber, SCAN_TYPE_DSCR)

        Me.ts.TraceEvent(TraceEventType.Information, 1, output_line)
        Trace.WriteLine(output_line)

        ' Both callers in this class pass the PROGRAM_RUNS key as a string, so when called from
        ' them the .UPL file and the SAFETY row are written every time.
        If Not IsNothing(runID) Then
            upl_filename = Output_Folder & "\" & File_Name_Root & ".UPL"
            Upl = New StabilityFileWriter
            Upl.Write(Analyzer, upl_filename)


            Using con As New OleDbConnection(Me.mConnStringSafetyFactors)
                con.Open()
                Dim cmd As OleDbCommand = New OleDbCommand
                cmd.CommandType = CommandType.Text
                ' Binding is positional again, so the AddWithValue order must follow this column
                ' list. LAYER stores the zero-based stratum index, and ELEVATION stores the
                ' rounded integer.
                cmd.CommandText = "INSERT INTO SAFETY ([STATION],[RANGE],[MIN_S_F],[ELEVATION],[LAYER],[LOCATION],[FILENAME],[RUN_ID]) VALUES (?,?,?,?,?,?,?,?)"
                cmd.Parameters.AddWithValue("@station", Station.TrimStart)
                cmd.Parameters.AddWithValue("@range", Range)
                cmd.Parameters.AddWithValue("@min_s_f", minFOS)
                cmd.Parameters.AddWithValue("@elevation", maxElev)
                cmd.Parameters.AddWithValue("@layer", StratumNumber)
                cmd.Parameters.AddWithValue("@location", SCAN_TYPE_DSCR)
                cmd.Parameters.AddWithValue("@filename", File_Name_Root)
                cmd.Parameters.AddWithValue("@run_id", runID)
                cmd.Connection = con
                Dim recsAffected As Integer = cmd.ExecuteNonQuery()
                con.Close()
            End Using
        End If
        ScanRange_2 = True
        ValuesRead = True

        Return ScanRange_2
    End Function

    ''' <summary>
    ''' Scans only stratum iStratum, a zero-based index into Strata, of a prepared analyzer, with no
    ''' rock counting. It returns False without writing any file when that stratum is rock.
    ''' Otherwise it writes the same outputs as ScanRange_2 and returns True.
    ''' </summary>
    Public Function ScanRange_3(ByRef Analyzer As StabilityAnalyzer, River_Code As Integer, Revet_Name As String, Revet_Code As String, Range As String, Survey_Year As String, Scan_Type As ScanType, AW_Offset As Double, Output_Folder As String, File_Name_Root As String, ByRef safetyReport As StreamWriter, runID As String, Station As String, iStratum As Integer, StartAW As Double, StartPW As Double) As Boolean

        Dim StratumNumber As Integer
        Dim kElev As Integer
        Dim AW2PassWdgOffset As Integer
        Dim maxElev As Integer
        Dim minFOS As Double
        Dim minFOS_AWD As Integer
        Dim minFOS_PWD As Integer
        Dim output_line As String
        Dim scanDist As Double

        Dim FS As Double
        Dim fileName As String
        Dim plotFileRoot As String
        Dim outfileOUT As StreamWriter
        Dim SCAN_TYPE_DSCR As String
        Dim FilenameRoot As String
        Dim OutputFile As String
        Dim Upl As StabilityFileWriter
        Dim upl_filename As String
        Dim ValuesRead As Boolean
        Dim mStratum As Stratum

        If Scan_Type = Geotech.RangeScanner.ScanType.Bank Then
            SCAN_TYPE_DSCR = "BANK"
            FilenameRoot = "B"
        Else
            SCAN_TYPE_DSCR = "LEVEE"
            FilenameRoot = "L"
        End If

        scanDist = Analyzer.GetMaxX

        'Scan_Type (levee,bank) is passed to analyzer (from GUI) and analyzer passes it to stratum
        mStratum = CType(Analyzer.Strata.Item(iStratum), Stratum)
        ' The check comes before the .OUT file is opened, so refusing a rock stratum leaves no
        ' output behind. The message shows the stratum number counting from 1.
        If mStratum.SoilNote = "RK" Then
            Dim info As String
            info = String.Format("Cannot calculate FOS for rock strata. Stratum = {0}", iStratum + 1)

            Me.ts.TraceEvent(TraceEventType.Information, 1, info)
            Trace.WriteLine(info)
            Return False
        End If

        OutputFile = Output_Folder & "\" & File_Name_Root & ".OUT"
        outfileOUT = New StreamWriter(OutputFile, False)
        outfileOUT.WriteLine
        outfileOUT.WriteLine("      *** RANGE SCAN STABILITY ANALYSIS * VERSION: 0.0.0.1 ***")
        outfileOUT.WriteLine
        outfileOUT.WriteLine


        ' These are the same starting values as in ScanRange_2. With a single stratum they survive
        ' only when FS is negative.
        minFOS = 999999
        StratumNumber = 0
        maxElev = -999999
        minFOS_AWD = 0
        minFOS_PWD = 0

        ' The trial surface is built exactly as in ScanRange_2's loop.
        Dim failSurface As New FailureSurface(Analyzer)
        With failSurface
            .StratumToCheck = iStratum
            .AssumedFailureSurfaceElevation = Analyzer.Profiles(iStratum)(0).Y
            .AssumedFailureSurfaceElevation2 = .AssumedFailureSurfaceElevation
            .Sloped = False
            .ActiveWedgeLocked = True
            .ActiveWedgeStartDistance = Analyzer.Profiles(iStratum)(0).X

            Dim lastPointIndex As Integer = Analyzer.Profiles(iStratum).Count - 1
            .AssumedCriticalPassiveWedgeDistance = Analyzer.Profiles(iStratum)(lastPointIndex).X
            .PassiveWedgeLocations.Add(.AssumedCriticalPassiveWedgeDistance)
        End With

        Dim FS_Index As Integer = Analyzer.FailureSurfaces.Add(failSurface)

        'edited version of sub ScanStratum
        If StartAW <= -9990 Then
            ' A StartAW at or below -9990 selects ScanStratum_2a with AW_Offset and the analyzer's
            ' largest X. Any other value sends StartAW and StartPW to ScanStratum_2b.
            Analyzer.ScanStratum_2a(failSurface, Scan_Type, AW_Offset, scanDist, outfileOUT, AW2PassWdgOffset, kElev, FS)
        Else
            Analyzer.ScanStratum_2b(failSurface, Scan_Type, StartAW, StartPW, outfileOUT, AW2PassWdgOffset, kElev, FS)
        End If

        If FS < 0.0 Then
            Dim message As String
            message = String.Format("Negative FOS calculated. FOS={0}, Strata={1}, Elev={2}, AW={3}, PW={4}", FS, iStratum + 1, maxElev, AW2PassWdgOffset, kElev)

            Me.ts.TraceEvent(TraceEventType.Information, 1, message)
            Trace.WriteLine(message)
        ElseIf FS < minFOS Then
            minFOS = FS
            StratumNumber = iStratum
            maxElev = CInt(failSurface.AssumedFailureSurfaceElevation)
        End If

        outfileOUT.Close()

        fileName = File_Name_Root
        plotFileRoot = String.Format("{0}\{1}", Output_Folder, fileName)
        ' SSFR is passed as it stands: the reader this instance created or assigned last.
        Analyzer.ExportToMultiStabilityPlotFile(plotFileRoot, SSFR, Analyzer.TitleLine1, Analyzer.TitleLine2)

        If Not IsNothing(safetyReport) Then
            ' Carries the same fields as ScanRange_2's report line, but with wider gaps between
            ' the columns.
            output_line = String.Format("{0,10}           {1,5}      {2,9:F3}   {3,9:F1}    {4,5:D}      {5,5}   {6,-8}", Station.TrimStart(), Range, minFOS, maxElev, StratumNumber, SCAN_TYPE_DSCR, fileName)
            safetyReport.WriteLine(output_line)
        End If

        output_line = String.Format("{0}       {1,9:F3} {2,9:F1} {3,5:D} {4,5}", Revet_Code, minFOS, maxElev, StratumNumber, SCAN_TYPE_DSCR)

        Me.ts.TraceEvent(TraceEventType.Information, 1, output_line)
        Trace.WriteLine(output_line)

        If Not IsNothing(runID) Then
            upl_filename = Output_Folder & "\" & File_Name_Root & ".UPL"
            Upl = New StabilityFileWriter
            Upl.Write(Analyzer, upl_filename)


            Using con As New OleDbConnection(Me.mConnStringSafetyFactors)
                con.Open()
                Dim cmd As OleDbCommand = New OleDbCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "INSERT INTO SAFETY ([STATION],[RANGE],[MIN_S_F],[ELEVATION],[LAYER],[LOCATION],[FILENAME],[RUN_ID]) VALUES (?,?,?,?,?,?,?,?)"
                cmd.Parameters.AddWithValue("@station", Station.TrimStart)
                cmd.Parameters.AddWithValue("@range", Range)
                cmd.Parameters.AddWithValue("@min_s_f", minFOS)
                cmd.Parameters.AddWithValue("@elevation", maxElev)
                cmd.Parameters.AddWithValue("@layer", StratumNumber)
                cmd.Parameters.AddWithValue("@location", SCAN_TYPE_DSCR)
                cmd.Parameters.AddWithValue("@filename", File_Name_Root)
                cmd.Parameters.AddWithValue("@run_id", runID)
                cmd.Connection = con
                Dim recsAffected As Integer = cmd.ExecuteNonQuery()
                con.Close()
            End Using
        End If
        ScanRange_3 = True
        ValuesRead = True

        Return ScanRange_3
    End Function
    'after adding overtopping range type, we have to read only overtopping range from this sub. and the overtopped range will always be straight.
    Public Function ReadSurveyFile(InputSurveyFile As String) As Boolean
        Dim ValuesRead As Boolean

        Dim sd As SurveyFactory
        Dim survey As ISurvey
        Dim csIterator As ICrossSectionIterator
        Dim cs As ICrossSection


        ' Clearing first means each call replaces, rather than extends, the previously loaded
        ' survey.
        CrossSections.Clear()
        Ranges.Clear()
        Stations.Clear()
        sd = New SurveyFactory
        survey = sd.OpenSurveyFile(InputSurveyFile)

        csIterator = survey.CrossSections
        cs = csIterator.GetNext
        Dim loopCounter As Integer
        loopCounter = 0

        Do While Not cs Is Nothing
            loopCounter = loopCounter + 1
            CrossSections.Add(loopCounter, cs)
            Dim name As String = cs.AltName
            ' A name without a dash gets one after its first character, followed by the next three
            ' characters. Both "2500" and "25001" become "2-500", and a name shorter than four
            ' characters makes Substring throw.
            If Not name.Contains("-") Then
                name = name.Substring(0, 1) & "-" & name.Substring(1, 3)
            End If
            Ranges.Add(loopCounter, name)
            ' The station is converted with CStr. ScanSurvey later strips its "+" and cuts it to
            ' six characters for the title line.
            Stations.Add(loopCounter, CStr(cs.Station))

            cs = csIterator.GetNext
        Loop

        If Ranges.Count = 0 Then
            Dim summaryRec = String.Format("Error Reading Survey File.")
            Me.ts.TraceEvent(TraceEventType.Information, 1, summaryRec)
            Trace.WriteLine(summaryRec)
            Return False
        End If

        ReadSurveyFile = True
        ValuesRead = True

        Return ValuesRead

    End Function
    ''' <summary>
    ''' Scans every range loaded by ReadSurveyFile for the revetment Name, using the survey's
    ''' cross-section points as the ground surface instead of CI data. It writes
    ''' SF-&lt;Name&gt;&lt;B|L&gt;.txt plus ScanRange_2's per-range outputs, and returns False only
    ''' when RANGE_INDEX has no OTHLIMIT row for Name.
    ''' </summary>
    Public Function ScanSurvey(Name As String, Scan_Type As ScanType, AW_Offset As Double, Output_Folder As String) As Boolean
        Dim Sql As String
        Dim SCAN_TYPE_DSCR As String
        Dim FilenameRoot As String
        Dim AW_Description As String
        Dim program_run_id As String
        Dim safetyReport As StreamWriter
        Dim Line As String

        Dim ValuesRead As Boolean
        Dim LOfficeFilename As String


        Dim rangeSSfileList As List(Of String)
        Dim ssFileXref As Dictionary(Of String, String)
        Dim SummaryRec As String


        If Scan_Type = Geotech.RangeScanner.ScanType.Bank Then
            SCAN_TYPE_DSCR = "BANK"
            FilenameRoot = "B"
            AW_Description = String.Format("A. W. FROM RIVER = {0}", AW_Offset)
        Else
            SCAN_TYPE_DSCR = "LEVEE"
            FilenameRoot = "L"
            AW_Description = ""
        End If


        program_run_id = ""

        SummaryRec = String.Format("Inits complete : {0} ", Name)
        Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
        Trace.WriteLine(SummaryRec)

        '********************************************************
        'record the run start with parameters in PROGRAM_RUNS table
        '********************************************************
        Using con As New OleDbConnection(Me.mConnStringSafetyFactors)
            ' Writes the same run record as ScanRanges but with fixed location and survey text.
            ' The identity key is again read on the same open connection.
            con.Open()
            Dim cmd As OleDbCommand = New OleDbCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "INSERT INTO PROGRAM_RUNS ([PROGRAM_VERSION],[RUN_DATE],[RUN_TIME],[LOCATION_NAME],[SCAN_TYPE],[A_W_OFFSET],[SURVEY]) VALUES (?,?,?,?,?,?,?)"
            cmd.Parameters.AddWithValue("@program_version", "0.0.0.1")
            cmd.Parameters.AddWithValue("@run_date", Date.Today.ToShortDateString)
            cmd.Parameters.AddWithValue("@run_time", DateTime.Now.TimeOfDay)
            cmd.Parameters.AddWithValue("@location_name", "OTHER")
            cmd.Parameters.AddWithValue("@scan_type", SCAN_TYPE_DSCR)
            cmd.Parameters.AddWithValue("@a_w_offset", AW_Offset)
            cmd.Parameters.AddWithValue("@survey", "TEST")
            cmd.Connection = con
            Dim recsAffected As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            Dim cmd_gid As New OleDbCommand
            cmd_gid.CommandText = "SELECT @@IDENTITY"
            cmd_gid.Connection = con
            program_run_id = cmd_gid.ExecuteScalar().ToString
            cmd_gid.Dispose()
            con.Close()
        End Using

        SummaryRec = String.Format("After insert into program_runs table : {0} ", Name)
        Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
        Trace.WriteLine(SummaryRec)

        ' An empty Ranges is only traced and the method carries on. If an index row exists, the
        ' resulting report holds nothing but its header.
        If Ranges.Count = 0 Then
            SummaryRec = String.Format("No data found in Ranges dictionary.")
            Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
            Trace.WriteLine(SummaryRec)
        End If

        ssFileXref = New Dictionary(Of String, String)
        rangeSSfileList = New List(Of String)

        Using con2 As New OleDbConnection(Me.mConnStringGeotech)
            Dim cmd2 As OleDbCommand
            Dim rdr2 As OleDbDataReader
            Dim str As String
            Dim low As String
            Dim upr As String

            ssFileXref.Clear()
            rangeSSfileList.Clear()


            'find seq_ids for the first range and last range
            '2.Read SS Files list for this range from SS Index Table
            'find all ss files between our first range and last range
            'sort records in RANGE_INDEX table in ascending order by upper range
            Sql = "Select * from RANGE_INDEX Where REVETMENT_NAME=@revetmentName And TYPE=@type Order By UPPER_RANGE"

            ' Rows are chosen by revetment name and the OTHLIMIT type rather than by SEQ_ID, and
            ' are ordered by the UPPER_RANGE text. Parameters are added in WHERE order because
            ' binding is positional.
            cmd2 = New OleDbCommand(Sql, con2)
            cmd2.Parameters.AddWithValue("@revetmentName", Name)
            cmd2.Parameters.AddWithValue("@type", "OTHLIMIT")
            str = String.Format("query string : {0} {1} {2}", Sql, Name, "OTHLIMIT")
            Me.ts.TraceEvent(TraceEventType.Information, 1, str)
            Trace.WriteLine(str)

            con2.Open()
            rdr2 = cmd2.ExecuteReader()

            While (rdr2.Read())
                low = String.Format("read from range index upper, lower range : {0} {1} ", rdr2("UPPER_RANGE"), rdr2("LOWER_RANGE"))
                Me.ts.TraceEvent(TraceEventType.Information, 1, low)
                Trace.WriteLine(low)
                ' low first carries the trace text and is then overwritten with the row's lower
                ' range; upr and low are the bounds of this index row.
                upr = rdr2("UPPER_RANGE")
                low = rdr2("LOWER_RANGE")


                For Each rangeInfo In Ranges
                    Dim rangeMessage As String = String.Format("range from survey : {0} ", rangeInfo.Value)
                    Me.ts.TraceEvent(TraceEventType.Information, 1, rangeMessage)
                    Trace.WriteLine(rangeMessage)

                    ' Every survey range is tested against every index row with Calc.RangeBetween.
                    ' A range matched by two rows makes ssFileXref.Add throw.
                    If Calc.RangeBetween(rangeInfo.Value, upr, low) Then
                        ssFileXref.Add(rangeInfo.Value, rdr2("FILE_NAME"))
                        Dim addedMessage As String = String.Format("Added to ssfilexref : {0} {1} ", rangeInfo.Value, rdr2("FILE_NAME"))
                        Me.ts.TraceEvent(TraceEventType.Information, 1, addedMessage)
                        Trace.WriteLine(addedMessage)
                    End If
                Next

                ' As in ScanRanges, this list only signals that at least one index row exists.
                rangeSSfileList.Add(rdr2("FILE_NAME"))

            End While

            rdr2.Close()
            con2.Close()

        End Using

        SummaryRec = String.Format("After ssfilexref loop: {0} ", Name)
        Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
        Trace.WriteLine(SummaryRec)

        If rangeSSfileList.Count = 0 Then
            SummaryRec = String.Format("No SS File found for : {0} ", Name)
            Me.ts.TraceEvent(TraceEventType.Information, 1, SummaryRec)
            Trace.WriteLine(SummaryRec)
            Return False
        End If


        'send l. office file name for each range
        'for each file name, call SS file reader, Call CI range reader Then call analyzer
        'call SS reader with ss file name
        'call CI reader with river code, location code, type and range
        'call ata from CI reader to SS analyzer


        LOfficeFilename = Output_Folder & "\SF-" & Name & FilenameRoot & ".txt"


        ' Overwrites any earlier report of the same name and stays open while ScanRange_2 appends
        ' one line per scanned range.
        safetyReport = New StreamWriter(LOfficeFilename, False)
        Line = "REVETMENT=" & Name & "  SURVEY=Survey_Year?  " & SCAN_TYPE_DSCR & "  " & AW_Description
        safetyReport.WriteLine(Line)
        Line = "STATION              RANGE      MIN. S.F.   ELEVATION    LAYER   LOCATION   FILENAME"
        safetyReport.WriteLine(Line)
        Line = "----------           -----      ---------   ---------    -----   --------   --------"
        safetyReport.WriteLine(Line)


        Dim spm As Integer
        spm = 0

        For Each rangeInfo In Ranges

            'rangeInfo.Key = cross section number
            'rangeInfo.Value = RANGE
            Dim ssFile As String = ""

            ' As in ScanRanges, a range without an SS file is traced and skipped.
            If Not ssFileXref.TryGetValue(rangeInfo.Value, ssFile) Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "No SS File for: " & rangeInfo.Value.ToString)
                Trace.WriteLine("No SS File for: " & rangeInfo.Value.ToString)
                Continue For
            End If
            Me.ts.TraceEvent(TraceEventType.Information, 2, String.Format("Scan Range: {0} SS: {1}", rangeInfo.Value, ssFileXref(rangeInfo.Value)))
            Trace.WriteLine(String.Format("Scan Range: {0} SS: {1}", rangeInfo.Value, ssFileXref(rangeInfo.Value)))
            Dim rangeAnalyzer As StabilityAnalyzer
            Dim str As String

            ' Ranges and Stations share the counter key, so the station exists for every range
            ' loaded by ReadSurveyFile.
            Dim station As String = Stations.Item(rangeInfo.Key)
            rangeAnalyzer = New StabilityAnalyzer
            ' Each range gets a fresh analyzer, with the shared reader bound to it so Read fills
            ' that analyzer.
            Me.SSFR = New SSFileReader(rangeAnalyzer)
            Dim ssFilePath As String = Path.Combine(mSubSurfaceFileDirectory, ssFileXref(rangeInfo.Value))


            If Not SSFR.Read(ssFilePath) Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "Could not read SS file:" & ssFileXref(rangeInfo.Value))
                Trace.WriteLine("Could not read SS file:" & ssFileXref(rangeInfo.Value))
                Continue For
            End If

            '================================================================================
            'get surface profile from survey.
            '================================================================================

            Dim surface_profile As Profile = New Profile

            ' Surface points come straight from the cross section, in the iterator's order: X is
            ' the baseline offset and Y the point's Z. Each point is cloned before it is added.
            Dim cs As ICrossSection = CrossSections(rangeInfo.Key)
            Dim pointIt As ISurveyPointIterator = cs.Points
            Dim pt As ISurveyPoint = pointIt.GetNext

            Do While pt IsNot Nothing
                Dim sp As New SurfacePoint
                sp.X = pt.BaselineOffset
                sp.Y = pt.Z
                surface_profile.Add(sp.Clone)
                pt = pointIt.GetNext
            Loop

            If surface_profile.Count = 0 Then
                Me.ts.TraceEvent(TraceEventType.Information, 2, "No Data Found in survey for " & rangeInfo.Value)
                Trace.WriteLine("No Data Found in survey for " & rangeInfo.Value)
                Continue For
            End If

            '================================================================================
            'add the leftmost point on the range as a dummy point so that the intersect functin
            'below works okay for a sloping surface
            '================================================================================
            Dim point1 As New SurfacePoint
            ' Extends the surface level to X = -200 at the first point's elevation, just as
            ' ScanRanges does.
            point1.X = -200
            point1.Y = surface_profile(0).Y
            surface_profile.Insert(0, point1)


            ' Applies the same trimming of SS profiles that rise above the ground surface as in
            ' ScanRanges, with k2 = -1 when none do.
            Dim maxY As Double = surface_profile.MaxY()
            Dim k2 As Integer
            For k2 = rangeAnalyzer.Profiles.Count - 1 To 0 Step -1
                If rangeAnalyzer.Profiles(k2).MaxY() > maxY Then
                    Exit For
                End If
            Next
            If k2 > 0 Then
                For k3 = k2 To 1 Step -1
                    rangeAnalyzer.Profiles.RemoveAt(k3 - 1)
                    rangeAnalyzer.Strata.RemoveAt(k3 - 1)
                    rangeAnalyzer.NumberOfStrata -= 1
                Next
            End If

            Dim rockProfile As Profile = surface_profile.Copy

            ' No stone berm lookup is made for survey ranges, so rock_as_built_found stays False.
            ' The rock block below is skipped, and only the surface replaces the top profile.
            Dim rock_as_built_found As Boolean = False

            If rock_as_built_found = True Then
                Dim rockStratum As New Stratum
                rockStratum.BoringLocations = rangeAnalyzer.Borings.Clone
                rockStratum.SoilFrictionAngle = 40
                rockStratum.SoilFrictionAngleR = 40 * Math.PI / 180.0

                For k1 = 1 To rangeAnalyzer.NumberOfBorings
                    Dim sp As New SoilProperties
                    sp.UnitWtAtCenter = 78
                    sp.CohesionAtCenter = 0.0
                    sp.CohesionAtBottom = 0.0
                    sp.CohesionAtTop = 0.0
                    rockStratum.SoilProps.Add(sp)
                Next

                rockStratum.SoilNote = "RK"
                rangeAnalyzer.Strata.Insert(0, rockStratum)
                rangeAnalyzer.NumberOfStrata += 1
            End If

            rangeAnalyzer.Profiles.RemoveAt(0)
            If rock_as_built_found = True Then
                rangeAnalyzer.Profiles.Insert(0, rockProfile)
            End If
            rangeAnalyzer.Profiles.Insert(0, surface_profile)

            'at this point we should have each profile in the RR as a corresponding MSP stratum and their profiles also. so upper_profile and lower_profile in each stratum is filled in now
            'call this function instead of MergeProfiles2
            rangeAnalyzer.CreateProfilesFromElevations(rock_as_built_found)
            rangeAnalyzer.MergeProfiles(rangeAnalyzer.Profiles)

            ' Stratum k again takes profiles k and k+1 as its upper and lower bounds.
            For k = 0 To rangeAnalyzer.NumberOfStrata - 1
                rangeAnalyzer.Strata(k).UpperProfile = rangeAnalyzer.Profiles(k)
                rangeAnalyzer.Strata(k).LowerProfile = rangeAnalyzer.Profiles(k + 1)
            Next

            'loop through the profiles found for this range and use their station numbers
            'this sub scanstratum basically replicates sub scanstratum in msp

            spm += 1
            Dim new_spm_code As String
            ' The SPM counter restarts at 1 in each call, so a second call with the same
            ' Output_Folder overwrites the earlier SPM files.
            new_spm_code = String.Format("SPM{0:00000}", spm)

            Dim str2 As String
            str = String.Format("         {0}", Name)


            Dim stationWork = station.Replace("+", "").TrimStart()

            Dim stationLength = stationWork.Length
            If stationLength > 6 Then
                stationLength = 6
            End If

            'the format for the next line is: STA xxxxxx RRR +nn TO PPPPP, where the dashes have to be stripped from RRR
            'the possible lengths of xxxxxx (station numbers) are 1 thru 6
            str2 = String.Format("    STA {0,-6} {1} {2} TO {3}", stationWork.Substring(0, stationLength), rangeInfo.Value.ToString.Replace("-", ""), ssFileXref(rangeInfo.Value), new_spm_code)

            rangeAnalyzer.TitleLine1 = str
            rangeAnalyzer.TitleLine2 = str2

            'rangeInfo.Value = RANGE
            ScanRange_2(rangeAnalyzer, "1", Name, "CODE", rangeInfo.Value, "Survey_Year", Scan_Type, AW_Offset, Output_Folder, new_spm_code, safetyReport, program_run_id, station)
            ' Flushing per range keeps the report current if a later range throws.
            safetyReport.Flush()


        Next
        safetyReport.Close()

        ScanSurvey = True
        ValuesRead = True

        Return ValuesRead
    End Function
    ''' <summary>
    ''' Builds a rock profile by lowering the given surface copy under stone berms built before
    ''' Survey_Year at this river, revetment and range. It returns False and leaves rockProfile
    ''' untouched when no usable berm record exists. Otherwise it changes rockProfile in place and
    ''' returns True.
    ''' </summary>
    Public Function GetRock(River_Code As Integer, Revet_Code As String, Range As String, Survey_Year As String, ByRef rockProfile As Profile) As Boolean
        Dim stoneBermSurveysFound = False
        Dim stonePoint As SurfacePoint
        Dim stoneBermSurveysArray As New Dictionary(Of Integer, Double)
        Dim stoneReplacementInfo As Double

        Using conCI As New OleDbConnection(Me.mConnStringCI)
            Dim cmd As OleDbCommand
            Dim rdr As OleDbDataReader
            Dim str As String
            str = "Select * from STONE_BERMS_AS_BUILT_SURVEYS Where RIVER=@riverCode And REVET_LOCATION=@locationCode And RANGE=@range And YEAR_CONSTRUCTED<@surveyYear " & _
            "Order By YEAR_CONSTRUCTED, DISTANCE"


            ' Parameters follow the WHERE order. YEAR_CONSTRUCTED < @surveyYear keeps only berms
            ' built before the survey year, and rows arrive sorted by year and then distance.
            cmd = New OleDbCommand(str, conCI)
            cmd.Parameters.AddWithValue("@riverCode", River_Code)
            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd.Parameters.AddWithValue("@range", Range)
            cmd.Parameters.AddWithValue("@surveyYear", Survey_Year)


            conCI.Open()
            rdr = cmd.ExecuteReader()
            ' HasRows only sets a first guess, which is overruled below when every row is filtered
            ' out.
            If rdr.HasRows Then
                stoneBermSurveysFound = True
            End If

            While (rdr.Read())
                ' Rows with -999 in either elevation are skipped.
                If rdr("AS_BUILT_ELEVATION") = -999 Then
                    Continue While
                ElseIf rdr("BASE_ELEVATION") = -999 Then
                    Continue While
                End If

                ' Stone thickness is as-built elevation minus base elevation; a zero or negative
                ' thickness adds nothing.
                Dim stoneReplacementElevation As Double = rdr("AS_BUILT_ELEVATION") - rdr("BASE_ELEVATION")
                If stoneReplacementElevation <= 0 Then
                    Continue While
                End If

                ' DISTANCE becomes an Integer key, and thicknesses at the same distance are summed
                ' across years. Berms of 3.0 and 2.5 at distance 40 give 5.5.
                Dim distance As Integer = rdr("DISTANCE")
                stoneReplacementInfo = 0.0

                If stoneBermSurveysArray.ContainsKey(distance) Then
                    stoneBermSurveysArray(distance) += stoneReplacementElevation
                Else
                    stoneBermSurveysArray.Add(distance, stoneReplacementElevation)
                End If

            End While

            rdr.Close()
            conCI.Close()
        End Using
        ' Filtering can leave the dictionary empty even when HasRows was True, and then the result
        ' falls back to False.
        If stoneBermSurveysArray.Count = 0 Then
            stoneBermSurveysFound = False
        End If
        If Not stoneBermSurveysFound Then
            GetRock = False
            Return GetRock
        End If

        'lower the rockProfile points whose distance is in stoneBermSurveysArray and remove the others within its distance range
        Dim stoneBermSurveysArrayKeys As List(Of Integer) = stoneBermSurveysArray.Keys.ToList
        ' The sorted keys give the first and last berm distances, which bound the stretch of
        ' profile that is edited.
        stoneBermSurveysArrayKeys.Sort()
        Dim removePointList As New List(Of SurfacePoint)
        ' Points left of the first berm distance are kept, and the walk stops at the first point
        ' beyond the last one, so the profile is expected in ascending X. Points at a berm
        ' distance are lowered by the summed thickness, and every other point in between is
        ' removed. Example: keys 40 and 60 with points at X -200, 0, 40, 50, 60 and 80 keep -200
        ' and 0, lower 40 and 60, drop 50 and leave 80 alone.
        For Each stonePoint In rockProfile
            If stonePoint.X < stoneBermSurveysArrayKeys.First Then
                Continue For
            ElseIf stonePoint.X > stoneBermSurveysArrayKeys.Last Then
                Exit For
            End If
            ' X is a Double looked up in an Integer-keyed dictionary, so it is converted with
            ' rounding. X = 40.4 matches key 40, and that point is lowered by the thickness at 40.
            If stoneBermSurveysArray.ContainsKey(stonePoint.X) Then
                stonePoint.Y -= stoneBermSurveysArray(stonePoint.X)
            Else
                removePointList.Add(stonePoint)
            End If
        Next

        ' Removal waits until after the walk so the profile is not changed while it is being
        ' enumerated.
        For Each stonePoint In removePointList
            rockProfile.Remove((stonePoint))
        Next

        GetRock = stoneBermSurveysFound
        Return GetRock
    End Function

    ''' <summary>
    ''' Only Bank is tested for in this class; every other value, Levee included, takes the levee
    ''' branches.
    ''' </summary>
    Public Enum ScanType
        Levee = 1
        Bank = 2
    End Enum
End Class
