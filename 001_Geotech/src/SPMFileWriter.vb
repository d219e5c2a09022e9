' Writes a StabilityAnalyzer's model to a fixed-layout text file in this order: a header line
' built from this class's public fields, a date line, a flag line, two quoted title lines, a
' strata and borings line, one soil-property line per stratum, and then one boundary profile for
' each index from 0 up to the strata count. The soil and profile layouts are the ones SSFileReader
' and SSFileFixer parse back. Write reads the public header fields as they stand, so they must be
' set before the call. It keeps a running output line number in Line so a failure can be logged
' with the line being built.
Option Strict Off
Option Explicit On

Imports System.Math

Public Class SPMFileWriter

    Const MAX_PASSIVE_WEDGES_PER_FAILURE_SURFACE As Integer = 25
    Const MAX_PROFILE_POINTS_PER_LINE As Integer = 4
    Const MAX_UPLIFT_SELECTORS_PER_LINE As Integer = 6
    Const MAX_PASSIVE_WEDGES_LOCATIONS_PER_LINE As Integer = 10
    Public XHL, VHL, TEL, BEL, ESCALA, SCLFAC As Double
    Public IWPN As Integer
    Public JSIDE As Integer
    Public N1111, N2222 As Integer
    Public IBRR, DEEL, BRR1 As Integer

    ''' <summary>
    ''' Receives the failure message from the Catch block in Write.
    ''' </summary>
    Private ReadOnly ts As New TraceSource("StabilityWithUplift")

    ''' <summary>
    ''' Returns True once every section is written and the file closed, and False after any
    ''' exception. The file is opened in overwrite mode before the Try, so an existing file of that
    ''' name is replaced even if writing then fails.
    ''' </summary>
    Function Write(ByRef Analyzer As StabilityAnalyzer, ByVal FileName As String) As Boolean


        Dim i As Integer
        Dim fs As String
        Dim Line As Integer
        Dim NumberOfPtsPerLine As Integer
        Dim StartStratum As Integer
        Dim EndStratum As Integer

        Dim Profile As Profile
        Dim spf As New System.IO.StreamWriter(FileName, False)
        Dim Stratum As Stratum
        Dim SoilProps1 As SoilProperties
        Dim SoilProps2 As SoilProperties
        Dim n, ii, jj, k, m As Integer
        ' X values of the header, borings and profile points are shifted by 200 on output; the readers
        ' subtract 200 from borings to undo the same offset.
        Dim XOFF As Double = 200
        ' Numbers are written with a decimal point whatever the machine's culture, as the readers
        ' split pairs on commas.
        Dim Invariant As IFormatProvider = Globalization.CultureInfo.InvariantCulture
        Try

            Line = 1
            ' Example: XHL 50 becomes "   250.0" in an 8-wide, one-decimal field, and each of the
            ' four integer flags takes 3 columns.
            spf.WriteLine(String.Format(Invariant, "{0,8:F1}{1,8:F1}{2,8:F1}{3,8:F1}{4,8:F1}{5,8:F1}{6,3}{7,3}{8,3}{9,3}", _
                          XHL + XOFF, VHL, TEL, BEL, ESCALA, SCLFAC, IWPN, JSIDE, N1111, N2222))


            Line = 2
            ' Only the date part of the current time is written, in the current culture's format;
            ' the reader keeps this line as plain text.
            spf.WriteLine(String.Format("{0}", Date.Now.Date))

            Line = 3
            spf.WriteLine(String.Format("{0,1}{1,2}{2,2}", IBRR, DEEL, BRR1))

            Line = 4
            ' The titles are wrapped in single quotes on output, while the readers store the whole
            ' line as read, quotes included.
            spf.WriteLine("'" & Analyzer.TitleLine1 & "'")

            Line = 5
            spf.WriteLine("'" & Analyzer.TitleLine2 & "'")

            Line = 6
            ' The fields are the strata count, the two borings plus the offset, 1.3, the strata
            ' count again and three zeros. The reader takes the first seven as ISTRATA, BOR, DSF,
            ' INOS, CTX and CTY and does not read the eighth.
            spf.WriteLine(String.Format(Invariant, "{0} {1} {2} {3} {4} {5} {6} {7}", Analyzer.NumberOfStrata, Analyzer.Borings(0) + XOFF, Analyzer.Borings(1) + XOFF, 1.3, Analyzer.NumberOfStrata, 0, 0, 0))

            'Soil Properties By Stratum
            Line = 7
            ' Each stratum must carry at least two SoilProps entries. The order is friction angle,
            ' the two unit weights, the two centre cohesions, the two bottom cohesions and then
            ' the note, which is the token order both readers expect at indexes 0 to 7.
            For i = 0 To Analyzer.NumberOfStrata - 1
                Stratum = Analyzer.Strata(i)
                fs = Stratum.SoilFrictionAngle.ToString(Invariant) & " "
                SoilProps1 = Stratum.SoilProps(0)
                SoilProps2 = Stratum.SoilProps(1)
                fs += String.Format(Invariant, "{0} {1} {2} {3} {4} {5} ", SoilProps1.UnitWtAtCenter,
                                     SoilProps2.UnitWtAtCenter, SoilProps1.CohesionAtCenter,
                                     SoilProps2.CohesionAtCenter, SoilProps1.CohesionAtBottom,
                                     SoilProps2.CohesionAtBottom)

                fs += Stratum.SoilNote
                ' Trim drops the trailing space when SoilNote is empty.
                spf.WriteLine(fs.Trim)
                Line = Line + 1
            Next

            ' Profiles By stratum
            Dim NumberOfPointsInFirstSoilLine As Integer

            Dim nPt As Integer



            ' This value and the index ranges below split the profiles into three groups. The
            ' groups differ in index range, in the point count passed to Calc.ReducePoints (69, 14
            ' and 3), and in the pair format.
            NumberOfPointsInFirstSoilLine = 69
            ' Pairs per output line; the end marker counts as one pair.
            NumberOfPtsPerLine = 4

            StartStratum = 0
            EndStratum = 3
            ' Profiles run from index 0 to NumberOfStrata inclusive, so clamping EndStratum to the
            ' strata count stops each group at the last profile. For 3 strata this group writes
            ' profiles 0 to 3, and the later groups write none because their start index exceeds
            ' their end.
            If EndStratum > Analyzer.NumberOfStrata Then EndStratum = Analyzer.NumberOfStrata


            For n = StartStratum To EndStratum
                Profile = Calc.ReducePoints(Analyzer.Profiles(n), NumberOfPointsInFirstSoilLine)
                nPt = 0
                fs = ""
                ' A blank separator line goes before each profile; the readers skip lines with
                ' fewer than two tokens.
                spf.WriteLine(fs)
                Line = Line + 1
                ' Runs one step past the last point to append the 9999.9 end marker, which the
                ' readers detect by X >= 9999. Example: 5 points give one line of 4 pairs and a
                ' second line holding point 5 and the marker.
                For ii = 0 To Profile.Count
                    If ii <> Profile.Count _
                    Then fs = fs + String.Format(Invariant, "{0:F2} {1:F2} ", Profile(ii).X + XOFF, Profile(ii).Y) _
                    Else fs = fs + "9999.9 0"
                    nPt = nPt + 1
                    If nPt >= NumberOfPtsPerLine Then
                        spf.WriteLine(fs.Trim)
                        Line = Line + 1
                        nPt = 0
                        fs = ""
                    End If
                Next
                ' Flushes a part-filled last line. When the marker filled a line exactly, fs is
                ' already empty and nothing more is written.
                If Not (fs.Trim() = "") Then
                    spf.WriteLine(fs.Trim) : Line = Line + 1
                End If

            Next 'NumberOfStrata


            ' Do first passive wedge stratum



            NumberOfPointsInFirstSoilLine = 14
            StartStratum = 4
            EndStratum = 12
            If EndStratum > Analyzer.NumberOfStrata Then EndStratum = Analyzer.NumberOfStrata


            ' Same layout as the first group, except that X and Y are joined by a comma with no
            ' fixed decimals; the readers split on both commas and spaces.
            For jj = StartStratum To EndStratum
                Profile = Calc.ReducePoints(Analyzer.Profiles(jj), NumberOfPointsInFirstSoilLine)
                m = 0
                fs = ""
                spf.WriteLine(fs)
                Line = Line + 1
                For k = 0 To Profile.Count
                    If k <> Profile.Count _
                    Then fs = fs + String.Format(Invariant, "{0},{1} ", Profile(k).X + XOFF, Profile(k).Y) _
                    Else fs = fs + "9999.9,0"
                    m = m + 1
                    If m >= NumberOfPtsPerLine Then
                        spf.WriteLine(fs.Trim)
                        Line = Line + 1
                        m = 0
                        fs = ""
                    End If
                Next
                If Not (fs.Trim() = "") Then
                    spf.WriteLine(fs.Trim) : Line = Line + 1
                End If

            Next 'NumberOfStrata

            ' Do second passive wedge stratum




            NumberOfPointsInFirstSoilLine = 3
            StartStratum = 13
            EndStratum = 15
            If EndStratum > Analyzer.NumberOfStrata Then EndStratum = Analyzer.NumberOfStrata


            ' Last group, at most profiles 13 to 15, reduced with a count of 3.
            For i = StartStratum To EndStratum
                Profile = Calc.ReducePoints(Analyzer.Profiles(i), NumberOfPointsInFirstSoilLine)
                m = 0
                fs = ""

                spf.WriteLine(fs)
                Line = Line + 1
                For k = 0 To Profile.Count
                    If k <> Profile.Count _
                    Then fs = fs + String.Format(Invariant, "{0},{1} ", Profile(k).X + XOFF, Profile(k).Y) _
                    Else fs = fs + "9999.9,0"
                    m = m + 1
                    If m >= NumberOfPtsPerLine Then
                        spf.WriteLine(fs.Trim)
                        Line = Line + 1
                        m = 0
                        fs = ""
                    End If
                Next

                If Not (fs.Trim() = "") Then
                    spf.WriteLine(fs.Trim) : Line = Line + 1
                End If

            Next 'NumberOfStrata


            ' Write end of file
            spf.Close()
            ' Closing flushes the buffered writer, and True is set only after that succeeds.
            Write = True
        Catch ex As Exception
            ' Line holds the number of the output line being built when the exception was raised,
            ' blank separator lines included.
            Dim Message As String = "SPMFileWriter: Error creating line: " & Line.ToString
            ts.TraceEvent(TraceEventType.Information, 1, Message)
            System.Diagnostics.Trace.WriteLine(Message)
            ' The file keeps whatever was written before the failure.
            spf.Close()
            Write = False
        End Try

    End Function


End Class
