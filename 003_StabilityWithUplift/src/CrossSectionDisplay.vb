' Runs the main window: it loads a stability input file through StabilityFileReader, draws the
' profiles, piezometric lines and borings on Chart1, and lets the user step through failure
' surfaces and add passive wedges while results build up in a colored text log. Each load path
' replaces Analyzer with the reader's analyzer, redraws through the Display routines and sets
' FailureSurfaceIndex to -1. After that, N analyzes the next surface, and Enter or a left click
' adds a passive wedge to the current one. Text lines go into the parallel TextBuffer and
' TextColor lists and are painted by UpdateTextDisplay, while Trace messages arrive through the
' listener installed in the constructor. The rich text is saved over the run's _log.rtf when
' another file is opened, on Exit and on close.
Imports Geotech
Imports GeotechPlotLibrary
Imports System.Text
Imports System.IO

Public Class CrossSectionDisplay

    ''' <summary>
    ''' Builds the buffer with the enum value as its capacity (256 for WindowsXP), passes that same
    ''' size to the kernel32 overload below, and returns whatever text the API leaves in the buffer.
    ''' </summary>
    Overloads Function GetShortPathName(ByVal strPath As String, Optional ByVal enumDirectoryPathLength As DirectoryPathLength = DirectoryPathLength.WindowsXP) As String

        '-------------------------------------------------------------------------------
        ' Purpose:  To get 8.3 short path for a given path from the Windows API.
        ' Inputs:   The path, and optionally a value from the DirectoryPathLength enum
        '           that indicates the operating system that the API is being run on.
        '           The default is the Windows XP value of 256 characters, but this
        '           can be changed if the API is being run on a later operating system.
        ' Outputs:  The 8.3 short path as a string.
        ' Example:  Call GetShortPathName("C:\Some Long Folder Name\Some Long File Name.txt")
        '-------------------------------------------------------------------------------

        Dim intOutput As Integer
        ' The three-argument call below binds to the Declare overload, because its arguments are a
        ' String, a StringBuilder and an Integer, so this wrapper does not call itself.
        Dim objStringBuilder As StringBuilder

        ' Create a StringBuilder object to store the short path in.
        objStringBuilder = New StringBuilder(enumDirectoryPathLength)

        ' Get the short path.
        intOutput = GetShortPathName(strPath, objStringBuilder, enumDirectoryPathLength)

        ' Convert the StringBuilder object to a String.
        GetShortPathName = objStringBuilder.ToString

    End Function
    'This is API call from the dll kernel32.dll
    Private Overloads Declare Auto Function GetShortPathName Lib "kernel32.dll" ( _
        ByVal strLongPath As String, _
        ByVal objStringBuilder As StringBuilder, _
        ByVal intBufferSize As Integer) _
    As Integer

    ''' <summary>
    ''' Members are buffer sizes in characters; WindowsXP = 256 serves as both the StringBuilder
    ''' capacity and the size handed to the API.
    ''' </summary>
    Public Enum DirectoryPathLength
        WindowsXP = 256
    End Enum

    Public Enum ScanType
        Levee = 1
        Bank = 2
        Other = 3
    End Enum
    ''' <summary>
    ''' Stored in CurrentMouseMode: a left click adds a passive wedge only in
    ''' SpecifyPassiveWedgeMode, and a left press is counted as a zoom only in WindowZoomInMode.
    ''' </summary>
    Public Enum MouseMode
        SpecifyPassiveWedgeMode = 1
        WindowZoomInMode = 2
        WindowPanMode = 3
    End Enum

    ''' <summary>
    ''' Replaced by StabilityInput.Analyzer on every file load and by a new StabilityAnalyzer in the
    ''' database path; every drawing, key and menu handler reads whichever analyzer is current.
    ''' </summary>
    Public Analyzer As StabilityAnalyzer
    Public StabilityInput As StabilityFileReader
    ''' <summary>
    ''' WithEvents lets TraceListener_Receive handle its Receive event; the constructor makes it the
    ''' only Trace listener.
    ''' </summary>
    Public WithEvents consoleTraceListener As StabilityTraceListener

    ''' <summary>
    ''' Starts as StreamWriter.Null, which discards anything written, and is replaced by a writer on
    ''' the _log.rtf path when a file is opened or reloaded.
    ''' </summary>
    Public swLogfile As StreamWriter = StreamWriter.Null
    ''' <summary>
    ''' Path of the current run's rich text log; while it is empty, opening another file, Exit and
    ''' closing have no log to save.
    ''' </summary>
    Dim logfile As String

    Dim xmin, xmax As Double
    Dim InputFileNameOnly, OutputFileName As String
    ''' <summary>
    ''' Index of the failure surface last reached with N; -1 means none yet, and in that state Enter
    ''' and clicks add no wedge.
    ''' </summary>
    Dim FailureSurfaceIndex As Integer
    ''' <summary>
    ''' Last mouse position in chart pixels, written by MouseMove and Click and read by
    ''' AddPassiveWedge and the context menu.
    ''' </summary>
    Dim MousePoint As System.Drawing.Point
    ''' <summary>
    ''' TextBuffer and TextColor are parallel lists, with entry j of TextColor giving the color of
    ''' line j of TextBuffer, so every Add to one needs a matching Add to the other.
    ''' </summary>
    Dim TextBuffer As ArrayList
    Dim TextColor As ArrayList
    ''' <summary>
    ''' Running number printed on each failure-surface header and on each wedge result line; Reload
    ''' and Reset set it back to 0.
    ''' </summary>
    Dim TextCounter As Integer
    Dim TempString As String
    Dim CurrentMouseMode As Integer
    ''' <summary>
    ''' Count of left presses in zoom mode; tsbWindowReset undoes that many zoom levels plus one.
    ''' </summary>
    Dim ZoomCount As Integer
    ''' <summary>
    ''' Maps a 0-based profile index to its chart series, so wedges can take the color of the
    ''' stratum they check.
    ''' </summary>
    Dim ProfileLookup As Generic.Dictionary(Of Integer, System.Windows.Forms.DataVisualization.Charting.Series)

    'set when the profiles of the input are valid
    Dim ValidInput As Boolean
#Region "New and usercontrols to draw graphics and print to text display"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Me.Text = "Stability With Uplift " & My.Application.Info.Version.ToString

        Dim appconfig As Collections.Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        Dim RangeScan As Boolean = False
        ' Range scan features are on only when the RangeScan setting is exactly "1"; a missing key
        ' compares as not equal and leaves them off.
        If appconfig("RangeScan") = "1" Then
            RangeScan = True
        End If

        Dim nMenuItem As New System.Windows.Forms.ToolStripMenuItem
        If Not RangeScan Then
        ' File menu items are removed at indexes 3, 2 and 1 in that order, so no removal shifts an
        ' index still to be removed; item 0 stays.
        nMenuItem = Me.MenuStrip1.Items(0)
        nMenuItem.DropDownItems.RemoveAt(3)
        nMenuItem.DropDownItems.RemoveAt(2)
        nMenuItem.DropDownItems.RemoveAt(1)
        ' Items(1) is the Range Scan menu, so the whole range scan menu comes off the menu strip.
        ' Its handlers below run only when RangeScan is "1".
        nMenuItem = Me.MenuStrip1.Items(1)
        Me.MenuStrip1.Items.RemoveAt(1)
        End If

        'add any initialization after the InitializeComponent() call.
        'Create analyzer and listener
        StabilityInput = New StabilityFileReader
        ' -1 marks that no failure surface has been shown, so the first N analyzes surface 0.
        FailureSurfaceIndex = -1
        Analyzer = New StabilityAnalyzer
        consoleTraceListener = New StabilityTraceListener
        consoleTraceListener.Name = "StabilityWithUplift"
        ' Clearing first leaves consoleTraceListener as the only target, so all Trace output in
        ' the process goes to the text box and to no listener added earlier.
        Diagnostics.Trace.Listeners.Clear()
        Diagnostics.Trace.Listeners.Add(consoleTraceListener)

        Chart1.ChartAreas(0).BackColor = Color.DarkGray

        TextBuffer = New ArrayList
        TextColor = New ArrayList
        TextCounter = 0
        MousePoint = New System.Drawing.Point

        ProfileLookup = New Generic.Dictionary(Of Integer, System.Windows.Forms.DataVisualization.Charting.Series)


        'set default mouse mode
        CurrentMouseMode = MouseMode.SpecifyPassiveWedgeMode

        'disable user selection on the chart
        Chart1.ChartAreas(0).CursorX.IsUserSelectionEnabled = False
        Chart1.ChartAreas(0).CursorY.IsUserSelectionEnabled = False

        ' FixedCount keeps the number of axis intervals fixed as the view zooms, instead of
        ' choosing intervals from the data range.
        Chart1.ChartAreas(0).AxisX.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.FixedCount
        Chart1.ChartAreas(0).AxisY.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.FixedCount

        Chart1.ChartAreas(0).AxisY2.Enabled = True

        ' "N0" shows axis labels with thousands separators and no decimals; for example, 1234.6
        ' appears as 1,235.
        Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "N0"
        Chart1.ChartAreas(0).AxisY.LabelStyle.Format = "N0"


        Chart1.ChartAreas(0).AxisX.MajorGrid.Enabled = True
        Chart1.ChartAreas(0).AxisX.MinorTickMark.Enabled = True

        Chart1.ChartAreas(0).AxisY.MajorGrid.Enabled = True

        Chart1.ChartAreas(0).AxisX.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
        Chart1.ChartAreas(0).AxisY.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash


        ' Reload and Reset stay disabled until a file has loaded, because both reread
        ' OpenInputFileDialog.FileName.
        ValidInput = False
        tsbReloadInputFile.Enabled = False
        tsbResetGraphics.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds one line series per soil profile from the analyzer's point lists and refills
    ''' ProfileLookup; a series named ProfileN from an earlier load is removed first, so the chart
    ''' never holds two series with the same name.
    ''' </summary>
    Public Sub DisplayProfiles()

        Dim i As Integer
        Dim NProfiles As Integer
        Dim nPts As Integer
        Dim j As Integer
        Dim ProfileName As String
        Dim nProfileSeries As System.Windows.Forms.DataVisualization.Charting.Series
        Dim nColorIndex As Integer

        NProfiles = Analyzer.GetNumberOfProfiles()

        ' Cleared so each index maps only to a series made in this pass; a leftover key would make
        ' the Add below throw on a duplicate.
        ProfileLookup.Clear()

        ' Runs from the last profile down, so Profile1 is the last series added to the chart.
        For i = NProfiles - 1 To 0 Step -1
            ProfileName = "Profile" & CStr(i + 1)
            If Not IsNothing(Chart1.Series.FindByName(ProfileName)) Then
                Chart1.Series.Remove(Chart1.Series.FindByName(ProfileName))
            End If
            nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
            nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
            nProfileSeries.Name = ProfileName

            ' Only the remainder is kept, so colors repeat every four profiles: index 5 leaves 1
            ' and is Yellow, and index 8 leaves 0 and is Maroon.
            Math.DivRem(i, 4, nColorIndex)
            Select Case nColorIndex
                Case 0
                    nProfileSeries.Color = Color.Maroon
                Case 1
                    nProfileSeries.Color = Color.Yellow
                Case 2
                    nProfileSeries.Color = Color.Red
                Case 3
                    nProfileSeries.Color = Color.Green
            End Select

            nPts = Analyzer.GetNumberOfProfilePoints(i)
            For j = 0 To nPts - 1

                nProfileSeries.Points.AddXY(Analyzer.GetProfilePtX(i, j), Analyzer.GetProfilePtY(i, j))

            Next
            Chart1.Series.Add(nProfileSeries)

            ProfileLookup.Add(i, nProfileSeries)
        Next

    End Sub
    ''' <summary>
    ''' Draw piezometric profiles over display. Draws small triangle at base to denote piezometric profile
    ''' </summary>
    ''' <remarks></remarks>
    Sub DisplayPiezometricProfiles()
        ' Draws each piezometric line as a dashed blue series, then adds a small solid blue
        ' triangle with its tip on the line and its base above it, placed halfway along the line
        ' in x.
        Dim i As Integer
        Dim NProfiles As Integer
        Dim ProfileName As String
        Dim nProfileSeries As System.Windows.Forms.DataVisualization.Charting.Series
        Dim j, nPzPoints As Integer
        Dim midx As Double
        Dim ptx1 As Double
        Dim ptx2 As Double
        Dim pty1 As Double
        Dim pty2 As Double
        Dim slope As Double
        Dim dx As Double
        Dim dy As Double
        Dim midy As Double
        Dim offsetx As Double
        Dim offsety As Double

        ' The loop count comes from NumberOfUpliftSurfaces while the points come from
        ' PiezometricProfiles, so one piezometric profile is read per uplift surface.
        NProfiles = Analyzer.NumberOfUpliftSurfaces

        For i = 0 To NProfiles - 1
            ProfileName = "PiezometricProfile" & CStr(i + 1)
            If Not IsNothing(Chart1.Series.FindByName(ProfileName)) Then
                Chart1.Series.Remove(Chart1.Series.FindByName(ProfileName))
            End If
            nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
            nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
            nProfileSeries.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dash
            nProfileSeries.Name = ProfileName
            nProfileSeries.Color = Color.Blue
            nPzPoints = Analyzer.PiezometricProfiles(i).Count
            For j = 0 To nPzPoints - 1
                nProfileSeries.Points.AddXY(Analyzer.PiezometricProfiles(i)(j).X, Analyzer.PiezometricProfiles(i)(j).Y)
            Next
            Chart1.Series.Add(nProfileSeries)

            'display water symbol on piezometric profile
            'find intersection point midway in x

            ProfileName = "WaterSymbol" & CStr(i + 1)
            If Not IsNothing(Chart1.Series.FindByName(ProfileName)) Then
                Chart1.Series.Remove(Chart1.Series.FindByName(ProfileName))
            End If
            nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
            nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
            nProfileSeries.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
            nProfileSeries.Color = Color.Blue
            ptx1 = Analyzer.PiezometricProfiles(i)(0).x
            ptx2 = Analyzer.PiezometricProfiles(i)(nPzPoints - 1).x
            ' The symbol's x is halfway between the first and last points; a line running from x=0
            ' to x=100 gives midx 50.
            midx = (ptx1 + ptx2) / 2.0
            ' Takes the first segment whose x span contains midx and interpolates y along it; for
            ' (0,10) to (100,20), midy = 0.1*(50-0)+10 = 15. When no segment satisfies ptx1 <=
            ' midx <= ptx2, no symbol series is added.
            For j = 0 To nPzPoints - 2
                ptx1 = Analyzer.PiezometricProfiles(i)(j).x
                ptx2 = Analyzer.PiezometricProfiles(i)(j + 1).x
                If midx >= ptx1 And midx <= ptx2 Then
                    pty1 = Analyzer.PiezometricProfiles(i)(j).y
                    pty2 = Analyzer.PiezometricProfiles(i)(j + 1).y
                    ' A vertical segment would divide by zero, so it takes the first point's y.
                    If ptx1 = ptx2 Then
                        midy = pty1
                    Else
                        dx = ptx2 - ptx1
                        dy = pty2 - pty1
                        slope = dy / dx
                        midy = slope * (midx - ptx1) + pty1
                    End If
                    ' The triangle scales with the whole section: with x from 0 to 160 and y from
                    ' 0 to 60, offsetx and offsety are both 10, so the base runs from midx-0.5 to
                    ' midx+0.5 and sits 1 above the tip.
                    offsetx = (Analyzer.GetMaxX - Analyzer.GetMinX) / 16
                    offsety = (Analyzer.GetMaxY - Analyzer.GetMinY) / 6
                    nProfileSeries.Name = ProfileName
                    nProfileSeries.Points.AddXY(midx, midy)
                    nProfileSeries.Points.AddXY(midx - 0.05 * offsetx, midy + 0.1 * offsety)
                    nProfileSeries.Points.AddXY(midx + 0.05 * offsetx, midy + 0.1 * offsety)
                    nProfileSeries.Points.AddXY(midx, midy)
                    Chart1.Series.Add(nProfileSeries)
                    ' Stops after the first matching segment, so each profile gets at most one
                    ' symbol.
                    Exit For
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Draws boring locations as triangles just above top of cross section.
    ''' </summary>
    ''' <remarks></remarks>
    Sub DisplayBorings()
        ' All borings share one point series named Borings, drawn as black triangles 5 above the
        ' section's highest elevation; the earlier Borings series is removed first, so a reload
        ' does not leave two.
        Dim NBorings As Integer
        Dim BoringName As String
        Dim nProfileSeries As System.Windows.Forms.DataVisualization.Charting.Series
        Dim j As Integer


        NBorings = Analyzer.NumberOfBorings


        BoringName = "Borings"
        If Not IsNothing(Chart1.Series.FindByName(BoringName)) Then
            Chart1.Series.Remove(Chart1.Series.FindByName(BoringName))
        End If

        nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
        nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Point

        nProfileSeries.Name = BoringName

        nProfileSeries.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Triangle
        nProfileSeries.MarkerSize = 5
        nProfileSeries.MarkerColor = Color.Black

        'Point color always black

        For j = NBorings - 1 To 0 Step -1
            ' CInt rounds both coordinates to whole numbers, so a boring at x = 12.7 plots at 13.
            nProfileSeries.Points.AddXY(CInt(Analyzer.Borings(j)), CInt((Analyzer.GetMaxY + 5)))
        Next

        Chart1.Series.Add(nProfileSeries)

    End Sub
    ''' <summary>
    ''' Display point where effective strength at top and bottom of strata intersect.
    ''' Also used if two strata are adjacent.
    ''' </summary>
    ''' <param name="fs, iAW, iPW"></param>
    ''' <remarks></remarks>
    Sub DisplayCrossOverPts(ByRef fs As FailureSurface, ByVal iAW As Integer, ByVal iPW As Integer)
        ' Marks crossovers that lie between the active wedge's first point and the passive wedge's
        ' first point. Distances, Elevations and EffectiveStrengths are read at the same index j,
        ' so they must be parallel lists.
        Dim leftDist As Double
        Dim rightDist As Double
        Dim dist As Double
        Dim j As Integer
        Dim y As Double
        Dim rotate As Boolean

        leftDist = (fs.ActiveWedgeSurfaces(iAW)(0).X)
        rightDist = (fs.PassiveWedgeSurfaces(iPW)(0).X)

        ' Starts at 1 because the rotate test reads entry j-1; exiting at the first distance
        ' beyond rightDist relies on Distances increasing.
        For j = 1 To fs.Distances.Count - 1
            dist = CDbl(fs.Distances(j))
            If dist < leftDist Then Continue For
            If dist > rightDist Then Exit For
            If fs.EffectiveStrengths(j).CrossOver Then
                y = CDbl(fs.Elevations(j))
                'if crossover is for two different strata, rotate 'X' so it looks like top of opposing V is at bottom of lower strata
                rotate = False
                ' For example, a current strength of 500 below a next strength of 800 rotates the
                ' mark.
                If fs.EffectiveStrengths(j - 1).CurrentStrataStrength < fs.EffectiveStrengths(j - 1).NextStrataStrength Then
                    rotate = True
                End If
                CreateCrossOverPt(dist, y, rotate)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Draws the mark as three yellow line series: two arms on the 45-degree diagonal through (d,e)
    ''' and a circle of radius 0.5. Each arm runs from the circle out to 1 from the center and ends
    ''' in a 0.5 horizontal tail. With d=100 and e=50, the left arm goes through (98.79,49.29),
    ''' (99.29,49.29) and (99.65,49.65).
    ''' </summary>
    Sub CreateCrossOverPt(ByVal d As Double, ByVal e As Double, ByVal rotate As Boolean)
        Dim Angle45 As Double
        Dim AngleBis As Double
        Dim series1 As System.Windows.Forms.DataVisualization.Charting.Series
        Dim x, y As Double
        Dim j As Integer

        ' makes an X with a circle, centered at the distance d and elevation e

        Angle45 = Math.PI / 4.0
        ' With the angle negated, the arms point upper-left and lower-right instead of lower-left
        ' and upper-right.
        If rotate Then
            'reverses X to look like lower portion of opposing V coming out of strata line
            Angle45 = Angle45 * -1.0
        End If


        'Series for X pointing to left
        series1 = New Windows.Forms.DataVisualization.Charting.Series
        series1.ChartType = DataVisualization.Charting.SeriesChartType.Line
        series1.Color = Color.Yellow
        'arms of X are 1 ft long
        AngleBis = Angle45
        x = d - Math.Cos(AngleBis) * 1 / 1
        y = e - Math.Sin(AngleBis) * 1 / 1
        series1.Points.AddXY(x - 0.5, y)
        series1.Points.AddXY(x, y)
        AngleBis = Angle45
        x = d - Math.Cos(AngleBis) * 1 / 2
        y = e - Math.Sin(AngleBis) * 1 / 2
        series1.Points.AddXY(x, y)
        Chart1.Series.Add(series1)

        'series for X pointing to right
        series1 = New Windows.Forms.DataVisualization.Charting.Series
        series1.ChartType = DataVisualization.Charting.SeriesChartType.Line
        series1.Color = Color.Yellow
        AngleBis = Angle45
        x = d + Math.Cos(AngleBis) * 1 / 2
        y = e + Math.Sin(AngleBis) * 1 / 2
        series1.Points.AddXY(x, y)
        AngleBis = Angle45
        x = d + Math.Cos(AngleBis) * 1 / 1
        y = e + Math.Sin(AngleBis) * 1 / 1
        series1.Points.AddXY(x, y)
        series1.Points.AddXY(x + 0.5, y)
        Chart1.Series.Add(series1)

        'Circle portion of 'X'
        series1 = New Windows.Forms.DataVisualization.Charting.Series
        series1.ChartType = DataVisualization.Charting.SeriesChartType.Line
        series1.Color = Color.Yellow
        ' Steps 0 to 360 by 10 give 37 points, the last equal to the first, so the circle closes.
        For j = 0 To 360 Step 10
            AngleBis = j * Math.PI / 180.0
            x = d + Math.Cos(AngleBis) * 1 / 2
            y = e + Math.Sin(AngleBis) * 1 / 2
            series1.Points.AddXY(x, y)
        Next
        ' Nothing here removes marks from earlier calls; only the Series.Clear calls in the load
        ' paths do.
        Chart1.Series.Add(series1)


    End Sub
    ''' <summary>
    ''' Analyzes one surface and draws it. Callers advance FailureSurfaceIndex even when this
    ''' returns early, so a skipped or unanalyzed surface is passed over with nothing drawn and no
    ''' text. Only the upper bound of the index is tested here.
    ''' </summary>
    Private Sub AnalyzeAndDisplayFailureSurface(ByVal FailureSurfaceIndex As Integer)
        Dim fs As FailureSurface

        'check that failure surface index is within range
        If FailureSurfaceIndex > Analyzer.FailureSurfaces.Count - 1 Then Exit Sub

        'get failure surface and check whether to skip
        If Analyzer.FailureSurfaces(FailureSurfaceIndex).Skip = True Then Exit Sub
        'Analyze Failure Surface
        Analyzer.AnalyzeFailureSurface(FailureSurfaceIndex)
        ' When AnalyzeFailureSurface leaves Analyzed False, nothing is drawn or printed for this
        ' surface.
        If Analyzer.FailureSurfaces(FailureSurfaceIndex).Analyzed = False Then Exit Sub


        'Display Active and Passive wedges, print results to window


        fs = CType(Analyzer.FailureSurfaces(FailureSurfaceIndex), FailureSurface)

        If fs.Analyzed Then
            ' Draws the critical active wedge, then its critical passive wedge, then their
            ' crossovers, then the other trial passive wedges; all take the stratum color from
            ' ProfileLookup, so DisplayProfiles must already have run.
            Me.DisplayActiveWedge(fs, fs.CriticalActiveWedge)
            Me.DisplayPassiveWedge(fs, fs.CriticalActiveWedge, fs.CriticalPassiveWedge)
            Me.DisplayCrossOverPts(fs, fs.CriticalActiveWedge, fs.CriticalPassiveWedge)
            Me.DisplayTestPassiveWedges(fs, fs.CriticalActiveWedge)
        End If

        ' The text lines are only queued here, and UpdateTextDisplay then repaints the whole box.
        Me.GenerateFailureSurfaceDisplayText(FailureSurfaceIndex)

        Me.UpdateTextDisplay()
    End Sub
    ''' <summary>
    ''' Draws one active wedge surface in the color of profile fs.StratumToCheck; a StratumToCheck
    ''' with no key in ProfileLookup makes the dictionary lookup throw KeyNotFoundException.
    ''' </summary>
    Sub DisplayActiveWedge(ByRef fs As FailureSurface, ByVal iAW As Integer)
        Dim nProfileSeries As System.Windows.Forms.DataVisualization.Charting.Series
        Dim j As Integer

        nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
        nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line

        nProfileSeries.Color = ProfileLookup(fs.StratumToCheck).Color

        For j = 0 To fs.ActiveWedgeSurfaces(iAW).Count - 1
            nProfileSeries.Points.AddXY(fs.ActiveWedgeSurfaces(iAW)(j).X, fs.ActiveWedgeSurfaces(iAW)(j).Y)
        Next
        Chart1.Series.Add(nProfileSeries)

    End Sub
    ''' <summary>
    ''' The line starts at the active wedge's first point, so the passive wedge visibly joins it,
    ''' and then follows the passive surface points in order.
    ''' </summary>
    Sub DisplayPassiveWedge(ByRef fs As FailureSurface, ByVal iAW As Integer, ByVal iPW As Integer)
        Dim nProfileSeries As System.Windows.Forms.DataVisualization.Charting.Series
        Dim j As Integer

        nProfileSeries = New Windows.Forms.DataVisualization.Charting.Series
        nProfileSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line

        nProfileSeries.Color = ProfileLookup(fs.StratumToCheck).Color

        nProfileSeries.Points.AddXY(fs.ActiveWedgeSurfaces(iAW)(0).X, fs.ActiveWedgeSurfaces(iAW)(0).Y)
        For j = 0 To fs.PassiveWedgeSurfaces(iPW).Count - 1
            nProfileSeries.Points.AddXY(fs.PassiveWedgeSurfaces(iPW)(j).X, fs.PassiveWedgeSurfaces(iPW)(j).Y)
        Next
        Chart1.Series.Add(nProfileSeries)

    End Sub
    ''' <summary>
    ''' Draws every trial passive wedge except the critical one, each with its crossovers, all
    ''' against active wedge iAW.
    ''' </summary>
    Sub DisplayTestPassiveWedges(ByRef fs As FailureSurface, ByVal iAW As Integer)
        Dim iPW As Integer

        'Draw Passive wedges, excluding Critical Passive Wedge
        For iPW = 0 To fs.PassiveWedgeSurfaces.Count - 1
            If iPW = fs.CriticalPassiveWedge Then Continue For
            DisplayPassiveWedge(fs, iAW, iPW)
            DisplayCrossOverPts(fs, iAW, iPW)
        Next

    End Sub
    ''' <summary>
    ''' Relies on the analyzer having appended the new wedge at the end of PassiveWedgeSurfaces, and
    ''' draws only that one.
    ''' </summary>
    Sub DisplayNewPassiveWedge(ByRef fs As FailureSurface, ByVal iAW As Integer)
        Dim iPW As Integer

        'Draw the most recently added Passive wedge
        iPW = fs.PassiveWedgeSurfaces.Count - 1

        DisplayPassiveWedge(fs, iAW, iPW)
        DisplayCrossOverPts(fs, iAW, iPW)


    End Sub
#End Region

#Region "New Mousemode"

    ''' <summary>
    ''' N steps to the next failure surface, and Enter asks the analyzer for another passive wedge
    ''' on the current one; both keys do nothing until ValidInput is True.
    ''' </summary>
    Private Sub CrossSectionDisplay_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.N And Me.ValidInput Then
            ' At the last index nothing is analyzed; the notice is added only when it is not
            ' already the last line, so pressing N repeatedly does not repeat it.
            If FailureSurfaceIndex >= Analyzer.FailureSurfaces.Count - 1 Then
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
                TempString = "Last Failure Surface."
                If Not TextBuffer(TextBuffer.Count - 1).ToString = TempString Then
                    TextBuffer.Add(TempString)
                    TextColor.Add(System.Drawing.Color.Black)
                    UpdateTextDisplay()
                End If
            Else
                FailureSurfaceIndex = FailureSurfaceIndex + 1
                AnalyzeAndDisplayFailureSurface(FailureSurfaceIndex)
            End If
        ElseIf e.KeyCode = Keys.Enter And Me.ValidInput Then
            ' Enter does nothing before the first N has chosen a surface.
            If Not FailureSurfaceIndex >= 0 Then Exit Sub

            ' When the analyzer adds no wedge, the text box is only repainted.
            If Analyzer.AddNewPassiveWedge(FailureSurfaceIndex) Then
                Dim fs As FailureSurface = CType(Analyzer.FailureSurfaces(FailureSurfaceIndex), FailureSurface)
                DisplayNewPassiveWedge(fs, fs.CriticalActiveWedge)
                GeneratePassiveWedgeDisplayText(FailureSurfaceIndex, fs.PassiveWedgeSurfaces.Count - 1)

            End If
            Me.UpdateTextDisplay()

        End If
    End Sub
    ''' <summary>
    ''' The click position is stored in MousePoint, because AddPassiveWedge and the context menu
    ''' read it from there.
    ''' </summary>
    Private Sub Chart1_Click(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Chart1.Click

        MousePoint.X = e.X
        MousePoint.Y = e.Y

        If e.Button = MouseButtons.Left And CurrentMouseMode = MouseMode.SpecifyPassiveWedgeMode Then

            If Not FailureSurfaceIndex >= 0 Then Exit Sub
            AddPassiveWedge()

        ElseIf e.Button = MouseButtons.Right Then
            ' The menu opens at the click point, relative to the chart.
            ContextMenuStrip1.Show(sender, MousePoint)
        End If

    End Sub

    ''' <summary>
    ''' Counts each left press made in zoom mode; tsbWindowReset later unwinds that count.
    ''' </summary>
    Private Sub Chart1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseDown

        If e.Button = MouseButtons.Left And CurrentMouseMode = MouseMode.WindowZoomInMode Then
            'track zoomcount which is used to reset windowing for previous

            ZoomCount = ZoomCount + 1
        End If

    End Sub

