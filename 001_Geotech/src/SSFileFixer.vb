Option Strict Off
Option Explicit On
Imports System.Math

Public Class SSFileFixer
    ''' <summary>
    ''' Receives the parsed titles, borings and strata; Fix appends to its lists and does not clear
    ''' them.
    ''' </summary>
    Public Analyzer As StabilityAnalyzer
    Public Run_FS004_and_NewProg As Boolean = False
    ''' <summary>
    ''' Output goes here under the input's file name, and the writer is opened in overwrite mode.
    ''' </summary>
    Public OutputFileDirectory As String
    Public NumberOfStrataToAdd As Double = 0
    Public XHL, VHL, TEL, BEL, ESCALA, SCLFAC As Double
    Public IWPN As Integer
    Public JSIDE As Integer
    Public N1111, N2222 As Integer
    Public IBRR, DEEL, BRR1 As Integer

    Public Sub New(ByRef analyzer As StabilityAnalyzer)
        Me.Analyzer = analyzer
    End Sub


    ''' <summary>
    ''' Returns True after both files are closed. On any exception it logs the current input line
    ''' number to the console, closes both files and returns False, leaving a partly written output
    ''' file.
    ''' </summary>
    Public Function Fix(ByVal FullFileName As String) As Boolean
        Dim RowCtr As Integer
        Dim CurInputLine As Integer
        Dim NumOds As Integer
        Dim ProblemSizeOk As Boolean = True
        Dim infile As System.IO.StreamReader
        Dim Tokens() As String
        Dim line As String
        Dim NumberOfTokens As Integer
        Dim StartAngle As Double
        Dim iRow As Integer
        Dim foundLastInputError As Boolean
        Dim SurfPoint As SurfacePoint
        Const OffSet As Integer = 200

        Dim Stratum As Stratum
        Dim SoilString As String
        Dim Infoline As String
        Dim ModifiedLine As String
        Dim outfile As System.IO.StreamWriter

        RowCtr = 0
        infile = New System.IO.StreamReader(FullFileName)

        ' Fields may be separated by commas, spaces or both; empty entries are dropped, so a run
        ' of separators counts as one.
        Dim Delim() As Char = {",", " "}
        foundLastInputError = False

        Dim OutputFileName As String = System.IO.Path.Combine(OutputFileDirectory, System.IO.Path.GetFileName(FullFileName))

        outfile = New System.IO.StreamWriter(OutputFileName, False)
        Try

            ' Line 1
            CurInputLine = 1
            Infoline = infile.ReadLine
            outfile.WriteLine(Infoline)
            Infoline = Infoline.Trim
            NumberOfTokens = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

            ReDim Tokens(NumberOfTokens)
            Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)

            Analyzer.PlotDirectionControl = JSIDE ' make sure it matches original

            ' Line 2
            CurInputLine = 2
            Infoline = infile.ReadLine
            outfile.WriteLine(Infoline)

            Infoline = Infoline.Trim

            ' Line 3
            CurInputLine = 3
            Infoline = infile.ReadLine
            outfile.WriteLine(Infoline)
            Infoline = Infoline.Trim

            ' Line 4
            CurInputLine = 4
            Analyzer.TitleLine1 = infile.ReadLine
            outfile.WriteLine(Analyzer.TitleLine1)

            ' Line 5
            CurInputLine = 5
            Analyzer.TitleLine2 = infile.ReadLine
            outfile.WriteLine(Analyzer.TitleLine2)


            ' Line 6
            CurInputLine = 6
            Infoline = infile.ReadLine

            RowCtr = 0
            If NumberOfStrataToAdd = 0 Then
                outfile.WriteLine(Infoline)
            Else       ' Insert Modified Line 6

                ' NStrt, IBOR(1), IBOR(2), DSF, INOS, CTX, CTY
                Infoline = Infoline.Trim

                NumberOfTokens = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

                ' Tokens is resized to hold indexes 0 to 8, so a 7-field line can get a zero
                ' eighth field and the output always has 8 fields.
                NumOds = 8
                ReDim Tokens(NumOds)
                Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)
                ReDim Preserve Tokens(NumOds)
                If NumberOfTokens = 7 Then Tokens(7) = "0"

                ' Example: 12 strata plus 5 gives 17, which the cap below turns into 15.
                ' NumberOfStrataToAdd is a Double, so the sum is converted when stored in the
                ' Integer RowCtr.
                RowCtr = CInt(Tokens(0)) + NumberOfStrataToAdd

                If ProblemSizeOk And RowCtr >= 16 Then
                    RowCtr = 15
                End If

                Tokens(0) = String.Format("{0}", RowCtr)
                ModifiedLine = String.Format("{0} {1} {2} {3} {4} {5} {6} {7}", Tokens(0), Tokens(1), Tokens(2), Tokens(3), Tokens(4), Tokens(5), Tokens(6), Tokens(7))
                outfile.WriteLine(ModifiedLine)
            End If

            ' Parsing below uses the line as read, not the modified one, so
            ' Analyzer.NumberOfStrata and the soil loop count follow the original file.
            Infoline = Infoline.Trim
            NumberOfTokens = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

            ReDim Tokens(NumberOfTokens)
            Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)

            Analyzer.NumberOfStrata = CInt(Tokens(0))
            ' Borings are stored with the 200 offset removed and sorted ascending, so Borings(0)
            ' is the smaller X.
            Analyzer.Borings.Add(Tokens(1) - OffSet)
            Analyzer.Borings.Add(Tokens(2) - OffSet)
            Analyzer.Borings.Sort()
            Analyzer.NumberOfBorings = 2

            ' The fifth field replaces the JSIDE value set above.
            Analyzer.PlotDirectionControl = CInt(Tokens(4))

            StartAngle = 0
            ' Holds the output row numbers at which a constant-cohesion stratum line was inserted;
            ' the profile loop matches its own counter against them.
            Dim LastLineWriterIndex As ArrayList = New ArrayList
            RowCtr = 0

            ' Get soil parameter lines
            For iRow = 1 To Analyzer.NumberOfStrata
                CurInputLine = CurInputLine + 1      ' error trap
                line = infile.ReadLine          ' Get a line
                RowCtr = RowCtr + 1
                ' The line has already been read, so skipping keeps the input in step while
                ' nothing is written and no stratum is added past row 15.
                If ProblemSizeOk And (RowCtr > 15) Then GoTo NextStratum


                ' Keeps the untrimmed original text for copying to the output after any inserted
                ' line.
                SoilString = line.Clone     ' use this if this is the only strata line
                Infoline = line.Trim
                NumberOfTokens = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count
                ReDim Tokens(NumberOfTokens)
                Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)

                NumOds = Tokens.Length

                Stratum = New Stratum
                Stratum.BoringLocations = Analyzer.Borings.Clone       ' CConvert all arrays to object arrays
                Stratum.SoilFrictionAngle = CDbl(Tokens(0))
                Stratum.SoilFrictionAngleR = Tokens(0) * (PI / 180.0)

                Dim SoilProps As SoilProperties
                Dim SoilProps1 As SoilProperties
                SoilProps = New SoilProperties
                SoilProps.UnitWtAtCenter = CDbl(Tokens(1))
                SoilProps.CohesionAtCenter = CDbl(Tokens(3))
                SoilProps.CohesionAtBottom = Tokens(5)
                ' Cohesion is taken to vary linearly with the centre as midpoint: a centre of 500
                ' and a bottom of 700 give a top of 300.
                SoilProps.CohesionAtTop = SoilProps.CohesionAtCenter + SoilProps.CohesionAtCenter - SoilProps.CohesionAtBottom
                Stratum.SoilProps.Add(SoilProps)

                SoilProps1 = New SoilProperties
                SoilProps1.UnitWtAtCenter = CDbl(Tokens(2))
                SoilProps1.CohesionAtCenter = CDbl(Tokens(4))
                SoilProps1.CohesionAtBottom = Tokens(6)
                SoilProps1.CohesionAtTop = SoilProps1.CohesionAtCenter + SoilProps1.CohesionAtCenter - SoilProps1.CohesionAtBottom
                Stratum.SoilProps.Add(SoilProps1)

                If 7 < Tokens.Length Then Stratum.SoilNote = Tokens(7) Else Stratum.SoilNote = ""
                Analyzer.Strata.Add(Stratum)

                ' StartAngle is the previous stratum's friction angle and starts at 0, so the
                ' first stratum never gets an inserted line.
                If StartAngle > 0 And (SoilProps.CohesionAtBottom <> SoilProps.CohesionAtCenter Or SoilProps1.CohesionAtBottom <> SoilProps1.CohesionAtCenter) Then
                    LastLineWriterIndex.Add(RowCtr)
                    ' The inserted line puts each column's top cohesion in both the centre and
                    ' bottom slots, so the new stratum has uniform cohesion. When read back, its
                    ' top also works out to that value (2 × top − top).
                    Infoline = String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2} {3} {4} {5} {6} {7}", Stratum.SoilFrictionAngle, SoilProps.UnitWtAtCenter, SoilProps1.UnitWtAtCenter, SoilProps.CohesionAtTop, SoilProps1.CohesionAtTop, SoilProps.CohesionAtTop, SoilProps1.CohesionAtTop, Stratum.SoilNote)
                    outfile.WriteLine(Infoline)
                    ' The original line now sits one row lower. Example: if stratum 3 qualifies,
                    ' row 3 is the inserted line and the original moves to row 4.
                    RowCtr = RowCtr + 1
                    ' If the insertion reached the cap, the original line is dropped and
                    ' StartAngle keeps its old value.
                    If ProblemSizeOk And (RowCtr > 15) Then GoTo NextStratum
                End If
                outfile.WriteLine(SoilString)
                StartAngle = Stratum.SoilFrictionAngle

