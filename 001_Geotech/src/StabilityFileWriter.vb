' Writes a StabilityAnalyzer out in the text layout that StabilityFileReader.Read parses: titles,
' plot settings, counts, boring positions, stratum soil lines, boundary profiles, uplift data when
' UpliftControl is 2, and failure-surface records. Long lists are wrapped onto several lines at
' fixed counts, which the reader accepts because it collects pairs and locations across lines.
' BufLine tracks the output line being built, so any exception is shown in a message box with that
' line number, the file is closed and the method returns False.
Imports System.Windows.Forms
Public Class StabilityFileWriter

    ''' <summary>
    ''' WriteLength is capped at 25, so at most 25 locations after the critical one are written per
    ''' surface.
    ''' </summary>
    Private Const MAX_PASSIVE_WEDGES_PER_FAILURE_SURFACE = 25
    Private Const MAX_PROFILE_POINTS_PER_LINE = 4
    ''' <summary>
    ''' Selector pairs per line, so 8 strata give one line of six pairs and one of two.
    ''' </summary>
    Private Const MAX_UPLIFT_SELECTORS_PER_LINE = 6
    ''' <summary>
    ''' Passive wedge locations per line.
    ''' </summary>
    Private Const MAX_PASSIVE_WEDGES_LOCATIONS_PER_LINE = 10
    Public Function Write(ByRef Analyzer As StabilityAnalyzer, ByVal FileName As String) As Boolean
        Dim buf As String
        Dim Value As Integer
        ' The file is opened before the Try, overwriting any existing file; a path that cannot be
        ' opened throws to the caller.
        Dim OutputStream As New IO.StreamWriter(FileName, False)
        Dim stratumIndex As Integer
        Dim BoringIndex As Integer
        Dim stratum As Stratum
        Dim profile As ArrayList
        Dim profileIndex As Integer
        Dim SurfaceElevationIndex As Integer
        Dim PrintBreak As Boolean
        Dim soilProperty As SoilProperties
        Dim BoringIndex2 As Integer
        Dim UpliftIndex As Integer
        Dim StrataIndex As Integer
        Dim WedgeIndex As Integer
        Dim failureSurface As FailureSurface
        Dim AdjustedFailureSurfaceStartDistance As Double
        Dim NumberOfSurfaceLocations As Integer
        Dim WriteLength As Integer
        Dim PassiveWedgeCnt As Integer
        Dim ex As System.Exception
        Dim msg As String
        Dim BufLine As Integer
        ' Numbers are written with a decimal point whatever the machine's culture, as Read splits
        ' pairs on commas.
        Dim Invariant As IFormatProvider = Globalization.CultureInfo.InvariantCulture

        Try
            BufLine = 1
            OutputStream.WriteLine(Analyzer.TitleLine1)
            BufLine = 2
            OutputStream.WriteLine(Analyzer.TitleLine2)
            BufLine = 3
            OutputStream.WriteLine(String.Format(Invariant, "{0} {1} {2} {3} {4} {5}", Analyzer.HorizontalPlotScaleIncrement, Analyzer.VerticalPlotScaleIncrement, Analyzer.PlotSize, _
                                                 Analyzer.HorizontalPlotScaleStart, _
                                                 Analyzer.HorizontalPlotScaleControl, Analyzer.PlotDirectionControl))
            BufLine = 4
            OutputStream.WriteLine(String.Format("{0} {1} {2} {3}", Analyzer.NumberOfStrata, Analyzer.NumberOfBorings, Analyzer.UpliftControl, Analyzer.NumberOfUpliftSurfaces))
            BufLine = 5
            buf = ""
            For BoringIndex = 0 To Analyzer.NumberOfBorings - 1
                buf = buf & String.Format(Invariant, "{0} ", Analyzer.Borings(BoringIndex))
            Next
            OutputStream.WriteLine(buf.Trim)

            BufLine = 6
            For StratumIndex = 0 To Analyzer.NumberOfStrata - 1
                stratum = CType(Analyzer.Strata(StratumIndex), Stratum)
                ' Cohesion at top is not written, because Read derives it from the center and
                ' bottom values.
                buf = stratum.SoilFrictionAngle.ToString(Invariant) & " "
                For BoringIndex = 0 To Analyzer.NumberOfBorings - 1
                    soilProperty = CType(stratum.SoilProps(BoringIndex), SoilProperties)
                    buf = buf & String.Format(Invariant, "{0} {1} {2} ", soilProperty.UnitWtAtCenter, soilProperty.CohesionAtCenter, soilProperty.CohesionAtBottom)
                Next
                buf = buf & stratum.SoilNote
                OutputStream.WriteLine(buf.Trim)
                BufLine = BufLine + 1
            Next
            PrintBreak = False
            For profileIndex = 0 To Analyzer.NumberOfStrata
                'print the profile numbers
                profile = Analyzer.Profiles(profileIndex)
                SurfaceElevationIndex = 0
                buf = ""
                ' The blank line before each profile only separates profiles visually; the reader
                ' skips blank lines.
                OutputStream.WriteLine(buf)
                BufLine = BufLine + 1
                ' The loop runs one past the last point so that the final pass writes the 9999.9,0
                ' pair that ends the profile for the reader.
                For BoringIndex2 = 0 To profile.Count
                    If BoringIndex2 <> profile.Count Then
                        buf = buf & String.Format(Invariant, "{0},{1} ", profile(BoringIndex2).X, profile(BoringIndex2).Y)
                    Else
                        'put in delimiter
                        buf = buf & "9999.9,0"
                    End If
                    SurfaceElevationIndex = SurfaceElevationIndex + 1
                    ' Lines hold four pairs, the end pair included. Five points give one line of
                    ' four pairs and a second line with the fifth point and the end pair; exactly
                    ' four points leave the end pair alone on its own line.
                    If SurfaceElevationIndex >= 4 Then
                        OutputStream.WriteLine(buf.Trim)
                        BufLine = BufLine + 1
                        SurfaceElevationIndex = 0
                        buf = ""
                    End If
                Next
                ' Flushes a partly filled line.
                If buf.Trim <> "" Then
                    OutputStream.WriteLine(buf.Trim)
                    BufLine = BufLine + 1
                End If
            Next


            ' Uplift sections are written only when UpliftControl is 2, the same condition under
            ' which Read expects them.
            If Analyzer.UpliftControl = 2 Then
                For UpliftIndex = 0 To Analyzer.NumberOfUpliftSurfaces - 1
                    profile = Analyzer.PiezometricProfiles(UpliftIndex)
                    SurfaceElevationIndex = 0
                    buf = ""
                    For BoringIndex2 = 0 To profile.Count
                        If BoringIndex2 <> profile.Count Then
                            buf = buf & String.Format(Invariant, "{0},{1} ", profile(BoringIndex2).X, profile(BoringIndex2).Y)
                        Else
                            'put in delimiter
                            buf = buf & "9999.9,0"
                        End If
                        SurfaceElevationIndex = SurfaceElevationIndex + 1
                        If SurfaceElevationIndex >= 4 Then
                            OutputStream.WriteLine(buf.Trim)
                            BufLine = BufLine + 1
                            SurfaceElevationIndex = 0
                            buf = ""
                        End If
                    Next
                    If buf.Trim <> "" Then
                        OutputStream.WriteLine(buf.Trim)
                        BufLine = BufLine + 1
                    End If
                Next
                SurfaceElevationIndex = 0

                buf = ""

                ' One selector pair is written per stratum, in stratum order.
                For Value = 0 To Analyzer.NumberOfStrata - 1
                    buf = buf & String.Format("{0} {1} ", Analyzer.Strata(Value).SelectorPair(0), Analyzer.Strata(Value).SelectorPair(1))
                    SurfaceElevationIndex = SurfaceElevationIndex + 1
                    If SurfaceElevationIndex >= MAX_UPLIFT_SELECTORS_PER_LINE Then
                        SurfaceElevationIndex = 0
                        OutputStream.WriteLine(buf.Trim)
                        BufLine = BufLine + 1
                        buf = ""
                    End If
                Next
                If buf.Trim <> "" Then
                    OutputStream.WriteLine(buf.Trim)
                    BufLine = BufLine + 1
                End If
            End If
            For StrataIndex = 0 To Analyzer.FailureSurfaces.Count - 1
                failureSurface = CType(Analyzer.FailureSurfaces(StrataIndex), FailureSurface)
                ' Locked surfaces get 90000 added back so that Read sees a start distance of
                ' magnitude 90000 or more; a locked 150 is written as 90150.
                If failureSurface.ActiveWedgeLocked Then
                    AdjustedFailureSurfaceStartDistance = failureSurface.ActiveWedgeStartDistance + (10 ^ 5 - 10 ^ 4)
                Else
                    AdjustedFailureSurfaceStartDistance = failureSurface.ActiveWedgeStartDistance
                End If
                ' The first location is the critical passive wedge distance, already written in
                ' the fourth column. It is therefore left out of the count, and the list below
                ' starts at index 1.
                PassiveWedgeCnt = failureSurface.PassiveWedgeLocations.Count - 1
                OutputStream.WriteLine(String.Format(Invariant, "{0} {1} {2} {3} {4} {5}", _
                                    failureSurface.StratumToCheck, AdjustedFailureSurfaceStartDistance, failureSurface.AssumedFailureSurfaceElevation, _
                                    failureSurface.AssumedCriticalPassiveWedgeDistance, failureSurface.AssumedFailureSurfaceElevation2, PassiveWedgeCnt))
                BufLine = BufLine + 1
                buf = ""
                NumberOfSurfaceLocations = 0
                WriteLength = PassiveWedgeCnt
                If WriteLength > MAX_PASSIVE_WEDGES_PER_FAILURE_SURFACE Then WriteLength = MAX_PASSIVE_WEDGES_PER_FAILURE_SURFACE
                ' Locations are wrapped ten per line: 25 locations give lines of 10, 10 and 5.
                For WedgeIndex = 1 To WriteLength
                    buf = buf & String.Format(Invariant, "{0} ", failureSurface.PassiveWedgeLocations(WedgeIndex))
                    NumberOfSurfaceLocations = NumberOfSurfaceLocations + 1
                    If NumberOfSurfaceLocations >= MAX_PASSIVE_WEDGES_LOCATIONS_PER_LINE Then
                        NumberOfSurfaceLocations = 0
                        OutputStream.WriteLine(buf.Trim)
                        BufLine = BufLine + 1
                        buf = ""
                    End If
                Next

                If buf.Trim <> "" Then
                    OutputStream.WriteLine(buf.Trim)
                    BufLine = BufLine + 1
                End If
            Next
            OutputStream.Close()
            Return True
        Catch ex
            ' BufLine is the output line that was being produced when the failure happened.
            msg = " Error creating line: " & BufLine.ToString
            MessageBox.Show(msg)
            OutputStream.Close()
            Return False
        End Try

    End Function
End Class