#End Region

#Region "Routines to open and create new data sets"

    ''' <summary>
    ''' Saves the previous run's log, opens a new input file, starts its log and draws it, then sets
    ''' ValidInput from the profile check and the fix prompt.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim i As Integer
        Dim Filename As String
        Dim ContainingFolder As String

        'Close open logfile
        If Not String.IsNullOrEmpty(logfile) Then
            ' The previous run's log is saved before the dialog, so it is written even if the user
            ' cancels. logfile keeps its old value unless a new file fails to read.
            Try
                copy_RichTextBox_to_LogFile()
            Catch ex As Exception
                MessageBox.Show("Can't save log file for previous data run using:" & Chr(13) & Chr(10) & logfile)
            End Try
        End If


        ' Clearing FileName opens the dialog with no file preselected; later handlers reuse
        ' OpenInputFileDialog.FileName as the current input path.
        OpenInputFileDialog.FileName = ""
        If OpenInputFileDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        Chart1.Titles.Clear()
        Chart1.Series.Clear()

        ClearTextDisplay() 'Remove all text from RichtextBox1.

        ' If the read fails, the chart and text stay empty. The earlier log was saved above, so
        ' its path is dropped, and closing does not overwrite it with the empty text.
        If StabilityInput.Read(OpenInputFileDialog.FileName) = False Then logfile = String.Empty : tsbReloadInputFile.Enabled = False : Exit Sub

        InputFileNameOnly = System.IO.Path.GetFileName(OpenInputFileDialog.FileName)

        'Create log file name
        Filename = OpenInputFileDialog.FileName
        i = Filename.LastIndexOf(".")
        If (i = -1) Then
            i = Filename.Length
        End If
        logfile = Filename.Substring(0, i) & "_log.rtf"

        Me.TempString = "Stability With Uplift, run " & DateTime.Now & ", input file = " & InputFileNameOnly
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)
        Me.TempString = ""
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)

        'Set text display font size to 10
        RichTextBox1.Font = New Font("Default", 10, FontStyle.Regular)

        Chart1.Titles.Add(OpenInputFileDialog.FileName)

        ' Warns when a log of the same name already exists.
        If My.Computer.FileSystem.FileExists(logfile) Then
            ContainingFolder = System.IO.Path.GetFileName(logfile)
            Me.TempString = "Log file " & ContainingFolder & " will be overwritten if you proceed."
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)
            Me.TempString = ""
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)

            UpdateTextDisplay()
        End If

        ' Opening with append False empties any existing log file at once;
        ' copy_RichTextBox_to_LogFile later writes the rich text over it.
        swLogfile = My.Computer.FileSystem.OpenTextFileWriter(logfile, False)

        tsbReloadInputFile.Enabled = True
        tsbResetGraphics.Enabled = True

        ' From here on, drawing and analysis use the analyzer the reader built from the file.
        Analyzer = StabilityInput.Analyzer

        Me.ValidInput = False
        ' When CheckProfiles passes, FixProfiles is still run before drawing, and ValidInput
        ' becomes True.
        If Analyzer.CheckProfiles() Then
            Analyzer.FixProfiles()
            UpdateGraphicsDisplay()
            Me.ValidInput = True
            Return
        End If

        UpdateGraphicsDisplay()
        ' The profiles are drawn before the question so the user can see the problem. Answering No
        ' leaves ValidInput False.
        Dim result As DialogResult = MessageBox.Show("Problem Encountered with Profile Definitions. Attempt to Fix?", "Fix Profiles", MessageBoxButtons.YesNo)
        If result = DialogResult.No Then Exit Sub
        ' After the fix the profiles are redrawn and checked again; ValidInput becomes True only
        ' if this second check passes.
        Analyzer.FixProfiles()
        UpdateGraphicsDisplay()
        If Analyzer.CheckProfiles() Then
            Me.ValidInput = True
            TempString = "Input File Fixed."
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)
            UpdateTextDisplay()
        End If
    End Sub
    ''' <summary>
    ''' Sets the start and direction of the x axis from the analyzer, redraws the piezometric lines,
    ''' profiles and borings, then resets FailureSurfaceIndex and the zoom. Series with those names
    ''' are replaced, and any other series stay.
    ''' </summary>
    Private Sub UpdateGraphicsDisplay()

        'set x-axis range
        xmin = Analyzer.GetMinX
        xmax = Analyzer.GetMaxX

        xmin = DrawingRoutines.RoundLo(xmin, 10)
        xmax = DrawingRoutines.RoundHi(xmax, 10)
        'don't need xmax when axisx.minimum is greater than axisx.maximum 
        Chart1.ChartAreas(0).AxisX.Minimum = xmin

        ' A PlotDirectionControl of 1 reverses the x axis; any other value draws it in normal
        ' order.
        If Analyzer.PlotDirectionControl = 1 Then
            Chart1.ChartAreas("ChartArea1").AxisX.IsReversed = True
        Else
            Chart1.ChartAreas("ChartArea1").AxisX.IsReversed = False
        End If


        'Display piezometric profiles
        DisplayPiezometricProfiles()

        'display profiles
        DisplayProfiles()

        'Display borings
        DisplayBorings()
        ' -1 so that the next N analyzes surface 0.
        FailureSurfaceIndex = -1

        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()

    End Sub
    ''' <summary>
    ''' Creates a new analyzer, lets the CISelectRange dialog fill it and draws only its profiles;
    ''' ValidInput, the log and the toolbar buttons keep their earlier state.
    ''' </summary>
    Private Sub CIDatabaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CIDatabaseToolStripMenuItem.Click

        Dim SelectRangeDialog As CISelectRange
        'Create new analyzer
        Analyzer = New StabilityAnalyzer

        'Read range from database
        SelectRangeDialog = New CISelectRange(Analyzer)
        SelectRangeDialog.ShowDialog()

        'Display Profiles
        Chart1.Titles.Clear()
        Chart1.Series.Clear()
        ClearTextDisplay() 'Remove all text from RichtextBox1.

        ' An analyzer with no profiles after the dialog means nothing was read, so the chart stays
        ' empty.
        If Analyzer.Profiles.Count = 0 Then
            MessageBox.Show("Could Not Create Profile.")
            Exit Sub
        End If

        Chart1.Titles.Add(SelectRangeDialog.cboRevetCode.Text & " " & SelectRangeDialog.cboRange.Text)

        DisplayProfiles()
        FailureSurfaceIndex = -1

        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()

    End Sub

    Private Sub IBBISSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IBBISSToolStripMenuItem.Click
        MessageBox.Show("Not Implemented")
    End Sub

    Private Sub LMN830ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LMN830ToolStripMenuItem.Click
        MessageBox.Show("Not Implemented")


    End Sub
