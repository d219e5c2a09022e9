Imports Geotech
Imports StabilityWithUplift

''' <summary>The main window's jobs, each run through its menu, key or mouse as a user runs it.</summary>
Public Class MainWindowJobTests

    Private Shared Function SeriesNames(ByVal Form As CrossSectionDisplay) As List(Of String)
        Return Form.Chart1.Series.Select(Function(s) s.Name).ToList()
    End Function

    Private Shared Function Analyzer(ByVal Form As CrossSectionDisplay) As StabilityAnalyzer
        Return Form.Analyzer
    End Function

    ''' <summary>The lines written so far, shown in the text display at its next update.</summary>
    Private Shared Function TextLines(ByVal Form As CrossSectionDisplay) As List(Of String)
        ' TextBuffer is private, so it is read by reflection and cast to ArrayList; ToList copies
        ' its lines, and later writes do not appear in the list returned.
        Dim buffer = GetType(CrossSectionDisplay).GetField("TextBuffer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form)
        Return CType(buffer, ArrayList).Cast(Of String).ToList()
    End Function

    <Fact>
    Public Sub OpenDrawsTheCrossSectionAndStartsTheLog()
        ' Each copy sits in its own temporary folder, so the log written beside the input belongs
        ' to this test alone.
        Dim input = DataCopy("bank.upl")
        Using form = NewWindow()
            ' OpenWith answers the open dialog with the file and closes any message box that
            ' follows with OK.
            OpenWith(form, form.OpenToolStripMenuItem, input)
            Dim chart = form.Chart1
            Assert.Equal(input, chart.Titles(0).Text)
            ' three boundary profiles, the piezometric line and its water symbol, the boring
            Assert.Equal(3, chart.Series.Where(Function(s) s.BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid AndAlso s.Color <> Color.Blue AndAlso s.ChartType = DataVisualization.Charting.SeriesChartType.Line).Count)
            ' The only dashed series is the piezometric line; its points flattened into x,y pairs
            ' give (0,95) then (250,82).
            Assert.Equal({0.0, 95.0, 250.0, 82.0}, chart.Series.First(Function(s) s.BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Dash).Points.SelectMany(Function(p) {p.XValue, p.YValues(0)}))
            ' The boring is the only point-type series, and Single fails if there is any other, so
            ' it stands at x = 100.
            Dim boring = chart.Series.Single(Function(s) s.ChartType = DataVisualization.Charting.SeriesChartType.Point)
            Assert.Equal(100.0, boring.Points(0).XValue)
            ' The log path is the input path with its extension taken off and "_log.rtf" added,
            ' e.g. bank.upl gives bank_log.rtf.
            Assert.True(File.Exists(Path.ChangeExtension(input, Nothing) & "_log.rtf"))
            ' The first buffered line holds the run header and ends with the input file's name
            ' only, not its folder.
            Assert.StartsWith("Stability With Uplift, run ", TextLines(form)(0))
            Assert.EndsWith("input file = bank.upl", TextLines(form)(0))
        End Using
    End Sub

    <Fact>
    Public Sub OpenOfABadFileReportsItsLineAndKeepsTheWindow()
        ' bad.upl is bank.upl with the line starting "30 120" cut down to those two numbers, the
        ' line the message reports as 8.
        Dim good = DataCopy("bank.upl")
        Dim bad = Path.Combine(Path.GetDirectoryName(good), "bad.upl")
        File.WriteAllLines(bad, File.ReadAllLines(good).Select(Function(l) If(l.StartsWith("30 120"), "30 120", l)))
        Using form = NewWindow()
            ' The good file is opened and its first surface analyzed, so its log holds a surface
            ' when the bad file is chosen.
            OpenWith(form, form.OpenToolStripMenuItem, good)
            Key(form, Keys.N)
            ' Messages holds every box shown during the open, and there must be exactly one.
            Dim messages = OpenWith(form, form.OpenToolStripMenuItem, bad)
            Assert.Equal({"Input file error on line: 8"}, messages)
            ' A failed open leaves the earlier input in place: the analyzer still names the good
            ' file.
            Assert.Equal(good, Analyzer(form).InputFileName)
            form.Close()
        End Using
        ' the good file's log, saved as the bad one was chosen, is kept when the window closes
        Dim saved As New RichTextBox
        ' LoadFile reads the file as RTF, so Lines gives its plain text.
        saved.LoadFile(Path.ChangeExtension(good, Nothing) & "_log.rtf")
        Assert.Contains("STR   1   EL.   84.0   NO   1", saved.Lines)
    End Sub

    <Fact>
    Public Sub ProfilesThatNeedFixingAreFixedWhenTheUserSaysYes()
        Dim input = DataCopy("crossing.upl")
        Using form = NewWindow()
            ' Press("Yes") is queued after the file choice, so it answers the second modal dialog,
            ' the question whether to fix the profiles.
            Dim messages = OpenWith(form, form.OpenToolStripMenuItem, input, DialogAnswers.Press("Yes"))
            Assert.Equal({"Problem Encountered with Profile Definitions. Attempt to Fix?"}, messages)
            Assert.Contains("Input File Fixed.", form.RichTextBox1.Lines)
            ' After the fix, the profiles must pass the same check that failed before.
            Assert.True(Analyzer(form).CheckProfiles())
            ' the crossing profile is cut where it meets the surface
            Assert.Equal({"0,85", "137.5,85", "150,80", "250,80"}, Analyzer(form).Profiles(1).Cast(Of Point).Select(Function(p) p.X & "," & p.Y))
        End Using
        ' after a good file, one whose fix the user declines is not analyzed by N
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            ' The same file is opened again, and this time the fix is declined with No.
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("crossing.upl"), DialogAnswers.Press("No"))
            ' For bank.upl, three presses reach the last-surface message, as the next test shows,
            ' so its absence here shows that N analyzed nothing.
            For i = 1 To 3
                Key(form, Keys.N)
            Next
            Assert.DoesNotContain("Last Failure Surface.", TextLines(form))
        End Using
    End Sub

    <Fact>
    Public Sub KeyNAnalyzesEachSurfaceThenSaysItWasTheLast()
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            ' The series count before any analysis, to measure what the first N adds.
            Dim before = form.Chart1.Series.Count
            Key(form, Keys.N)
            Assert.Contains("STR   1   EL.   84.0   NO   1", form.RichTextBox1.Lines)
            ' The row for passive wedge 2 at 120.0 is kept now and checked after the later
            ' presses; Single requires exactly one such row.
            Dim row = form.RichTextBox1.Lines.Single(Function(l) l.StartsWith("  2   120.0"))
            ' More than two series must be added by analyzing the first surface.
            Assert.True(form.Chart1.Series.Count > before + 2)
            Key(form, Keys.N)
            Key(form, Keys.N)
            ' The third press reaches surface 3, which lies in stratum 2 at elevation 65.0.
            Assert.Contains("STR   2   EL.   65.0   NO   3", form.RichTextBox1.Lines)
            Assert.Equal("Last Failure Surface.", form.RichTextBox1.Lines.Last(Function(l) l <> ""))
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            ' The rows number passive wedges from 1, so row 2 belongs to passive index 1; e.g. a
            ' factor of 1.2345 gives "  2   120.0    1.235".
            Dim fos = fs.FactorsOfSafety(fs.CriticalActiveWedge, 1)
            Assert.Equal(String.Format("  2   120.0  {0,7:F3}", fos), row)
            ' Selects "120" at the first "120.0" in the text; the expected colour is red below
            ' 1.3, dark orange below 1.4 and green otherwise, e.g. 1.35 gives DarkOrange.
            form.RichTextBox1.Select(form.RichTextBox1.Text.IndexOf("120.0"), 3)
            ' Colors are compared by ToArgb, because Color equality also compares names and a
            ' known color never equals the same value read back.
            Assert.Equal(If(fos < 1.3, Color.Red, If(fos < 1.4, Color.DarkOrange, Color.Green)).ToArgb, form.RichTextBox1.SelectionColor.ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub EnterAddsAPassiveWedgeWhereTheAnalyzerPlacesIt()
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            ' Enter before any analysis adds no passive wedge to surface 0.
            Key(form, Keys.Enter)
            Assert.Equal(0, CType(Analyzer(form).FailureSurfaces(0), FailureSurface).PassiveWedgeSurfaces.Count)
            ' After N the surface holds two passive wedges; Enter adds a third at 122.0, the place
            ' the analyzer picks.
            Key(form, Keys.N)
            Dim series = form.Chart1.Series.Count
            Key(form, Keys.Enter)
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            Assert.Equal(3, fs.PassiveWedgeSurfaces.Count)
            Assert.Equal(122.0, CDbl(fs.PassiveWedgeSurfaces(2)(0).X))
            ' The new wedge gets row 3 in the log, since rows number wedges from 1.
            Assert.True(form.RichTextBox1.Lines.Any(Function(l) l.StartsWith("  3   122.0")))
            Assert.True(form.Chart1.Series.Count > series)
        End Using
    End Sub

    <Fact>
    Public Sub AClickOnTheFailureSurfaceAddsAPassiveWedgeThere()
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            Key(form, Keys.N)
            Dim area = form.Chart1.ChartAreas(0)
            ' Pixel takes the pixel whose axis value is nearest, here x = 125 and y = 84, the
            ' surface's elevation.
            Dim x = Pixel(area.AxisX, 125, form.Chart1.Width), y = Pixel(area.AxisY, 84, form.Chart1.Height)
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            ' The ground runs from (100,100) to (150,80), so it is at 90 at x = 125, and a click
            ' at 105 is above it and must add nothing.
            ClickChart(form.Chart1, x, Pixel(area.AxisY, 105, form.Chart1.Height))
            Assert.Equal(2, fs.PassiveWedgeSurfaces.Count)
            ' A click on the surface at elevation 84 adds a third wedge.
            ClickChart(form.Chart1, x, y)
            Assert.Equal(3, fs.PassiveWedgeSurfaces.Count)
            ' The wedge's x is the clicked pixel's axis value rounded to one place, and it must
            ' lie within 0.5 of 125.
            Assert.Equal(Math.Round(area.AxisX.PixelPositionToValue(x), 1), fs.PassiveWedgeSurfaces(2)(0).X)
            Assert.InRange(CDbl(fs.PassiveWedgeSurfaces(2)(0).X), 124.5, 125.5)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAnalysisReportWritesTheReport()
        Dim input = DataCopy("bank.upl")
        ' The report goes into the same temporary folder as the input copy.
        Dim report = Path.Combine(Path.GetDirectoryName(input), "bank_W1.txt")
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, input)
            Using answers As New DialogAnswers
                ' Before any analysis the report is refused with a single message box.
                form.SaveOutputFileToolStripMenuItem.PerformClick()
                Assert.Equal({"Analysis must be performed before report can be generated."}, answers.Messages)
            End Using
            Key(form, Keys.N)
            ' ChooseFile fills the form's own SaveOutputFileDialog with the report path and
            ' accepts it.
            Using New DialogAnswers(DialogAnswers.ChooseFile(form.SaveOutputFileDialog, report))
                form.SaveOutputFileToolStripMenuItem.PerformClick()
            End Using
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            ' The factor is formatted as the check expects it, with width 8 and two places, then
            ' trimmed, e.g. 1.2345 gives "1.23", and must appear anywhere in the report.
            Assert.Contains(String.Format("{0,8:F2}", fs.FactorsOfSafety(fs.CriticalActiveWedge, 0)).Trim, File.ReadAllText(report))
        End Using
    End Sub

    <Fact>
    Public Sub SaveInputFileWritesAFileThatReadsBackTheSame()
        Dim input = DataCopy("bank.upl")
        ' Moving the start from 95 to 95.5 puts a decimal into the saved file, so the culture
        ' switch below matters.
        File.WriteAllText(input, File.ReadAllText(input).Replace("0 95 250 82", "0 95.5 250 82"))
        Dim saved = Path.Combine(Path.GetDirectoryName(input), "bank_New.txt")
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, input)
            Key(form, Keys.N)
            ' Enter adds the passive wedge at 122 to surface 0, and the save must keep it.
            Key(form, Keys.Enter)
            ' saved where the culture's decimal separator is a comma
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Using New DialogAnswers(DialogAnswers.ChooseFile(form.SaveInputFileDialog, saved))
                form.SaveInputFileToolStripMenuItem.PerformClick()
            End Using
            ' The culture is put back before reading, so the saved file is parsed under the
            ' thread's original culture.
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Dim reader As New StabilityFileReader
            ' Any message box Read shows is closed with its first button, so a failing read cannot
            ' leave the test waiting.
            Using New DialogAnswers
                Assert.True(reader.Read(saved))
            End Using
            Dim a = Analyzer(form), b = reader.Analyzer
            Assert.Equal(a.TitleLine1, b.TitleLine1)
            ' Only the number of points in each profile is compared, not their coordinates.
            Assert.Equal(a.Profiles.Select(Function(p) p.Count), b.Profiles.Select(Function(p) p.Count))
            ' The piezometric heights, including 95.5, must survive the comma culture unchanged.
            Assert.Equal(a.PiezometricProfiles(0).Cast(Of Point).Select(Function(p) p.Y), b.PiezometricProfiles(0).Cast(Of Point).Select(Function(p) p.Y))
            Assert.Equal(a.Strata.Cast(Of Stratum).Select(Function(s) CDbl(s.SoilFrictionAngle)), b.Strata.Cast(Of Stratum).Select(Function(s) CDbl(s.SoilFrictionAngle)))
            ' The locations are cast to Object and converted one by one with CDbl; surface 0 keeps
            ' 130, 120 and the added 122, and surface 1 keeps 180.
            Assert.Equal({130.0, 120.0, 122.0}, CType(b.FailureSurfaces(0), FailureSurface).PassiveWedgeLocations.Cast(Of Object).Select(Function(v) CDbl(v)))
            Assert.Equal({180.0}, CType(b.FailureSurfaces(1), FailureSurface).PassiveWedgeLocations.Cast(Of Object).Select(Function(v) CDbl(v)))
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreviewShowsTheChartEachTime()
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            ' The preview is opened twice, so a chart drawn only on the first preview fails on the
            ' second.
            For i = 1 To 2
                Dim page As Bitmap = Nothing
                Using New DialogAnswers(Sub(f)
                                            Dim control = CType(f, PrintPreviewDialog).PrintPreviewControl
                                            ' The preview control's pages are read from its
                                            ' private page_infos field; the first page's image is
                                            ' copied before f.Close, so the test holds its own
                                            ' bitmap.
                                            Dim pages = CType(GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(control), Drawing.Printing.PreviewPageInfo())
                                            If pages IsNot Nothing AndAlso pages.Length > 0 Then page = New Bitmap(pages(0).Image)
                                            f.Close()
                                        End Sub)
                    form.PrintPreviewToolStripMenuItem.PerformClick()
                End Using
                Assert.NotNull(page)
                ' the chart's grey plot area is on the page
                Dim pixels = From x In Enumerable.Range(0, page.Width \ 10) From y In Enumerable.Range(0, page.Height \ 10) Select page.GetPixel(10 * x, 10 * y).ToArgb
                Assert.Contains(form.Chart1.ChartAreas(0).BackColor.ToArgb, pixels)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ExportToMicrostationDrawsTheAnalysisIntoTheDrawing()
        Dim input = DataCopy("bank.upl")
        Dim dgn = Path.Combine(Path.GetDirectoryName(input), "bank.dgn")
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, input)
            Using answers As New DialogAnswers
                ' Before any analysis the export is refused with one message box.
                form.MicrostationToolStripMenuItem.PerformClick()
                Assert.Equal({"Analysis must be performed before exporting to Microstation."}, answers.Messages)
            End Using
            Key(form, Keys.N)
            ' Cancel draws nothing, whether or not MicroStation is still running
            Using New DialogAnswers(DialogAnswers.Press("Cancel"))
                form.MicrostationToolStripMenuItem.PerformClick()
            End Using
            Assert.False(File.Exists(dgn))
            Dim fields As String = Nothing
            ' The first answer fills the export dialog; the Browse click inside it opens the save
            ' dialog, which a later tick answers with the second answer, ChooseFile(dgn), before
            ' OK is pressed.
            Using answers As New DialogAnswers(Sub(f)
                                                   Dim box = Function(name As String) DialogAnswers.AllControls(f).First(Function(c) c.Name = name)
                                                   ' The default field values are kept before being
                                                   ' overwritten, so the check below sees what the
                                                   ' dialog showed.
                                                   fields = box("textBoxSeedFile").Text & "|" & box("textBoxCellLibrary").Text
                                                   Dim bin = Path.GetDirectoryName(GetType(MainWindowJobTests).Assembly.Location)
                                                   ' Both files come from the test's own bin folder.
                                                   box("textBoxSeedFile").Text = Path.Combine(bin, "seed.dgn")
                                                   box("textBoxCellLibrary").Text = Path.Combine(bin, "cells.cel")
                                                   CType(box("button1"), Button).PerformClick() ' the output file's Browse
                                                   DialogAnswers.Press("OK")(f)
                                               End Sub, DialogAnswers.ChooseFile(dgn))
                form.MicrostationToolStripMenuItem.PerformClick()
                ' The last message must report that the drawing was written.
                Assert.Equal("Microstation DGN Created.", answers.Messages.Last)
            End Using
            Assert.Equal("seed.dgn|cells.cel", fields)
            ' The file is read as text lines, one "model=... points=(...)" or "text=..." entry per
            ' line.
            Dim listing = File.ReadAllLines(dgn)
            ' The ground profile from the bank: (0,100), (100,100), (150,80), (250,80); then the
            ' piezometric line and the title text.
            Assert.Contains(listing, Function(l) l.StartsWith("model=Default LineString") AndAlso l.EndsWith("points=(0,100) (100,100) (150,80) (250,80)"))
            Assert.Contains(listing, Function(l) l.StartsWith("model=Default Line ") AndAlso l.EndsWith("points=(0,95) (250,82)"))
            Assert.Contains(listing, Function(l) l.EndsWith("text=""SAMPLE BANK WITH UPLIFT"""))
            ' the critical active wedge runs from the failure surface up to the ground
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            Dim wedge = CType(fs.ActiveWedgeSurfaces(fs.CriticalActiveWedge), ArrayList).Cast(Of Point).ToList()
            ' The first wedge point at y = 100 is where the critical active wedge reaches the
            ' ground.
            Dim top = wedge.First(Function(p) p.Y = 100)
            ' The wedge runs from its first point at elevation 84 to that point at 100, formatted
            ' with each value's default ToString.
            Assert.Contains(listing, Function(l) l.Contains(String.Format("points=({0},84) ({1},100)", wedge(0).X, top.X)))
            ' The soil note CLAY must be written as text on the Soil_Properties model.
            Assert.Contains(listing, Function(l) l.StartsWith("model=Soil_Properties Text") AndAlso l.EndsWith("text=""CLAY"""))
        End Using
    End Sub

    <Fact>
    Public Sub ExitAndClosingSaveTheLogAsRtf()
        Dim input = DataCopy("bank.upl")
        ' The log lies beside the input, with the extension taken off and "_log.rtf" added.
        Dim log = Path.ChangeExtension(input, Nothing) & "_log.rtf"
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, input)
            Key(form, Keys.N)
            ' Exit must save the log, including the surface just analyzed.
            form.ExitToolStripMenuItem.PerformClick()
        End Using
        Dim saved As New RichTextBox
        saved.LoadFile(log)
        Assert.Contains("STR   1   EL.   84.0   NO   1", saved.Lines)
        ' Deleting the log shows that a plain Close, with no analysis, writes it again as RTF.
        File.Delete(log)
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, input)
            form.Close()
        End Using
        Assert.StartsWith("{\rtf", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub ToolbarResetReloadZoomAndStatusBar()
        Using form = NewWindow()
            OpenWith(form, form.OpenToolStripMenuItem, DataCopy("bank.upl"))
            Key(form, Keys.N)
            Key(form, Keys.Enter)
            Dim chart = form.Chart1, area = chart.ChartAreas(0)
            ' reset graphics re-reads the input and redraws the surfaces analyzed so far
            form.tsbResetGraphics.PerformClick()
            Dim fs As FailureSurface = Analyzer(form).FailureSurfaces(0)
            Assert.True(fs.Analyzed)
            Assert.Equal(2, fs.PassiveWedgeSurfaces.Count)
            ' The next N carries on with surface 1 rather than starting again.
            Key(form, Keys.N)
            Assert.True(CType(Analyzer(form).FailureSurfaces(1), FailureSurface).Analyzed)
            Assert.Contains("STR   1   EL.   84.0   NO   1", form.RichTextBox1.Lines)
            ' reload starts again from the file
            form.tsbReloadInputFile.PerformClick()
            Assert.False(CType(Analyzer(form).FailureSurfaces(0), FailureSurface).Analyzed)
            ' zoom in by dragging, then window back and window reset
            Dim full = area.AxisX.PixelPositionToValue(100)
            form.tsbWindowZoomIn.PerformClick()
            ' The first drag zooms in and the second zooms further; Back returns to the first zoom
            ' and window reset to the full view.
            DragChart(chart, 300, 60, 600, 200)
            Dim zoomed = area.AxisX.PixelPositionToValue(100)
            DragChart(chart, 300, 60, 600, 200)
            Assert.NotEqual(full, zoomed)
            form.tsbWindowBack.PerformClick()
            Assert.Equal(zoomed, area.AxisX.PixelPositionToValue(100))
            form.tsbWindowReset.PerformClick()
            Assert.Equal(full, area.AxisX.PixelPositionToValue(100))
            DragChart(chart, 300, 60, 600, 200)
            ' A drag after the window reset zooms again, and the Reset menu item must also return
            ' the full view.
            form.ResetToolStripMenuItem.PerformClick()
            Assert.Equal(full, area.AxisX.PixelPositionToValue(100))
            ' back in wedge mode a drag does not zoom
            form.tsbSpecifyPassiveWedge.PerformClick()
            ' After switching to passive wedge mode, the same drag must leave the view unchanged.
            DragChart(chart, 300, 60, 600, 200)
            Assert.Equal(full, area.AxisX.PixelPositionToValue(100))
            ' the status bar shows x and y under the mouse
            Dim x = Pixel(area.AxisX, 120, chart.Width), y = Pixel(area.AxisY, 90, chart.Height)
            ' A move with no button pressed only updates the status bar.
            GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(chart, {New MouseEventArgs(MouseButtons.None, 0, x, y, 0)})
            ' The labels are parsed with CDbl under the current culture and must lie within 1 of
            ' 120 and 90.
            Assert.InRange(CDbl(form.ToolStripStatusLabelX.Text), 119.0, 121.0)
            Assert.InRange(CDbl(form.ToolStripStatusLabelY.Text), 89.0, 91.0)
        End Using
    End Sub

    <Fact>
    Public Sub HelpShowsTheAboutBoxAndOpensTheUserGuide()
        Using form = NewWindow()
            Dim title As String = Nothing
            ' The answer records the about box's title before closing it with OK.
            Using New DialogAnswers(Sub(f)
                                        title = f.Text
                                        DialogAnswers.Press("OK")(f)
                                    End Sub)
                form.AboutSELLANOStabilityWithUpliftToolStripMenuItem.PerformClick()
            End Using
            Assert.Equal("About Stability With Uplift", title)
            ' the desktop's file association opens the guide: here a recording xdg-open
            Dim bin = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
            Directory.CreateDirectory(bin)
            Dim opened = Path.Combine(bin, "opened.txt")
            File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
            ' chmod makes the script executable; UseShellExecute is False, so chmod runs directly.
            Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("chmod", "+x " & Path.Combine(bin, "xdg-open")) With {.UseShellExecute = False}).WaitForExit()
            Dim searchPath = Environment.GetEnvironmentVariable("PATH"), folder = Environment.CurrentDirectory
            Environment.SetEnvironmentVariable("PATH", bin & ":" & searchPath)
            ' The current directory is the program's folder during the click; it and PATH are both
            ' put back in Finally.
            Environment.CurrentDirectory = Path.GetDirectoryName(GetType(CrossSectionDisplay).Assembly.Location)
            Try
                form.UserGuideToolStripMenuItem.PerformClick()
                ' The script runs in its own process, so the test waits up to 100 x 50 ms, five
                ' seconds, for its output.
                For i = 1 To 100
                    If File.Exists(opened) Then Exit For
                    Threading.Thread.Sleep(50)
                Next
            Finally
                Environment.SetEnvironmentVariable("PATH", searchPath)
                Environment.CurrentDirectory = folder
            End Try
            Dim guide = File.ReadAllText(opened).Trim
            ' The argument must be the full path of the guide in the program's folder, and that
            ' file must start with %PDF.
            Assert.Equal(Path.Combine(Path.GetDirectoryName(GetType(CrossSectionDisplay).Assembly.Location), "StabilityWithUplift_User_Guide.pdf"), guide)
            Assert.StartsWith("%PDF", File.ReadAllText(guide))
        End Using
    End Sub

    <Fact>
    Public Sub OffsetOpensAndShiftsEveryProfileBy200()
        ' "1" gives the window its range-scan menus, where the Offset item is.
        Using form = NewWindow("1")
            OpenWith(form, form.OffsetToolStripMenuItem, DataCopy("bank.upl"))
            Dim a = Analyzer(form)
            ' The first profile's x values 0, 100, 150, 250 are each shifted by 200, giving 200,
            ' 300, 350, 450.
            Assert.Equal({200.0, 300.0, 350.0, 450.0}, a.Profiles(0).Cast(Of Point).Select(Function(p) p.X))
            Assert.Equal(450.0, a.Profiles(2).Cast(Of Point).Last.X)
            ' The chart's Profile1 series draws that first profile, so it starts at 200 as well.
            Assert.Equal(200.0, form.Chart1.Series.FindByName("Profile1").Points(0).XValue)
        End Using
    End Sub

End Class
