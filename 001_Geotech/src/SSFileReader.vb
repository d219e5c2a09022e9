' Parses the layout produced by SPMFileWriter into this class's public fields and a
' StabilityAnalyzer. The file holds a ten-value header, a date, three flags, two title lines, a
' strata and borings line, one soil line per stratum, and then one more profile than the stratum
' count. Each profile is read as X,Y pairs across as many lines as needed, until an X of at least
' 9999 or a Y of 90 ends it. ExWhere tracks the input line being read, so any parse or read
' failure is reported with its line number and Read returns False.
Option Strict Off
Option Explicit On
Imports System.math
Imports System.Windows.Forms

Public Class SSFileReader
    ''' <summary>
    ''' Filled by Read; its Borings, Strata and Profiles lists are appended to, not cleared.
    ''' </summary>
    Public Analyzer As StabilityAnalyzer
    Public XHL, VHL, TEL, BEL, ESCALA, SCLFAC As Double
    Public IWPN As Integer
    Public JSIDE As Integer
    Public N1111, N2222 As Integer
    Public SSFILE_DATE As String
    Public TITLE_LINE_1 As String
    Public TITLE_LINE_2 As String
    Public ISTRATA As Integer
    ''' <summary>
    ''' Holds indexes 0 to 2, but only 0 and 1 are filled, with the offset still in the values.
    ''' </summary>
    Public BOR(2) As Double
    Public DSF As Double
    Public INOS As Integer
    Public CTX, CTY As Double
    Public IBRR, DEEL, BRR1 As Integer

    Public Sub New(ByRef analyzer As StabilityAnalyzer)
        Me.Analyzer = analyzer
    End Sub

    ''' <summary>
    ''' Returns True after the whole file is parsed and closed. A file that ends early makes
    ''' ReadLine return Nothing, so the following Trim throws and the Catch reports the line.
    ''' </summary>
    Public Function Read(ByVal FileName As String) As Boolean

        Dim inp As New System.IO.StreamReader(FileName)
        Dim Infoline As String
        Dim Tokens() As String
        Dim ICNT, NumOds, iProfile As Integer
        Dim profile As Profile
        Dim PointXCtr As Integer
        Dim SoilProperty As SoilProperties
        Dim Stratum As Stratum
        Dim iStratum As Integer
        Dim SurfPoint As SurfacePoint
        Dim ex As Exception
        Dim ExWhere As Integer
        Dim Message As String


        ' Commas and spaces both separate fields, and empty entries are dropped, so "1.0, 2.0" and
        ' "1.0 2.0" split alike.
        Dim Delim() As Char = {",", " "}
        Try
            ExWhere = 1


            ' Get first line
            Infoline = inp.ReadLine
            Infoline = Infoline.Trim

            ICNT = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

            ReDim Tokens(ICNT)
            Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)

            XHL = CDbl(Tokens(0))
            VHL = CDbl(Tokens(1))
            TEL = CDbl(Tokens(2))
            BEL = CDbl(Tokens(3))
            ESCALA = CDbl(Tokens(4))
            SCLFAC = CDbl(Tokens(5))
            IWPN = CInt(Tokens(6))
            JSIDE = CInt(Tokens(7))
            N1111 = CInt(Tokens(8))
            N2222 = CInt(Tokens(9))

            Analyzer.PlotDirectionControl = JSIDE

            ' Read date title card
            ExWhere = 2
            Infoline = inp.ReadLine
            Infoline = Infoline.Trim
            SSFILE_DATE = Infoline

            ' Read ibrr, DEEL, BRR
            ExWhere = 3
            Infoline = inp.ReadLine
            Infoline = Infoline.Trim
            Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)
            IBRR = CInt(Tokens(0))
            DEEL = CInt(Tokens(1))
            BRR1 = CInt(Tokens(2))


            ' Read title line 1
            ExWhere = 4
            ' Title lines are kept exactly as read, untrimmed and with any quotes.
            Analyzer.TitleLine1 = inp.ReadLine

            ' Read title line 2
            ExWhere = 5
            Analyzer.TitleLine2 = inp.ReadLine


            ' Read strata count / info
            ExWhere = 6
            Infoline = inp.ReadLine
            Infoline = Infoline.Trim
            ICNT = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

            ReDim Tokens(ICNT)
            Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)

            ISTRATA = CInt(Tokens(0))
            BOR(0) = CDbl(Tokens(1))
            BOR(1) = CDbl(Tokens(2))
            DSF = CDbl(Tokens(3))
            INOS = CInt(Tokens(4))
            CTX = CDbl(Tokens(5))
            CTY = CDbl(Tokens(6))

            Analyzer.NumberOfStrata = ISTRATA
            ' The 200 offset added by the writer is removed, and the pair is sorted so that
            ' Borings(0) is the smaller X.
            Analyzer.Borings.Add(BOR(0) - 200)
            Analyzer.Borings.Add(BOR(1) - 200)
            Analyzer.Borings.Sort()
            Analyzer.NumberOfBorings = 2

            ' Get soil parameter lines
            For iStratum = 1 To Analyzer.NumberOfStrata
                ExWhere = ExWhere + 1
                Infoline = inp.ReadLine
                Infoline = Infoline.Trim
                ICNT = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

                ReDim Tokens(ICNT)
                Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)
                NumOds = Tokens.Length

                Stratum = New Stratum
                Stratum.BoringLocations = Analyzer.Borings.Clone       ' CConvert all arrays to object arrays
                Stratum.SoilFrictionAngle = CDbl(Tokens(0))
                ' Tokens(0) is a String that Option Strict Off converts before the
                ' degree-to-radian multiply; for example, 30 gives about 0.5236.
                Stratum.SoilFrictionAngleR = Tokens(0) * (PI / 180.0)

                SoilProperty = New SoilProperties
                SoilProperty.UnitWtAtCenter = CDbl(Tokens(1))
                SoilProperty.CohesionAtCenter = CDbl(Tokens(3))
                SoilProperty.CohesionAtBottom = Tokens(5)
                ' Top cohesion is extrapolated linearly through the centre: a centre of 400 and a
                ' bottom of 600 give a top of 200.
                SoilProperty.CohesionAtTop = (SoilProperty.CohesionAtCenter * 2) - SoilProperty.CohesionAtBottom
                Stratum.SoilProps.Add(SoilProperty)

                ' The second entry takes tokens 2, 4 and 6, so SoilProps(0) and SoilProps(1) are
                ' the two columns the writer interleaves.
                SoilProperty = New SoilProperties
                SoilProperty.UnitWtAtCenter = CDbl(Tokens(2))
                SoilProperty.CohesionAtCenter = CDbl(Tokens(4))
                SoilProperty.CohesionAtBottom = Tokens(6)
                SoilProperty.CohesionAtTop = (SoilProperty.CohesionAtCenter * 2) - SoilProperty.CohesionAtBottom
                Stratum.SoilProps.Add(SoilProperty)

                ' The note is optional, and only its first token is kept, because it is split on
                ' spaces like the numbers.
                If 7 < Tokens.Length Then Stratum.SoilNote = Tokens(7) Else Stratum.SoilNote = ""
                Analyzer.Strata.Add(Stratum)
            Next

            ' SOIL PROFILE BOUNDARY COORDINATES FOR EACH STRATUM
            Dim ProfileCompleted As Boolean = False

            ' N strata have N + 1 boundaries, so one more profile is read than there are stratum
            ' lines.
            For iProfile = 1 To Analyzer.NumberOfStrata + 1   ' For each profile point check if there is a soil property entry
                profile = New Profile
                ProfileCompleted = False
                While Not ProfileCompleted       ' keep reading lines until BOR is created
                    ExWhere = ExWhere + 1
                    Infoline = inp.ReadLine
                    Infoline = Infoline.Trim
                    ICNT = (Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)).Count

                    ReDim Tokens(ICNT)
                    Tokens = Infoline.Split(Delim, StringSplitOptions.RemoveEmptyEntries)
                    NumOds = Tokens.Length
                    ' Lines with fewer than two tokens, such as the writer's blank separators, are
                    ' skipped.
                    If NumOds > 1 Then
                        ' Read all points in line
                        PointXCtr = 0
                        ' Once the end marker is found, any later pairs on the same line are
                        ' ignored.
                        While PointXCtr < NumOds And Not (ProfileCompleted)
                            SurfPoint = New SurfacePoint
                            Double.TryParse(Tokens(PointXCtr), SurfPoint.X)
                            ' TryParse leaves 0 for a token that is not a number, and an odd token
                            ' count makes this index run past the array, which ends in the Catch.
                            Double.TryParse(Tokens(PointXCtr + 1), SurfPoint.Y)

                            If SurfPoint.X >= 9999 Then
                                ProfileCompleted = True
                            ElseIf SurfPoint.Y = 90 Then
                                profile.Merge = True
                                ProfileCompleted = True
                            Else   ' add to profile
                                ' ProfileId is zero-based and follows the order in which profiles
                                ' are read.
                                SurfPoint.ProfileId = iProfile - 1
                                profile.Add(SurfPoint)
                                PointXCtr += 2
                            End If
                        End While
                    End If
                End While
                ' Some files have profile lines that go on to the next line.
                profile.SpecifiedElevationOnly = profile.IsHorizontal
                ' A horizontal profile is reduced to one elevation, taken from its first point.
                If profile.SpecifiedElevationOnly Then profile.SpecifiedElevation = profile(0).Y
                Analyzer.Profiles.Add(profile)
            Next iProfile

        Catch ex
            ' ExWhere is the 1-based number of the input line being read, blank lines included.
            Message = "Input file error on line: " & ExWhere.ToString
            ' Read waits here until the user closes the message box.
            MessageBox.Show(Message)
            Console.WriteLine(Message)
            inp.Close()
            Return False
        End Try

        inp.Close()
        Return True
    End Function

End Class