#End Region

#Region "Routines to save output data to disk and Microstation"

    ''' <summary>
    ''' This item is removed from the File menu in the constructor unless RangeScan is "1". The
    ''' handler runs the external FS004 program under a DOS emulator on the same input, then opens
    ''' a comparer on that output and this program's report.
    ''' </summary>
    Private Sub RunFS004InParallelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunFS004InParallelToolStripMenuItem.Click
        Dim comparisonprogname, pathstring, pathtodos, comparisonparms, pathroot As String
        Dim oldoutputfile As String
        Dim newoutputfile, newpltfile As String
        Dim dosbasefolder, foxbasefolder As String

        Dim i As Integer
        Dim InputFile As String
        Dim tmpconfigfilename As String
        Dim TempInputFile, TempOutputFile, TempPltFile As String


        foxbasefolder = "\\fileserver.example\share\data\data_ed\edf\foxbase\engr\stabil\"
        dosbasefolder = "\\fileserver.example\share\data\data_ed\edf\apps\NewUplift-Comments\StabilityWithUplift_TEST\"

        ' The DOS emulator's executable and the config file written below both sit in the
        ' DOSBox-0.74 folder under dosbasefolder.
        pathtodos = IO.Path.Combine(dosbasefolder, "DOSBox-0.74")
        pathstring = IO.Path.Combine(pathtodos, "DOSBox.exe")
        tmpconfigfilename = IO.Path.Combine(pathtodos, "DOSbox-Stab.conf")

        'read and run and compare program on orginal input file and given input file
        If OpenInputFileDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        InputFile = OpenInputFileDialog.FileName
        pathroot = IO.Path.GetPathRoot(InputFile)
        ' The message treats Z:\ as the emulator's own drive, and the config mounts host drives
        ' under their own letters without Z, so an input there cannot be reached.
        If pathroot = "Z:\" Then
            MessageBox.Show("DOSBox uses Z:\ drive ==> Cannot be used for FS004.")
            Exit Sub
        End If

        'DOSBox crashes for long path names, need to convert to 8.3 filename
        'Accordingly, set-up temp files for input, output, and plt files, given the long path names
        Dim longpath As String
        longpath = IO.Path.GetDirectoryName(InputFile)
        ' The temp input, output and plot files are named TEMP004 inside the short form of the
        ' input's folder, so the emulator sees only short names.
        Dim shortpath As String = GetShortPathName(longpath, DirectoryPathLength.WindowsXP)


        ' For C:\runs\levee.txt, this program's report goes to levee.new_out and FS004's output to
        ' levee.old_out.
        newoutputfile = IO.Path.ChangeExtension(InputFile, "new_out")
        oldoutputfile = IO.Path.ChangeExtension(InputFile, "old_out")

        TempInputFile = IO.Path.Combine(shortpath, "TEMP004.TXT")
        File.Copy(InputFile, TempInputFile, True)
        TempOutputFile = IO.Path.Combine(shortpath, "TEMP004.OUT")
        TempPltFile = IO.Path.Combine(shortpath, "TEMP004.PLT")
        newpltfile = IO.Path.ChangeExtension(InputFile, "plt")

        Chart1.Titles.Clear()
        Chart1.Series.Clear()


        ClearTextDisplay() 'Remove all text from RichtextBox1.

        'Read and Analyze New Input File
        If StabilityInput.Read(OpenInputFileDialog.FileName) = False Then Exit Sub

        StabilityInput.Run_FS004_and_NewProg = True
        Chart1.Titles.Add(OpenInputFileDialog.FileName)
        Analyzer = StabilityInput.Analyzer
        ' Here FixProfiles runs only when CheckProfiles passes, and no fix prompt is shown.
        If Analyzer.CheckProfiles() Then Analyzer.FixProfiles()
        'Display Profiles
        DisplayProfiles()
        DisplayPiezometricProfiles()
        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()
        ' Every failure surface is analyzed and drawn before the report is written to the .new_out
        ' file.
        For i = 0 To Analyzer.FailureSurfaces.Count - 1
            Me.AnalyzeAndDisplayFailureSurface(i)
        Next
        Analyzer.ReportFileName = newoutputfile
        Analyzer.GenerateReport()
        Analyzer.WriteReport()

        Dim configFile As IO.StreamWriter

        Try
            ' The autoexec section mounts host drives C through Y (but not A, B or Z) under the
            ' same letters, sets the search path, switches to the input's drive and short folder,
            ' runs FS004_CL on the temp copy and exits.
            configFile = New StreamWriter(tmpconfigfilename, False)
            configFile.WriteLine("[autoexec]")
            configFile.WriteLine("mount G G:\")
            configFile.WriteLine("mount C C:\")
            configFile.WriteLine("mount D D:\")
            configFile.WriteLine("mount E E:\")
            configFile.WriteLine("mount F F:\")
            configFile.WriteLine("mount H H:\")
            configFile.WriteLine("mount I I:\")
            configFile.WriteLine("mount J J:\")
            configFile.WriteLine("mount K K:\")
            configFile.WriteLine("mount L L:\")
            configFile.WriteLine("mount M M:\")
            configFile.WriteLine("mount N N:\")
            configFile.WriteLine("mount O O:\")
            configFile.WriteLine("mount P P:\")
            configFile.WriteLine("mount Q Q:\")
            configFile.WriteLine("mount R R:\")
            configFile.WriteLine("mount S S:\")
            configFile.WriteLine("mount T T:\")
            configFile.WriteLine("mount U U:\")
            configFile.WriteLine("mount V V:\")
            configFile.WriteLine("mount W W:\")
            configFile.WriteLine("mount X X:\")
            configFile.WriteLine("mount Y Y:\")
            configFile.WriteLine("path = z:\;G:\FOXBASE\ENGR\STABIL;d:\;")
            ' A path root such as C:\ on its own line switches the emulator shell to that drive
            ' before the cd.
            configFile.WriteLine(pathroot)
            configFile.WriteLine("cd " & shortpath)
            configFile.WriteLine("FS004_CL TEMP004.TXT")
            configFile.WriteLine("exit")
            configFile.Close()

            Dim p1 As New Process
            p1.StartInfo.FileName = pathstring
            p1.StartInfo.Arguments = "-noconsole -conf """ & tmpconfigfilename & """"
            p1.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p1.Start()

            ' WaitForExit blocks this window until the emulator closes, so FS004's output exists
            ' before it is moved.
            p1.WaitForExit()

        Catch
            ' Any error while writing the config or starting the emulator ends the test here, and
            ' the temp files are left in place.
            MessageBox.Show("DOSBox Error. Could not run FS004.")
            Exit Sub
        End Try

        'Move FS004 output files to input directory with original name
        Try
            'copy TEMP004.OUT to the old output file
            File.Delete(oldoutputfile)
            ' FS004's output replaces any earlier .old_out; errors while copying or deleting are
            ' ignored by the empty Catch, and the comparison still starts.
            File.Copy(TempOutputFile, oldoutputfile, True)

            'remove temporary files
            File.Delete(TempOutputFile)
            File.Delete(TempPltFile)

            File.Delete(TempInputFile)
            File.Delete(tmpconfigfilename)

        Catch
        End Try

        comparisonprogname = IO.Path.Combine(dosbasefolder, "WinDiff\WinDiff.exe")


        'send output files to WinDiff to compare files
        Dim p2 As New Process
        p2.StartInfo.FileName = comparisonprogname
        ' Both reports are passed to the comparison program as short paths, each in quotes.
        comparisonparms = """" & GetShortPathName(oldoutputfile, DirectoryPathLength.WindowsXP) & """ """ & _
                          GetShortPathName(newoutputfile, DirectoryPathLength.WindowsXP) & """"

        p2.StartInfo.Arguments = comparisonparms
        p2.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        p2.Start()
        ' The message appears as soon as the comparison program starts; that process is not waited
        ' for.
        MessageBox.Show("Test Completed.")
    End Sub
    ''' <summary>
    ''' Needs at least one analyzed surface, then regenerates the report from the analyzer into the
    ''' chosen file; the name suggested for levee.txt is levee_W1.txt in the same folder.
    ''' </summary>
    Private Sub SaveOutputFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveOutputFileToolStripMenuItem.Click
        Dim j As Integer
        Dim Filename As String
        Dim FS As FailureSurface

        If Analyzer.FailureSurfaces.Count = 0 Then
            MessageBox.Show("Analysis must be performed before report can be generated.")
            Exit Sub
        End If

        Dim analyzedflag As Boolean = False

        For Each FS In Analyzer.FailureSurfaces
            If FS.Analyzed Then
                analyzedflag = True
            End If
        Next

        If Not analyzedflag Then
            MessageBox.Show("Analysis must be performed before report can be generated.")
            Exit Sub
        End If
        Filename = OpenInputFileDialog.FileName
        j = Filename.LastIndexOf(".")
        If (j = -1) Then
            j = Filename.Length
        End If

        SaveOutputFileDialog.Filter = "Output File|*.*"
        SaveOutputFileDialog.FileName = Filename.Substring(0, j) & "_W1.txt"
        If SaveOutputFileDialog.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        ' Writes the report only when the dialog returned a non-empty name.
        If SaveOutputFileDialog.FileName <> "" Then

            Analyzer.ReportFileName = SaveOutputFileDialog.FileName
            Analyzer.GenerateReport()
            Analyzer.WriteReport()
        End If

    End Sub
    ''' <summary>
    ''' Writes the analyzer's current data as an input file; the name suggested for levee.txt is
    ''' levee_New.txt beside it.
    ''' </summary>
    Private Sub SaveInputFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveInputFileToolStripMenuItem.Click
        Dim j As Integer
        Dim Filename As String

        Filename = OpenInputFileDialog.FileName
        j = Filename.LastIndexOf(".")
        If (j = -1) Then
            j = Filename.Length
        End If

        SaveInputFileDialog.Filter = "Input File|*.*"
        SaveInputFileDialog.FileName = Filename.Substring(0, j) & "_New.txt"
        If SaveInputFileDialog.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        If SaveInputFileDialog.FileName <> "" Then
            Dim sfw As New StabilityFileWriter
            sfw.Write(Analyzer, SaveInputFileDialog.FileName)
        End If

    End Sub
    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        Me.Chart1.Printing.Print(True)

    End Sub

    Private Sub PrintPreviewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintPreviewToolStripMenuItem.Click
        Me.Chart1.Printing.PrintPreview()
    End Sub

    Private Sub PrintSetupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintSetupToolStripMenuItem.Click
        Me.Chart1.Printing.PageSetup()
    End Sub

    ''' <summary>
    ''' Only the first failure surface's Analyzed flag is tested before the DGN export is attempted.
    ''' </summary>
    Private Sub MicrostationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MicrostationToolStripMenuItem.Click
        If Analyzer.FailureSurfaces.Count = 0 Then
            MessageBox.Show("Analysis must be performed before exporting to Microstation.")
            Exit Sub
        End If
        ' This test covers surface 0 alone, so a run whose first surface was skipped reports that
        ' no analysis was done.
        If Not (Analyzer.FailureSurfaces(0).Analyzed) Then
            MessageBox.Show("Analysis must be performed before exporting to Microstation.")
            Exit Sub
        End If

        If Analyzer.ExportToMicrostation() Then
            Me.UpdateTextDisplay()
            MessageBox.Show("Microstation DGN Created.")
        Else
            MessageBox.Show("Microstation DGN Not Created.")
        End If

    End Sub
    ''' <summary>
    ''' Orderly shutdown on ending application
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' logfile is emptied after saving, so FormClosed, which Me.Close raises, does not save the
        ' log a second time.
        If Not String.IsNullOrEmpty(logfile) Then
            copy_RichTextBox_to_LogFile()
            logfile = String.Empty
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs on every close, including the window's close box, so the log is saved however the form
    ''' ends.
    ''' </summary>
    Private Sub CrossSectionDisplay_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not String.IsNullOrEmpty(logfile) Then
            copy_RichTextBox_to_LogFile()
        End If

    End Sub
