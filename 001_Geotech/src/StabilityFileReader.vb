' Reads a plain-text slope stability input file into a new StabilityAnalyzer held in the Analyzer
' field, returning True on success and False after showing a message box. Sections are consumed
' strictly in order: two title lines, plot settings, counts, boring positions, one soil line per
' stratum, the stratum boundary profiles, optional uplift data, then any number of failure-surface
' records until end of file. Every line comes through the nested MyReader, which drops blank and
' comment lines and cuts trailing comments, and whose LineNumber feeds the error messages.
' StabilityFileWriter.Write produces the same layout.
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Public Class StabilityFileReader
    ''' <summary>
    ''' Trace source for this reader; only the unit-weight check below writes to it.
    ''' </summary>
    Private ReadOnly ts As New TraceSource("StabilityWithUplift")
    ''' <summary>
    ''' When set, each stratum, profile, selector and wedge-location line longer than 72 characters
    ''' (after trailing blanks and comments are removed) is reported in a message box, and Read
    ''' returns False once the whole file has been parsed.
    ''' </summary>
    Public Run_FS004_and_NewProg As Boolean = False


    ''' <summary>
    ''' Any exception inside the Try is reported with the last physical line number and returns
    ''' False. Examples are a missing token, a non-numeric header value, or reaching end of file
    ''' mid-section, where ReadLine returns Nothing. The Analyzer stays partly filled in that case.
    ''' </summary>
    Public Function Read(ByVal FileName As String) As Boolean

        ' A fresh analyzer is built on each call, so nothing from an earlier read survives.
        Analyzer = New StabilityAnalyzer

        Analyzer.InputFileName = FileName
        ' Output defaults to the input file's folder.
        Analyzer.DefaultOutputFolder = IO.Path.GetDirectoryName(FileName)

        Dim s As String
        Dim HadErrors As Boolean = False
        Dim buf As String
        ' Tokens are separated by commas or spaces, so "10,5" and "10 5" both give two values.
        ' Empty entries are dropped so that repeated separators make no blank tokens.
        Dim Limiter() As Char = {",", " "}

        ' The file is opened here, outside the Try, so a file that cannot be opened throws to the
        ' caller instead of making Read return False.
        Dim InputStream As New MyReader(FileName)
        Dim i As Integer
        Dim Profile As Profile
        Dim Done As Boolean
        Dim Args() As String
        Dim StratumIndex As Integer
        Dim Items As Integer
        Dim Stratum As Stratum
        Dim i1 As Integer
        Dim Boring As Integer
        Dim sp As SoilProperties
        Dim temp As String
        Dim Index As Integer
        Dim Index2 As Integer
        Dim junk As String
        Dim thisPoint As SurfacePoint
        Dim WedgeIndex As Integer, WedgeCnt As Integer
        Dim thisSurfaceElevation As SurfacePoint
        Dim LastStratum As Boolean
        Dim Args2() As String
        Dim fs As FailureSurface
        Dim PassiveWedgeCnt As Integer
        Dim TempDouble As Double
        Dim stxt As String
        Dim ex As System.Exception


        Try
            ' The first two non-comment lines are kept whole, including any '#' they contain (see
            ' MyReader).
            Analyzer.TitleLine1 = InputStream.ReadLine.TrimEnd
            Analyzer.TitleLine2 = InputStream.ReadLine.TrimEnd
            buf = InputStream.ReadLine.Trim
            i = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
            ReDim Args(i)
            Args = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
            ' String tokens convert to the property types implicitly under the current culture.
            ' Fewer than six tokens raises an index error that lands in the Catch.
            Analyzer.HorizontalPlotScaleIncrement = Args(0)
            Analyzer.VerticalPlotScaleIncrement = Args(1)
            Analyzer.PlotSize = Args(2)
            Analyzer.HorizontalPlotScaleStart = Args(3)
            Analyzer.HorizontalPlotScaleControl = Args(4)
            Analyzer.PlotDirectionControl = Args(5)

            buf = InputStream.ReadLine.Trim
            i = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
            ReDim Args(i)
            Args = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
            Analyzer.NumberOfStrata = Args(0)
            Analyzer.NumberOfBorings = Args(1)
            ' An uplift control of 2 is the only value that turns on uplift and, further down, the
            ' piezometric and selector sections.
            Analyzer.UpliftControl = CInt(Args(2))
            If Analyzer.UpliftControl = 2 Then Analyzer.ConsiderUplift = True
            Analyzer.NumberOfUpliftSurfaces = Args(3)

            buf = InputStream.ReadLine.Trim
            i = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
            ReDim Args(i)

            Args = buf.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)

            ' Only the first NumberOfBorings tokens are used; extras are ignored.
            For i = 0 To Analyzer.NumberOfBorings - 1
                Analyzer.Borings.Add(CDbl(Args(i)))
            Next
            ' Sorted ascending, so the stratum property triples below are matched to boring
            ' positions in sorted order, not file order.
            Analyzer.Borings.Sort()
            ' Each stratum line holds the friction angle in degrees, then one triple per boring
            ' (unit weight, cohesion at center, cohesion at bottom), then an optional note.
            For StratumIndex = 1 To Analyzer.NumberOfStrata

                buf = InputStream.ReadLine.TrimEnd
                If Run_FS004_and_NewProg And buf.Length > 72 Then
                    HadErrors = True
                    junk = "Input file past col 72 at line: " & InputStream.LineNumber.ToString
                    MessageBox.Show(junk)
                End If
                s = buf.Trim
                i = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                ReDim Args(i)
                Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                Items = Args.Length
                Stratum = New Stratum
                ' Each stratum gets its own copy of the sorted boring list.
                Stratum.BoringLocations = CType(Analyzer.Borings.Clone, ArrayList)
                Stratum.SoilFrictionAngle = Args(0)
                ' Radians are kept alongside degrees; for example, 30 gives about 0.5236.
                Stratum.SoilFrictionAngleR = CDbl(Args(0)) * (Math.PI / 180)
                ' Boring is the token index of the current triple, starting after the friction
                ' angle. With 2 borings the triples sit at tokens 1-3 and 4-6.
                Boring = 1
                For i1 = 1 To Analyzer.NumberOfBorings
                    sp = New SoilProperties
                    sp.UnitWtAtCenter = Args(Boring)
                    ' A non-positive unit weight is only logged to the console and traces; reading
                    ' continues and HadErrors is not set.
                    If sp.UnitWtAtCenter <= 0.0 Then
                        temp = String.Format("Invalid Unit Weight: Strata={0}, Boring={1}", StratumIndex, i1)
                        Console.WriteLine(temp)
                        ts.TraceEvent(TraceEventType.Information, 1, temp)
                        Trace.WriteLine(temp)
                    End If
                    sp.CohesionAtCenter = Args(Boring + 1)
                    sp.CohesionAtBottom = Args(Boring + 2)
                    ' Top cohesion is extrapolated linearly so that center is the midpoint: center
                    ' 500 and bottom 400 give top 600.
                    sp.CohesionAtTop = sp.CohesionAtCenter + sp.CohesionAtCenter - sp.CohesionAtBottom
                    Stratum.SoilProps.Add(sp)
                    Boring = Boring + 3
                Next
                ' With 2 borings Boring ends at 7, so an eighth token becomes the note. Only that
                ' one token is kept, since the note is split on spaces like the numbers.
                If Boring < Items Then
                    Stratum.SoilNote = Args(Boring)
                Else
                    Stratum.SoilNote = ""
                End If
                Analyzer.Strata.Add(Stratum)
            Next
            ' NumberOfStrata + 1 boundary profiles follow, beginning with the top surface.
            Index = 1
            Done = False
            Do While Index <= Analyzer.NumberOfStrata + 1
                Profile = New Profile
                Done = False
                ' A profile is X,Y pairs spread over as many lines as needed and ended by a pair
                ' whose X is 9999 or more. Tokens after that pair on the same line are ignored.
                Do While Not Done
                    buf = InputStream.ReadLine.TrimEnd
                    If Run_FS004_and_NewProg And buf.Length > 72 Then
                        HadErrors = True
                        junk = "Input file past col 72 at line: " & InputStream.LineNumber.ToString
                        MessageBox.Show(junk)
                    End If
                    s = buf.Trim
                    i = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                    ReDim Args(i)
                    Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                    Items = Args.Length
                    ' A line with a single token cannot hold a pair and is skipped.
                    If Items <= 1 Then Continue Do
                    Index2 = 0
                    Do While Index2 < Items And Not Done

                        thisPoint = New SurfacePoint
                        ' An odd token count makes Index2 + 1 run past the array and throws into
                        ' the Catch. A token that fails to parse leaves that coordinate at 0.
                        Double.TryParse(Args(Index2), thisPoint.X)
                        Double.TryParse(Args(Index2 + 1), thisPoint.Y)
                        If thisPoint.X >= 9999.0 Then
                            Done = True
                        Else
                            ' ProfileId is zero-based.
                            thisPoint.ProfileId = Index - 1
                            Profile.Add(thisPoint)
                            Index2 = Index2 + 2
                        End If
                    Loop
                Loop
                ' A horizontal profile is stored as a single elevation taken from its first point.
                Profile.SpecifiedElevationOnly = Profile.IsHorizontal
                If Profile.SpecifiedElevationOnly Then Profile.SpecifiedElevation = Profile(0).Y
                Analyzer.Profiles.Add(Profile)
                Index = Index + 1
            Loop
            ' Stratum n lies between profile n and profile n+1. With 3 strata, profiles 0-3 bound
            ' them as 0/1, 1/2 and 2/3.
            For Index = 0 To Analyzer.NumberOfStrata - 1
                Analyzer.Strata(Index).UpperProfile = Analyzer.Profiles(Index)
                Analyzer.Strata(Index).LowerProfile = Analyzer.Profiles(Index + 1)
            Next
            ' The uplift data consists of NumberOfUpliftSurfaces piezometric profiles in the same
            ' pair-and-terminator format, followed by one integer selector pair per stratum.
            If Analyzer.UpliftControl = 2 Then
                Index = 1
                Done = False

                Do While Index <= Analyzer.NumberOfUpliftSurfaces 'read in the new piezometric points
                    Profile = New Profile
                    Done = False
                    Do While Not Done
                        buf = InputStream.ReadLine.TrimEnd
                        If Run_FS004_and_NewProg And buf.Length > 72 Then
                            HadErrors = True
                            junk = "Input file past col 72 at line: " & InputStream.LineNumber.ToString
                            MessageBox.Show(junk)
                        End If
                        s = buf.Trim
                        i = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                        ReDim Args(i)
                        Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                        Items = Args.Length
                        If Items <= 1 Then Continue Do
                        Index2 = 0
                        Do While Index2 < Items And Not Done

                            thisSurfaceElevation = New SurfacePoint

                            Double.TryParse(Args(Index2), thisSurfaceElevation.X)
                            Double.TryParse(Args(Index2 + 1), thisSurfaceElevation.Y)

                            If thisSurfaceElevation.X >= 9999.0 Then
                                Done = True
                            Else
                                thisSurfaceElevation.ProfileId = Index - 1
                                Profile.Add(thisSurfaceElevation)
                                Index2 = Index2 + 2
                            End If
                        Loop
                    Loop
                    Analyzer.PiezometricProfiles.Add(Profile)
                    Index += 1
                Loop
                ' Selector pairs fill strata in order and may wrap over lines. Reading stops as
                ' soon as every stratum has a pair, ignoring any later tokens on that line.
                Index = 1
                LastStratum = False

                Do While Index <= Analyzer.NumberOfStrata

                    buf = InputStream.ReadLine.TrimEnd
                    If Run_FS004_and_NewProg And buf.Length > 72 Then
                        HadErrors = True
                        junk = "Input file past col 72 at line: " & InputStream.LineNumber.ToString
                        MessageBox.Show(junk)
                    End If
                    s = buf.Trim
                    i = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                    ReDim Args(i)
                    Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                    Items = Args.Length
                    If Items <= 1 Then Continue Do

                    Index2 = 0
                    Do While Index2 < Items And Index <= Analyzer.NumberOfStrata
                        ReDim Args2(2)
                        Int32.TryParse(Args(Index2), Args2(0))
                        Int32.TryParse(Args(Index2 + 1), Args2(1))
                        ' Values are parsed straight into the stratum's SelectorPair elements; a
                        ' bad token leaves 0.
                        Int32.TryParse(Args(Index2), Analyzer.Strata(Index - 1).SelectorPair(0))
                        Int32.TryParse(Args(Index2 + 1), Analyzer.Strata(Index - 1).SelectorPair(1))
                        Index2 = Index2 + 2
                        Index = Index + 1
                    Loop
                Loop
            End If

            ' The rest of the file is failure-surface records, read until ReadLine returns
            ' Nothing. Only a line with exactly six tokens starts a record; any other line at this
            ' point is skipped.
            Do
                s = InputStream.ReadLine

                If s Is Nothing Then
                Else
                    s = s.Trim
                    Items = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                    If Items = 6 Then
                        ReDim Args(Items)
                        Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                        Items = Args.Length
                        If Items > 0 Then
                            fs = New FailureSurface(Analyzer)
                            fs.StratumToCheck = Args(0)
                            fs.ActiveWedgeStartDistance = Args(1)
                            ' The lock threshold is 90000. A start distance at or beyond it in
                            ' magnitude marks the active wedge as locked, and the offset is
                            ' removed toward zero, so 90150 becomes 150 and -90150 becomes -150.
                            ' The writer adds 90000 back.
                            Dim ActiveWedgeLock As Integer = 10 ^ 5 - 10 ^ 4
                            If Math.Abs(fs.ActiveWedgeStartDistance) >= ActiveWedgeLock Then
                                If fs.ActiveWedgeStartDistance < 0 Then ActiveWedgeLock = ActiveWedgeLock * -1
                                fs.ActiveWedgeStartDistance = fs.ActiveWedgeStartDistance - ActiveWedgeLock
                                fs.ActiveWedgeLocked = True
                            End If
                            fs.AssumedFailureSurfaceElevation = Args(2)
                            fs.AssumedCriticalPassiveWedgeDistance = Args(3)
                            ' The critical passive wedge distance is the first entry in
                            ' PassiveWedgeLocations, and the writer relies on this.
                            fs.PassiveWedgeLocations.Add(Args(3))
                            fs.AssumedFailureSurfaceElevation2 = Args(4)
                            ' Different start and end elevations mark the surface as sloped.
                            If fs.AssumedFailureSurfaceElevation = fs.AssumedFailureSurfaceElevation2 Then
                                fs.Sloped = False
                            Else
                                fs.Sloped = True
                            End If
                            ' The sixth token counts the extra passive wedge locations on the
                            ' lines that follow.
                            PassiveWedgeCnt = Args(5)
                            WedgeCnt = 0

                            ' Whole lines are consumed and every token on them is added, so one
                            ' line can take the list past PassiveWedgeCnt. Reaching end of file
                            ' here calls TrimEnd on Nothing and lands in the Catch.
                            Do While WedgeCnt < PassiveWedgeCnt
                                buf = InputStream.ReadLine.TrimEnd
                                If Run_FS004_and_NewProg And buf.Length > 72 Then
                                    HadErrors = True
                                    junk = "Input file past col 72 at line: " & InputStream.LineNumber.ToString
                                    MessageBox.Show(junk)
                                End If
                                s = buf.Trim
                                If s IsNot Nothing Then
                                    s = s.Trim
                                    i = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries).Count
                                    ReDim Args(i)
                                    Args = s.Split(Limiter, StringSplitOptions.RemoveEmptyEntries)
                                    Items = Args.Length
                                    WedgeCnt = WedgeCnt + Items

                                    For WedgeIndex = 0 To Items - 1
                                        Double.TryParse(Args(WedgeIndex), TempDouble)
                                        fs.PassiveWedgeLocations.Add(TempDouble)
                                    Next
                                End If

                            Loop
                            Analyzer.FailureSurfaces.Add(fs)
                        End If
                    End If
                End If
            Loop Until s Is Nothing
            ' Over-length lines don't stop parsing; all of them are reported first, and the result
            ' is then False.
            If HadErrors Then

                stxt = "Fix FS004 errors and rerun."

                MessageBox.Show(stxt)
                InputStream.Close()
                Return False
            End If
        Catch ex
            Dim msg As String
            ' LineNumber counts every physical line read, blanks and comments included, so it
            ' matches the file line of the last line fetched.
            msg = "Input file error on line: " & InputStream.LineNumber.ToString
            MessageBox.Show(msg)
            InputStream.Close()
            Return False
        End Try

        InputStream.Close()
        Return True

    End Function
    ''' <summary>
    ''' A StreamReader whose ReadLine hides blank lines and comments from Read while counting lines.
    ''' </summary>
    Private Class MyReader
        Inherits StreamReader
        Public LineNumber As Integer = 0
        ''' <summary>
        ''' Counts only the lines handed back; the first two are the titles.
        ''' </summary>
        Public NonCommentLineNumber As Integer = 0
        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub
        Public Overrides Function ReadLine() As String
            Dim t As String
            Dim commentIndex As Integer

            Do
                t = MyBase.ReadLine()
                If IsNothing(t) Then
                    Return Nothing
                Else
                    LineNumber = LineNumber + 1
                    If t.Trim.Length = 0 Then
                        Continue Do
                    End If
                    ' A line whose first non-blank character is '#' is skipped entirely.
                    If Not Left(t.Trim, 1) = "#" Then  'A comment
                        NonCommentLineNumber = NonCommentLineNumber + 1
                        ' Title lines are returned untouched so that a '#' in a title survives.
                        If NonCommentLineNumber < 3 Then Return t
                        ' Everything from the first '#' onward is dropped: "1 2 # note" returns "1
                        ' 2 ".
                        commentIndex = t.IndexOf("#")
                        If commentIndex = -1 Then
                            Return t
                        Else
                            Return t.Remove(commentIndex)
                        End If
                    End If
                End If
            Loop
        End Function
    End Class

    ''' <summary>
    ''' Set by Read; holds the parsed model, which is partly filled if a read fails.
    ''' </summary>
    Public Analyzer As StabilityAnalyzer
End Class
