' Parses a fixed-column text analysis report into counts and a list of per-stratum failure surface
' results. Read first takes three header counts from fixed lines, then scans the rest of the file
' for STRATUM blocks. Each block is consumed as a fixed sequence of sections: a wedge-point table,
' an assumed passive location line, an active trial table, a critical active line and a passive
' trial table. Each section is read by character position, so the column offsets must match the
' report layout exactly. Any parse failure shows a message box with the last line number read and
' makes Read return False.
Imports System.Windows.Forms

Public Class AnalysisReportReader
    Public NumProfiles As Integer = 0
    Public NumVerticals As Integer = 0
    Public NumPiezometricProfiles As Integer = 0
    ''' <summary>
    ''' Incremented when a STRATUM block starts, so it can exceed Failure_Surfaces.Count if a block
    ''' fails partway. Read never resets it, so a second call adds to the first.
    ''' </summary>
    Public numFS As Integer = 0

    ''' <summary>
    ''' Holds FailureSurfaceResults objects, one per STRATUM block that parsed completely. Repeated
    ''' calls to Read append to this list.
    ''' </summary>
    Public Failure_Surfaces As New ArrayList

    Public Function Read(ByVal FileName As String) As Boolean
        Dim line As String
        ' This is opened outside the Try, so a missing or locked file raises an exception to the
        ' caller instead of showing the message box.
        Dim sr As New IO.StreamReader(FileName)
        ' Counts every ReadLine call, so the error message reports the 1-based number of the last
        ' line read; failing on the ninth read reports "Line: 9".
        Dim numLines As Integer = 0
        Dim numItems As Integer

        Dim delimStr As Char() = {","c, " "c}
        Dim delimiter As Char() = delimStr
        Dim strResults(1) As String

        Try
            'Section 1- Description
            For ii = 0 To 6
                numLines = numLines + 1
                line = sr.ReadLine()
            Next
            'Section 2- Alignments
            numLines = numLines + 1 : line = sr.ReadLine()
            ' Columns 20 to 22 are converted implicitly, so text such as " 12" becomes 12.
            NumProfiles = line.Substring(20, 3)
            'Section 3 Verticals
            numLines = numLines + 1 : line = sr.ReadLine()
            NumVerticals = line.Substring(20, 3)
            'Section 4- Piezometric Profiles
            numLines = numLines + 1 : line = sr.ReadLine()
            If line.Substring(10, 6) = "UPLIFT" Then
                NumPiezometricProfiles = line.Substring(21, 2)
            End If

            Do
                numLines = numLines + 1 : line = sr.ReadLine()
                If line Is Nothing Then Exit Do

                ' Counts the comma- or space-separated tokens; zero means the line is empty or
                ' holds only separators, and such lines are skipped.
                numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                If numItems = 0 Then
                ElseIf line.Substring(6, 7) = "STRATUM" Then
                    numFS = numFS + 1
                    Dim Failure_Surface As New FailureSurfaceResults
                    Failure_Surface.Stratum = line.Substring(13, 3)
                    Failure_Surface.Active_Wedge_Loc = line.Substring(33, 8)
                    Failure_Surface.El_1 = line.Substring(45, 7)
                    Failure_Surface.Passive_Wedge_Loc = line.Substring(68, 8)
                    Failure_Surface.El_2 = line.Substring(79, 6)
                    For jj = 0 To 5
                        numLines = numLines + 1
                        line = sr.ReadLine()
                    Next
                    ' Reads wedge-point rows until a blank line. Rows beginning with STRATUM,
                    ' FAILURE or SHEAR are header text and are ignored. Reaching end of file here
                    ' makes Split fail on Nothing, which also ends in the Catch.
                    Do
                        numLines = numLines + 1 : line = sr.ReadLine()
                        numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                        If numItems = 0 Then Exit Do
                        If line.Substring(0, 7) = "STRATUM" Then
                        ElseIf line.Substring(0, 7) = "FAILURE" Then
                        ElseIf line.Substring(0, 5) = "SHEAR" Then
                        Else
                            ' Seven fixed-width fields at columns 0, 8, 16, 25, 34, 43 and 52.
                            ' They are appended in parallel, so index i in each list belongs to
                            ' the same row.
                            Failure_Surface.Dist.Add(CDbl(line.Substring(0, 8)))
                            Failure_Surface.Elev.Add(CDbl(line.Substring(8, 8)))
                            Failure_Surface.Wt.Add(CDbl(line.Substring(16, 9)))
                            Failure_Surface.Uplift.Add(CDbl(line.Substring(25, 9)))
                            Failure_Surface.Str_1.Add(CDbl(line.Substring(34, 9)))
                            Failure_Surface.Str_2.Add(CDbl(line.Substring(43, 9)))
                            Failure_Surface.Str_Used.Add(CDbl(line.Substring(52, 9)))
                        End If
                    Loop
                    ' Skips every line until the assumed critical passive summary appears, then
                    ' parses it and stops.
                    Do
                        numLines = numLines + 1 : line = sr.ReadLine()
                        numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                        If numItems = 0 Then
                        ElseIf line.Substring(3, 26) = "ASSUMED CRIT. PASSIVE LOC." Then
                            Failure_Surface.Assumed_Crit_Passive_Loc = line.Substring(29, 7)
                            Failure_Surface.Assumed_Crit_Passive_El = line.Substring(41, 6)
                            Failure_Surface.Assumed_Crit_Passive_DP = line.Substring(51, 9)
                            Failure_Surface.Assumed_Crit_Passive_RP = line.Substring(64, 9)
                            Exit Do
                        End If
                    Loop
                    ' The seven lines after the summary are skipped unread, before the active
                    ' trial rows.
                    For jj = 0 To 6
                        numLines = numLines + 1
                        line = sr.ReadLine()
                    Next
                    ' Active trial rows run until a blank line and use columns 2, 8, 17, 27, 37,
                    ' 47 and 57.
                    Do
                        numLines = numLines + 1 : line = sr.ReadLine()
                        numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                        If numItems = 0 Then Exit Do
                        Failure_Surface.Active_Dist.Add(CDbl(line.Substring(2, 6)))
                        Failure_Surface.Active_El.Add(CDbl(line.Substring(8, 9)))
                        Failure_Surface.Active_DA.Add(CDbl(line.Substring(17, 10)))
                        Failure_Surface.Active_RA.Add(CDbl(line.Substring(27, 10)))
                        Failure_Surface.Active_DB.Add(CDbl(line.Substring(37, 10)))
                        Failure_Surface.Active_RB.Add(CDbl(line.Substring(47, 10)))
                        Failure_Surface.Active_FS.Add(CDbl(line.Substring(57, 10)))
                    Loop
                    ' Skips lines until the critical active summary line, then parses it.
                    Do
                        numLines = numLines + 1 : line = sr.ReadLine()
                        numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                        If numItems = 0 Then
                        ElseIf line.Substring(5, 16) = "CRIT. ACTIVE LOC" Then
                            Failure_Surface.Crit_Active_Loc = line.Substring(21, 9)
                            Failure_Surface.Crit_Active_El = line.Substring(34, 6)
                            Failure_Surface.Crit_Active_DA = line.Substring(44, 9)
                            Failure_Surface.Crit_Active_RA = line.Substring(57, 9)
                            Exit Do
                        End If
                    Loop
                    For jj = 0 To 3
                        numLines = numLines + 1
                        line = sr.ReadLine()
                    Next
                    ' Only this last table checks for end of file, so a report may end straight
                    ' after a block's final passive row. The outer Loop While then stops.
                    Do
                        numLines = numLines + 1 : line = sr.ReadLine()
                        If line Is Nothing Then Exit Do
                        numItems = line.Split(delimiter, StringSplitOptions.RemoveEmptyEntries).Count
                        If numItems = 0 Then Exit Do
                        Failure_Surface.Test_Passive_Dist.Add(CDbl(line.Substring(2, 6)))
                        Failure_Surface.Test_Passive_El.Add(CDbl(line.Substring(8, 9)))
                        Failure_Surface.Test_Passive_DP.Add(CDbl(line.Substring(17, 10)))
                        Failure_Surface.Test_Passive_RP.Add(CDbl(line.Substring(27, 10)))
                        Failure_Surface.Test_Passive_DB.Add(CDbl(line.Substring(37, 10)))
                        Failure_Surface.Test_Passive_RB.Add(CDbl(line.Substring(47, 10)))
                        Failure_Surface.Test_Passive_FS.Add(CDbl(line.Substring(57, 10)))
                    Loop
                    ' The surface is added only after all five sections have parsed.
                    Failure_Surfaces.Add(Failure_Surface)
                End If
            Loop While line IsNot Nothing
        Catch ex As Exception
            ' The reader is closed before reporting so the file handle is released on failure as
            ' well.
            sr.Close()
            Dim strError = "ERROR: Report: " & FileName & " Line: " & numLines.ToString()
            MessageBox.Show(strError)
            Return False
        End Try

        sr.Close()
        Return True
    End Function

    ''' <summary>
    ''' Holds one STRATUM block. Each group of ArrayLists is a table stored column by column and
    ''' filled with Double values in row order.
    ''' </summary>
    Public Class FailureSurfaceResults
        Public Stratum As Integer
        Public Active_Wedge_Loc As Double
        Public El_1 As Double
        Public Passive_Wedge_Loc As Double
        Public El_2 As Double

        ''' <summary>
        ''' Wedge-point table: distance, elevation, weight, uplift and the strengths read from the
        ''' block's first table.
        ''' </summary>
        Public Dist As New ArrayList
        Public Elev As New ArrayList
        Public Wt As New ArrayList
        Public Uplift As New ArrayList
        Public Str_1 As New ArrayList
        Public Str_2 As New ArrayList
        Public Str_Used As New ArrayList

        Public Assumed_Crit_Passive_Loc As Double
        Public Assumed_Crit_Passive_El As Double
        Public Assumed_Crit_Passive_DP As Double
        Public Assumed_Crit_Passive_RP As Double

        ''' <summary>
        ''' Active trial table read after the assumed passive summary line.
        ''' </summary>
        Public Active_Dist As New ArrayList
        Public Active_El As New ArrayList
        Public Active_DA As New ArrayList
        Public Active_RA As New ArrayList
        Public Active_DB As New ArrayList
        Public Active_RB As New ArrayList
        Public Active_FS As New ArrayList

        Public Crit_Active_Loc As Double
        Public Crit_Active_El As Double
        Public Crit_Active_DA As Double
        Public Crit_Active_RA As Double

        ''' <summary>
        ''' Passive trial table, the last section of the block.
        ''' </summary>
        Public Test_Passive_Dist As New ArrayList
        Public Test_Passive_El As New ArrayList
        Public Test_Passive_DP As New ArrayList
        Public Test_Passive_RP As New ArrayList
        Public Test_Passive_DB As New ArrayList
        Public Test_Passive_RB As New ArrayList
        Public Test_Passive_FS As New ArrayList

    End Class
End Class