#End Region
#Region "Convenience Routines useful while debugging"
    ''' <summary>
    ''' ScaleView.ZoomReset with no argument steps back one zoom level on each axis.
    ''' </summary>
    Private Sub ResetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetToolStripMenuItem.Click
        'reset zoom to full extent
        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()

    End Sub

    Private Sub UserGuideToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserGuideToolStripMenuItem.Click

        Dim p As Process
        Dim InputFile As String
        Dim pathtouserguide As String

        ' The guide is looked for in the current working directory, which need not be the
        ' program's folder.
        pathtouserguide = Environment.CurrentDirectory
        InputFile = IO.Path.Combine(pathtouserguide, "StabilityWithUplift_User_Guide.pdf")
        p = New Process
        p.StartInfo.FileName = InputFile
        ' Mono cannot open a document through its association itself, so there the desktop's
        ' opener is asked for it.
        If Environment.OSVersion.Platform = PlatformID.Unix Then p.StartInfo.Arguments = """" & InputFile & """" : p.StartInfo.FileName = "xdg-open"

        p.Start()

    End Sub

    Private Sub AboutSELLANOStabilityWithUpliftToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutSELLANOStabilityWithUpliftToolStripMenuItem.Click
        AboutBox.ShowDialog()
    End Sub

#End Region

#Region "New Toolstrip buttons"
    'change mousemode for interaction with graphics

    Private Sub tsbSpecifyPassiveWedge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSpecifyPassiveWedge.Click
        ' Turning off cursor selection makes a left click pick a wedge position instead of
        ' starting a zoom rectangle.
        CurrentMouseMode = MouseMode.SpecifyPassiveWedgeMode
        Chart1.ChartAreas(0).CursorX.IsUserSelectionEnabled = False
        Chart1.ChartAreas(0).CursorY.IsUserSelectionEnabled = False

    End Sub

    Private Sub tsbWindowZoomIn_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles tsbWindowZoomIn.Click
        ' Cursor selection lets a drag draw the zoom rectangle; in this mode clicks add no wedges.
        CurrentMouseMode = MouseMode.WindowZoomInMode
        Chart1.ChartAreas(0).CursorX.IsUserSelectionEnabled = True
        Chart1.ChartAreas(0).CursorY.IsUserSelectionEnabled = True
    End Sub

    ''' <summary>
    ''' Each ZoomReset call undoes one zoom level, so the loop runs ZoomCount+1 times to reach the
    ''' full view; after 3 counted zooms it runs 4 times.
    ''' </summary>
    Private Sub tsbWindowReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbWindowReset.Click
        Dim j As Integer
        'dispay full range of cross section
        'remove multiple zooms
        For j = 0 To ZoomCount
            Chart1.ChartAreas(0).AxisX.ScaleView.ZoomReset()
            Chart1.ChartAreas(0).AxisY.ScaleView.ZoomReset()
        Next
        ZoomCount = 0
    End Sub

    ''' <summary>
    ''' Steps back one zoom level and lowers the count to match, never below 0.
    ''' </summary>
    Private Sub tsbWindowBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbWindowBack.Click
        'display prior window
        Chart1.ChartAreas(0).AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas(0).AxisY.ScaleView.ZoomReset()
        If ZoomCount > 0 Then
            ZoomCount = ZoomCount - 1
        End If

    End Sub
    ''' <summary>
    ''' resets graphics by clearing all plot results and redisplaying input data
    ''' </summary>
    ''' <remarks>uses original input file that is passsed in for filename</remarks>
    Private Sub tsbResetGraphics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbResetGraphics.Click
        ' Rereads the current input file and redraws it, then reanalyzes surfaces 0 through the
        ' one last shown, so the view returns to the same place. Numbering restarts at 1, no run
        ' header is added, and ValidInput is left as it was.
        Dim j As Integer
        Chart1.Series.Clear()
        Me.ClearTextDisplay()

        ' If the reread fails, the chart and text stay empty.
        If StabilityInput.Read(OpenInputFileDialog.FileName) = False Then Exit Sub

        Me.TextCounter = 0

        Analyzer = StabilityInput.Analyzer
        If Analyzer.CheckProfiles() Then Analyzer.FixProfiles()

        ' UpdateGraphicsDisplay sets FailureSurfaceIndex to -1, so the surfaces shown so far are
        ' counted first and N then goes on after them.
        Dim SurfacesShown As Integer = FailureSurfaceIndex
        UpdateGraphicsDisplay()

        ' With SurfacesShown at -1 the loop runs zero times and only the input data is drawn.
        For j = 0 To SurfacesShown
            AnalyzeAndDisplayFailureSurface(j)
        Next
        FailureSurfaceIndex = SurfacesShown

        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()

    End Sub
    ''' <summary>
    ''' Rereads the same file, writes a fresh run header, empties the log file, then runs the same
    ''' profile check and fix prompt as Open; the header uses the file name saved by the last Open.
    ''' </summary>
    Private Sub tsbReloadInputFile_Click(sender As Object, e As System.EventArgs) Handles tsbReloadInputFile.Click
        Chart1.Titles.Clear()
        Chart1.Series.Clear()

        Me.ClearTextDisplay()

        If StabilityInput.Read(OpenInputFileDialog.FileName) = False Then Exit Sub

        TempString = "Stability With Uplift, run " & DateTime.Now & ", input file = " & InputFileNameOnly
        TextBuffer.Add(TempString)
        TextColor.Add(System.Drawing.Color.Black)
        TempString = ""
        TextBuffer.Add(TempString)
        TextColor.Add(System.Drawing.Color.Black)
        Chart1.Titles.Add(OpenInputFileDialog.FileName)

        'erase current log file and overwrite it
        swLogfile.Close()
        ' The current writer is closed first, and the same path is then reopened in overwrite
        ' mode, which empties the log for this run.
        swLogfile = My.Computer.FileSystem.OpenTextFileWriter(logfile, False)

        Me.TextCounter = 0

        Analyzer = StabilityInput.Analyzer
        Me.ValidInput = False
        If Analyzer.CheckProfiles() Then
            Analyzer.FixProfiles()
            UpdateGraphicsDisplay()
            Me.ValidInput = True
            Return
        End If

        UpdateGraphicsDisplay()
        Dim result As DialogResult = MessageBox.Show("Problem Encountered with Profile Definitions. Attempt to Fix?", "Fix Profiles", MessageBoxButtons.YesNo)
        If result = DialogResult.No Then Exit Sub
        Analyzer.FixProfiles()
        UpdateGraphicsDisplay()
        If Analyzer.CheckProfiles() Then
            Me.ValidInput = True
            TempString = "Input File Fixed."
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)
            UpdateTextDisplay()
        End If

    End Sub