NextStratum:
            Next

            ' SOIL PROFILE BOUNDARY COORDINATES FOR EACH STRATUM
            Dim Profile As Profile
            Dim jProfile As Integer
            Dim PointXCtr As Integer
            Dim ProfileCompleted As Boolean

            ProfileCompleted = False

            RowCtr = 0
            ' There is one more profile than there are original strata; RowCtr counts output
            ' profiles, not input ones.
            For jProfile = 1 To Analyzer.NumberOfStrata + 1   ' For each profile point check if there is a soil property entry
                RowCtr = RowCtr + 1
                ' At most 16 profiles are handled, one more than the 15-row strata cap.
                If ProblemSizeOk And (RowCtr >= 17) Then Exit For

                Profile = New Profile
                ProfileCompleted = False
                Dim ProfileLines As New List(Of String)
                ' Every line of the profile, blank separators included, is copied verbatim and
                ' kept in ProfileLines for a possible second copy.
                While Not ProfileCompleted       ' keep reading lines until BOR is created
                    CurInputLine = CurInputLine + 1

                    line = infile.ReadLine
                    outfile.WriteLine(line)
                    ProfileLines.Add(line)


                    line = line.Trim
                    NumberOfTokens = (line.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

                    ReDim Tokens(NumberOfTokens)
                    Tokens = line.Split(Delim, StringSplitOptions.RemoveEmptyEntries)
                    NumOds = Tokens.Length

                    If NumOds > 1 Then
                        ' Read all points in line
                        PointXCtr = 0
                        While PointXCtr < NumOds And Not (ProfileCompleted)
                            SurfPoint = New SurfacePoint
                            ' TryParse leaves 0 for a token that is not a number. An odd token
                            ' count makes Tokens(PointXCtr + 1) run past the array, which ends in
                            ' the Catch.
                            Double.TryParse(Tokens(PointXCtr), SurfPoint.X)
                            Double.TryParse(Tokens(PointXCtr + 1), SurfPoint.Y)

                            ' Points are only scanned here for the end marker, and none are added
                            ' to Profile. A Y of exactly 90 also ends the profile and sets Merge.
                            If SurfPoint.X >= 9999 Then
                                ProfileCompleted = True
                            ElseIf SurfPoint.Y = 90 Then
                                Profile.Merge = True
                                ProfileCompleted = True
                            Else
                                PointXCtr += 2
                            End If
                        End While
                    End If
                End While
                ' Writes the whole profile a second time so the profile count grows with the
                ' inserted strata.
                If LastLineWriterIndex.Contains(RowCtr) Then
                    ' Example: an insertion recorded at row 3 means the third profile is written
                    ' twice and RowCtr moves to 4. The next profile is then counted as 5, which
                    ' lines up with the original stratum that moved to row 5.
                    ProfileLines.ForEach(AddressOf outfile.WriteLine)
                    RowCtr = RowCtr + 1
                    If ProblemSizeOk And (RowCtr >= 17) Then Exit For
                End If
            Next jProfile
        Catch ex As Exception
            ' CurInputLine counts input lines, so the message names the line being parsed when the
            ' failure happened.
            Dim strException As String = "Input file error on line: " & CurInputLine.ToString
            Console.WriteLine(strException)
            infile.Close()
            outfile.Close()
            Return False
        End Try

        infile.Close()
        outfile.Close()

        Return True
    End Function

End Class