#End Region

#Region " Routines to manage text display"

    ''' <summary>
    ''' Repaints the whole box from TextBuffer. Because the box is cleared first, any text written
    ''' straight into it without going into TextBuffer disappears on the next repaint.
    ''' </summary>
    Private Sub UpdateTextDisplay()
        Dim j As Integer
        RichTextBox1.Clear()
        For j = 0 To TextBuffer.Count - 1
            ' Setting SelectionColor before AppendText gives the appended line the color stored at
            ' the same index in TextColor.
            RichTextBox1.SelectionColor = Me.TextColor(j)
            RichTextBox1.AppendText(Me.TextBuffer(j) + Environment.NewLine)
        Next
        RichTextBox1.ScrollToCaret()

    End Sub
    ''' <summary>
    ''' Queues a header, a column heading, one line per passive wedge from index 1 up, and a blank
    ''' line. For stratum 2, elevation -15.34 and counter 4, the header reads "STR   2   EL.  -15.3
    ''' NO   4".
    ''' </summary>
    Sub GenerateFailureSurfaceDisplayText(ByRef iFS As Integer)
        Dim fs As FailureSurface
        Dim j As Integer

        fs = CType(Analyzer.FailureSurfaces(iFS), FailureSurface)

        ' The header takes a counter number too, so headers and wedge lines share one numbering.
        TextCounter = TextCounter + 1

        TempString = (String.Format("STR {0,3:D}", fs.StratumToCheck) & String.Format("   EL. {0,6:F1}", fs.AssumedFailureSurfaceElevation) & String.Format("   NO {0,3:D}", TextCounter))
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)
        TempString = String.Format("NO  DIST       FS ")
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)

        ' Wedge index 0 gets no line here.
        For j = 1 To fs.PassiveWedgeSurfaces.Count - 1
            GeneratePassiveWedgeDisplayText(iFS, j)
        Next
        TempString = ""
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)

    End Sub
    ''' <summary>
    ''' Clears both lists together so they stay the same length.
    ''' </summary>
    Private Sub ClearTextDisplay()
        RichTextBox1.Clear()
        TextBuffer.Clear()
        TextColor.Clear()


    End Sub
    ''' <summary>
    ''' Queues one result line for passive wedge iPWS against the critical active wedge, giving the
    ''' counter, the wedge's first x and its factor of safety. For counter 5, x = 123.46 and FS =
    ''' 1.2567, the line is "  5   123.5    1.257". The box is not repainted here.
    ''' </summary>
    Sub GeneratePassiveWedgeDisplayText(ByRef iFS As Integer, ByRef iPWS As Integer)

        Dim fs As FailureSurface
        Dim fsfos As Double

        fs = CType(Analyzer.FailureSurfaces(iFS), FailureSurface)


        'Display results in RichTextBox1.
        fsfos = fs.FactorsOfSafety(fs.CriticalActiveWedge, iPWS)
        TextCounter = TextCounter + 1

        TempString = String.Format("{0,3:D}", TextCounter) & String.Format("{0,8:F1}", fs.PassiveWedgeSurfaces(iPWS)(0).X) & _
      String.Format("  {0,7:F3}", fsfos)
        TextBuffer.Add(Me.TempString)
        ' Color bands: below 1.3 is red, 1.3 up to but not including 1.4 is dark orange, and 1.4
        ' and above is green; so 1.35 shows dark orange.
        If fsfos < 1.3 Then
            TextColor.Add(System.Drawing.Color.Red)
        ElseIf fsfos < 1.4 Then
            TextColor.Add(System.Drawing.Color.DarkOrange)
        Else
            TextColor.Add(System.Drawing.Color.Green)
        End If

    End Sub
#End Region

#Region "Add Passive Wedge routine for use by mouse move and keybord keydown"


    ''' <summary>
    ''' Accepts a click only inside a chart area, at or beyond the active wedge's first x, and
    ''' within a band around the surface's assumed failure elevation; the new wedge is placed at the
    ''' click x rounded to 0.1.
    ''' </summary>
    Private Sub AddPassiveWedge()

        Dim fs As FailureSurface
        Dim resY As Integer
        Dim g As Graphics
        Dim worldPointValue As Double
        Dim hittestresults As System.Windows.Forms.DataVisualization.Charting.HitTestResult
        Dim AWPSx As Double
        Dim AWpsindex As Integer
        Dim MousePtx, MousePty As Double
        Dim tolerance As Double


        'Add Passive Wedge here
        hittestresults = Chart1.HitTest(MousePoint.X, MousePoint.Y, True)
        ' A click outside every chart area is ignored.
        If hittestresults.ChartArea Is Nothing Then Exit Sub
        worldPointValue = Analyzer.FailureSurfaces(FailureSurfaceIndex).AssumedFailureSurfaceElevation
        MousePtx = hittestresults.ChartArea.AxisX.PixelPositionToValue(MousePoint.X)
        MousePty = hittestresults.ChartArea.AxisY.PixelPositionToValue(MousePoint.Y)
        Dim FSymin As Double
        FSymin = Chart1.ChartAreas(0).AxisY.Minimum
        Dim FSymax As Double
        FSymax = Chart1.ChartAreas(0).AxisY.Maximum
        Dim isize As Integer
        isize = Chart1.Height

        g = CreateGraphics()
        resY = CInt(g.DpiY)
        g.Dispose()

        Dim height1 As Double
        ' height1 is the chart's height in inches less 1 (pixels divided by dpi, minus 1), so
        ' ftperpixel holds axis units per inch. For 600 px at 96 dpi, height1 is 5.25, and a y
        ' axis from -60 to 40 gives about 19.05 units per inch and a tolerance near 5.7.
        height1 = CDbl(isize) / resY - 1
        Dim ftperpixel As Double
        ftperpixel = (FSymax - FSymin) / height1

        tolerance = ftperpixel * 0.3
        AWpsindex = Analyzer.FailureSurfaces(FailureSurfaceIndex).CriticalActiveWedge
        AWPSx = Analyzer.FailureSurfaces(FailureSurfaceIndex).ActiveWedgeSurfaces(AWpsindex)(0).X
        ' With an assumed elevation of -20 and a tolerance of 5.7, clicks from y -25.7 to -14.3
        ' are accepted.
        If MousePtx < AWPSx Or MousePty < (worldPointValue - tolerance) Or MousePty > (worldPointValue + tolerance) Then Exit Sub


        ' This overload places the wedge at the given x; when the analyzer adds nothing, only the
        ' text box is repainted.
        If Analyzer.AddNewPassiveWedge(FailureSurfaceIndex, Math.Round(MousePtx, 1)) Then

            fs = CType(Analyzer.FailureSurfaces(FailureSurfaceIndex), FailureSurface)
            DisplayNewPassiveWedge(fs, fs.CriticalActiveWedge)
            GeneratePassiveWedgeDisplayText(FailureSurfaceIndex, fs.PassiveWedgeSurfaces.Count - 1)
        End If
        Me.UpdateTextDisplay()

    End Sub
#End Region

#Region "others"
    ''' <summary>
    ''' Each Trace message goes into the buffer in black and is also appended to the box directly,
    ''' so the box matches the buffer without a full repaint.
    ''' </summary>
    Sub TraceListener_Receive(ByVal sender As Object, ByVal e As ReceiveEventArgs) Handles consoleTraceListener.Receive

        TextBuffer.Add(e.Text)
        TextColor.Add(System.Drawing.Color.Black)
        RichTextBox1.SelectionColor = System.Drawing.Color.Black
        RichTextBox1.AppendText(e.Text & System.Environment.NewLine)
        RichTextBox1.ScrollToCaret()


    End Sub

    ''' <summary>
    ''' The labels are blanked first, so they stay blank when the pointer is outside the plot area,
    ''' when a value is NaN, or when an error is swallowed below.
    ''' </summary>
    Private Sub Chart1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseMove
        ToolStripStatusLabelX.Text = "       "
        ToolStripStatusLabelY.Text = "       "
        Try
            Dim xvalue, yvalue As Double
            MousePoint.X = e.X
            MousePoint.Y = e.Y
            Dim hittestresults As System.Windows.Forms.DataVisualization.Charting.HitTestResult
            hittestresults = Chart1.HitTest(MousePoint.X, MousePoint.Y, True)
            If hittestresults.ChartArea Is Nothing Then Exit Sub

            xvalue = hittestresults.ChartArea.AxisX.PixelPositionToValue(MousePoint.X)
            yvalue = hittestresults.ChartArea.AxisY.PixelPositionToValue(MousePoint.Y)
            If Double.IsNaN(yvalue) Then Exit Sub
            If Double.IsNaN(xvalue) Then Exit Sub

            ' The format gives grouped digits with two decimals, so 12345.678 shows as 12,345.68.
            ToolStripStatusLabelX.Text = Format(xvalue, "##,##0.00")
            ToolStripStatusLabelY.Text = Format(yvalue, "##,##0.00")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Closes the log writer so the file is not held open, then bolds all the text at size 10 and
    ''' saves the box as RTF over the log path; the bolding also changes what the box shows.
    ''' </summary>
    Private Sub copy_RichTextBox_to_LogFile()

        ' Richtextbox text to logfile

        swLogfile.Close()
        Me.RichTextBox1.SelectAll()
        RichTextBox1.SelectionFont = New Font("Default", 10, FontStyle.Bold)

        RichTextBox1.SaveFile(logfile)

    End Sub

#End Region

#Region "Analysis Routines to Open ALS File and Add Berms and Cuts"

    Private Sub MississippiRiverRevetmentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MississippiRiverRevetmentsToolStripMenuItem1.Click

        ' Each range dialog is given RichTextBox1; anything it writes there is not in TextBuffer,
        ' so the next UpdateTextDisplay clears it.
        Dim RangeDialog As RSRevetmentRange = New RSRevetmentRange(1, "MRRLIMIT", RichTextBox1)

        RangeDialog.ShowDialog()

    End Sub

    Private Sub MississippiRiverLeveesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MississippiRiverLeveesToolStripMenuItem1.Click

        Dim RangeDialog As RSRevetmentRange = New RSRevetmentRange(1, "MRLLIMIT", RichTextBox1)
        RangeDialog.ShowDialog()
    End Sub

    Private Sub AtchafalyaRiverRevetmentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AtchafalyaRiverRevetmentsToolStripMenuItem1.Click
        Dim RangeDialog As RSRevetmentRange = New RSRevetmentRange(300, "ATCRLMIT", RichTextBox1)

        RangeDialog.ShowDialog()

    End Sub

    Private Sub AtchafalyaBasinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AtchafalyaBasinToolStripMenuItem1.Click
        MessageBox.Show("Not Implemented")
    End Sub

    Private Sub OtherToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OtherToolStripMenuItem1.Click

        ' This constructor form takes only the code and the box, with no leading number.
        Dim RangeDialog As New RSRevetmentRange("OTHLIMIT", RichTextBox1)
        RangeDialog.ShowDialog()


    End Sub

    Private Sub UPLFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UPLFilesToolStripMenuItem1.Click

        Dim FileAnalysisDialog As New RSFileAnalysis

        ' After the dialog closes, the box is repainted from TextBuffer.
        FileAnalysisDialog.ShowDialog()
        UpdateTextDisplay()
    End Sub


    Private Sub SPMFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SPMFilesToolStripMenuItem1.Click
        MessageBox.Show("Not Implemented.")
    End Sub

    Private Sub TestToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestToolStripMenuItem3.Click
        MessageBox.Show("Not Implemented")
    End Sub


    Private Sub ScanCurrentToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanCurrentToolStripMenuItem1.Click
        MessageBox.Show("Not Implemented")
    End Sub

    Private Sub ToUPLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToUPLToolStripMenuItem2.Click

        Dim dlg As SPM2BERM = New SPM2BERM()
        dlg.ShowDialog()
        UpdateTextDisplay()

    End Sub

    Private Sub ToSPMToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToSPMToolStripMenuItem2.Click
        MessageBox.Show("Not Implemented.")

    End Sub

    Private Sub ToUPLToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToUPLToolStripMenuItem3.Click

        Dim dlg As SPM2CUT = New SPM2CUT()
        dlg.ShowDialog()
        UpdateTextDisplay()

    End Sub

    Private Sub ToSPMToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToSPMToolStripMenuItem3.Click
        MessageBox.Show("Not Implemented.")
    End Sub

    Private Sub RangeScanPlotToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RangeScanPlotToolStripMenuItem.Click
        PelvaDex.RangeScanPlot.ShowDialog()
    End Sub

#End Region

#Region "New Program for Range Scan"

    ''' <summary>
    ''' This item is also removed from the File menu unless RangeScan is "1". It repeats the Open
    ''' steps, then shifts the profiles with OffsetProfiles before drawing. It does not set
    ''' ValidInput.
    ''' </summary>
    Private Sub OffsetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OffsetToolStripMenuItem.Click
        ' Repeats the Open steps but runs FixProfiles only after a passing check and shows no fix
        ' prompt.
        Dim i As Integer
        Dim Filename As String
        Dim ContainingFolder As String

        'Close open logfile
        If Not String.IsNullOrEmpty(logfile) Then
            Try
                copy_RichTextBox_to_LogFile()
            Catch ex As Exception
                MessageBox.Show("Can't save log file for previous data run using:" & Chr(13) & Chr(10) & logfile)
            End Try
        End If


        OpenInputFileDialog.FileName = ""
        If OpenInputFileDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        Chart1.Titles.Clear()
        Chart1.Series.Clear()

        ClearTextDisplay() 'Remove all text from RichtextBox1.

        If StabilityInput.Read(OpenInputFileDialog.FileName) = False Then logfile = String.Empty : tsbReloadInputFile.Enabled = False : Exit Sub

        InputFileNameOnly = System.IO.Path.GetFileName(OpenInputFileDialog.FileName)

        'Create log file name
        Filename = OpenInputFileDialog.FileName
        i = Filename.LastIndexOf(".")
        If (i = -1) Then
            i = Filename.Length
        End If
        logfile = Filename.Substring(0, i) & "_log.rtf"

        Me.TempString = "Stability With Uplift, run " & DateTime.Now & ", input file = " & InputFileNameOnly
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)
        Me.TempString = ""
        TextBuffer.Add(Me.TempString)
        TextColor.Add(System.Drawing.Color.Black)

        'Set text display font size to 10
        RichTextBox1.Font = New Font("Default", 10, FontStyle.Regular)

        Chart1.Titles.Add(OpenInputFileDialog.FileName)

        If My.Computer.FileSystem.FileExists(logfile) Then
            ContainingFolder = System.IO.Path.GetFileName(logfile)
            Me.TempString = "Log file " & ContainingFolder & " will be overwritten if you proceed."
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)
            Me.TempString = ""
            TextBuffer.Add(Me.TempString)
            TextColor.Add(System.Drawing.Color.Black)

            UpdateTextDisplay()
        End If

        swLogfile = My.Computer.FileSystem.OpenTextFileWriter(logfile, False)

        Analyzer = StabilityInput.Analyzer
        If Analyzer.CheckProfiles() Then
            Analyzer.FixProfiles()
        End If
        ' The profiles are shifted after the check and fix and before the axis range is read, so
        ' the plot uses the shifted extents.
        Analyzer.OffsetProfiles(200)


        'set x-axis range
        xmin = Analyzer.GetMinX
        xmax = Analyzer.GetMaxX

        xmin = DrawingRoutines.RoundLo(xmin, 10)
        xmax = DrawingRoutines.RoundHi(xmax, 10)
        'don't need xmax when axisx.minimum is greater than axisx.maximum 
        Chart1.ChartAreas(0).AxisX.Minimum = xmin

        ' From here on, the same drawing steps as UpdateGraphicsDisplay are repeated in place, on
        ' the shifted data.
        If Analyzer.PlotDirectionControl = 1 Then
            Chart1.ChartAreas("ChartArea1").AxisX.IsReversed = True
        Else
            Chart1.ChartAreas("ChartArea1").AxisX.IsReversed = False
        End If


        'Display piezometric profiles
        DisplayPiezometricProfiles()

        'display profiles
        DisplayProfiles()

        'Display borings
        DisplayBorings()
        FailureSurfaceIndex = -1

        Chart1.ChartAreas("ChartArea1").AxisX.ScaleView.ZoomReset()
        Chart1.ChartAreas("ChartArea1").AxisY.ScaleView.ZoomReset()

        tsbReloadInputFile.Enabled = True
        tsbResetGraphics.Enabled = True

    End Sub
#End Region

End Class
