' Lets the user pick a river, revetment, range and survey year, then loads that range's surveyed
' profile and its subsurface file into the shared StabilityAnalyzer. Choosing a river fills the
' revetment name and code lists from the Locations table. Any revetment change refills the range
' list and the range-to-SEQ_ID map from END_POINTS. On OK, the profile is read from the chosen
' river's own database, and the range's SEQ_ID is matched against RANGE_INDEX bands to find a
' subsurface file. That file is read into the analyzer, whose first profile is then replaced by
' the surveyed one.
Imports System.Data.OleDb
Imports Geotech

Public Class CISelectRange

    Private ReadOnly connStringCI As String = System.Configuration.ConfigurationManager.AppSettings("ConnStringCI")
    Private ReadOnly connStringMiss As String = System.Configuration.ConfigurationManager.AppSettings("ConnStringMiss")
    Private ReadOnly connStringAtch As String = System.Configuration.ConfigurationManager.AppSettings("ConnStringAtch")
    Private ReadOnly connStringOldRiver As String = System.Configuration.ConfigurationManager.AppSettings("ConnStringOldRiver")
    ''' <summary>
    ''' Not read from configuration; set only when a river is chosen, so OK relies on a prior river
    ''' selection.
    ''' </summary>
    Private connStringRiverData As String

    Private ReadOnly connStringGeotech As String = System.Configuration.ConfigurationManager.AppSettings("ConnStringGeotech")
    Private Const Miss As String = "Mississippi"
    Private Const Atch As String = "Atchafalaya"
    Private Const OldRiver As String = "Old River"

    ''' <summary>
    ''' Its keys fill cboRiver, and the selected text is used as the lookup key, so keys must equal
    ''' the river name constants.
    ''' </summary>
    Private River_Codes As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Used both as the END_POINTS YEAR filter and as the baseline year passed to the range reader.
    ''' </summary>
    Private Baseline_Years As New Dictionary(Of String, String)
    ''' <summary>
    ''' Rebuilt on every revetment change; Dictionary.Add throws if a query returns the same RANGE
    ''' twice.
    ''' </summary>
    Private Range_SeqIds As New Dictionary(Of String, String)

    Private River_Code As Integer
    Private Baseline_Year As String
    Private Revet_Code As String
    Private Revet_Name As String
    Private Range As String
    Public Survey_Year As String

    Private revetNameChanged, revetCodeChanged As Boolean

    Public Analyzer As Geotech.StabilityAnalyzer

    Public Sub New(ByRef Analyzer As StabilityAnalyzer)

        InitializeComponent()

        River_Codes.Add(Miss, 1)
        River_Codes.Add(Atch, 300)
        River_Codes.Add(OldRiver, 314)

        Baseline_Years.Add(Miss, "2004")
        Baseline_Years.Add(Atch, "1998")
        Baseline_Years.Add(OldRiver, "2004")

        Me.Analyzer = Analyzer

        ' Lists years newest first, from next year down to 1980; in 2024 that is 2025 through
        ' 1980.
        For i = Date.Now.Year + 1 To 1980 Step -1
            cboSurveyYear.Items.Add(i.ToString)
        Next

    End Sub

    Private Sub CISelectRange_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        For Each riverCode In River_Codes
            cboRiver.Items.Add(riverCode.Key)
        Next

        revetNameChanged = False
        revetCodeChanged = False

    End Sub

    Private Sub cboRiver_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRiver.SelectedIndexChanged

        ' Dependent lists are cleared first so revetments from the previously chosen river cannot
        ' remain selectable.
        cboRevetName.Text = ""
        cboRevetName.Items.Clear()
        cboRevetCode.Text = ""
        cboRevetCode.Items.Clear()

        ' If the text matches no constant, the previous river's connection string stays in place.
        If cboRiver.Text = Miss Then
            connStringRiverData = connStringMiss
        ElseIf cboRiver.Text = Atch Then
            connStringRiverData = connStringAtch
        ElseIf cboRiver.Text = OldRiver Then
            connStringRiverData = connStringOldRiver
        End If

        Using conn As New OleDbConnection(connStringCI)

            Dim sql As String = "Select LOCATION_CODE, LOCATION_NAME from Locations " & _
                                "Where RIVER=@riverCode Order By LOCATION_CODE"
            Dim command As New OleDbCommand(sql, conn)

            'Parameters
            command.Parameters.AddWithValue("@riverCode", River_Codes.Item(cboRiver.Text))

            'Open connection and execute query
            Dim reader As OleDbDataReader
            conn.Open()
            reader = command.ExecuteReader

            While reader.Read
                ' Names and codes are added in the same order so that equal indices refer to the
                ' same location, which the two revetment handlers rely on.
                cboRevetName.Items.Add(reader("LOCATION_NAME"))
                cboRevetCode.Items.Add(reader("LOCATION_CODE"))
            End While
            reader.Close()
        End Using

        ' Refreshes ranges; the code box was just cleared, so the query runs with an empty
        ' location code.
        cboRevetChanged(sender, e)
    End Sub

    Private Sub cboRevetName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRevetName.SelectedIndexChanged
        ' Setting the code box's index raises its handler, which calls cboRevetChanged too, so the
        ' range query runs twice per user change.
        cboRevetCode.SelectedIndex = cboRevetName.SelectedIndex
        cboRevetChanged(sender, e)
    End Sub

    Private Sub cboRevetCode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRevetCode.SelectedIndexChanged
        cboRevetName.SelectedIndex = cboRevetCode.SelectedIndex
        cboRevetChanged(sender, e)
    End Sub

    Private Sub cboRevetChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        cboRange.Text = ""
        cboRange.Items.Clear()
        Range_SeqIds.Clear()

        Using conn As New OleDbConnection(connStringCI)

            Dim sql As String = "Select RANGE, SEQ_ID from END_POINTS " & _
                                "Where STATUS='A' And " & _
                                "RIVER_CODE=@riverCode And YEAR=@year And REVET_LOCATION=@locationCode " & _
                                "Order By SEQ_ID"
            ' OleDb binds parameters by position, so the AddWithValue calls must stay in the same
            ' order as the placeholders in the SQL.
            Dim command As New OleDbCommand(sql, conn)

            'Parameters
            command.Parameters.AddWithValue("@riverCode", CStr(River_Codes.Item(cboRiver.Text)))
            ' River code is passed as a string here but as an integer in the other queries.
            command.Parameters.AddWithValue("@year", Baseline_Years.Item(cboRiver.Text))
            command.Parameters.AddWithValue("@locationCode", cboRevetCode.Text)

            'Open connection and execute query
            Dim reader As OleDbDataReader
            conn.Open()
            reader = command.ExecuteReader

            While reader.Read
                cboRange.Items.Add(reader("RANGE"))
                ' Keyed by range text so the OK handler can look up the SEQ_ID from cboRange.Text.
                Range_SeqIds.Add(reader("RANGE"), reader("SEQ_ID"))
            End While
            reader.Close()
        End Using

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Survey year is not checked; an empty year text is passed through to the reader.
        If (cboRiver.Text.Length = 0 Or cboRevetCode.Text.Length = 0 Or cboRevetName.Text.Length = 0 Or cboRange.Text.Length = 0) Then
            MessageBox.Show("Please Fully Specify Range")
            Exit Sub
        End If

        River_Code = River_Codes.Item(cboRiver.Text)
        Baseline_Year = Baseline_Years.Item(cboRiver.Text)
        Revet_Code = cboRevetCode.Text
        Revet_Name = cboRevetName.Text
        Range = cboRange.Text
        Survey_Year = cboSurveyYear.Text

        'Read RangeScan profile data for selected range
        Dim RangeScanReader As New Geotech.CIRangeReader(connStringRiverData)
        Dim profile As Geotech.Profile = RangeScanReader.Read_2(River_Code, Baseline_Year, Revet_Code, Range, Survey_Year)
        ' On an empty profile the analyzer's strata count is zeroed and the dialog stays open.
        If profile.Count = 0 Then
            MessageBox.Show("No Data Found.")
            Analyzer.NumberOfStrata = 0
            Exit Sub
        End If

        'Get SSFile name
        Dim rangeSeqId As String = Range_SeqIds.Item(Range)
        ' The Range_SeqIds lookup above throws unless the range text is one returned by the last
        ' END_POINTS query.
        Dim ssFileName As String = ""
        Using conn As New OleDbConnection(connStringGeotech)

            Dim sql As String = "Select * from RANGE_INDEX " & _
                                "Where RIVER_CODE=@riverCode And REVETMENT_NAME=@revetName And REVETMENT_CODE=@locationCode " & _
                                "Order By UPPER_RANGE_SEQ_ID"
            Dim command As New OleDbCommand(sql, conn)

            'Parameters
            command.Parameters.AddWithValue("@riverCode", River_Code)
            command.Parameters.AddWithValue("@revetName", Revet_Name)
            command.Parameters.AddWithValue("@locationCode", Revet_Code)

            'Open connection and execute query
            Dim foundit As Boolean = False
            Dim reader As OleDbDataReader
            conn.Open()
            reader = command.ExecuteReader

            While reader.Read
                Dim upperRangeSeqId As Long = reader("UPPER_RANGE_SEQ_ID")
                Dim lowerRangeSeqId As Long = reader("LOWER_RANGE_SEQ_ID")
                ' The string SEQ_ID is converted to a number for comparison, and both bounds are
                ' inclusive. With upper 100, lower 120 and SEQ_ID "110", the row matches. Later
                ' matching rows overwrite earlier ones, so the last band in UPPER_RANGE_SEQ_ID
                ' order wins.
                If rangeSeqId >= upperRangeSeqId And rangeSeqId <= lowerRangeSeqId Then
                    ssFileName = reader("FILE_NAME")
                End If
            End While
            reader.Close()
        End Using

        ' Empty here means no RANGE_INDEX band contained the range's SEQ_ID.
        If ssFileName = "" Then
            MessageBox.Show("SS File Not Found.")
            Exit Sub
        End If

        'Add Profile to Analyzer
        Dim SSFileReader As New Geotech.SSFileReader(Analyzer)
        ' The file name from RANGE_INDEX is resolved against the SubSurfaceFileDirectory setting.
        SSFileReader.Read(IO.Path.Combine(System.Configuration.ConfigurationManager.AppSettings("SubSurfaceFileDirectory"), ssFileName))
        ' The surveyed profile replaces the one at index 0; RemoveAt needs Profiles to hold at
        ' least one entry after the file is read.
        Analyzer.Profiles.RemoveAt(0)
        Analyzer.Profiles.Insert(0, profile)
        Dim keepAllProfiles As Boolean = False
        Analyzer.CreateProfilesFromElevations(keepAllProfiles)
        Analyzer.FixProfiles()

        ' Reached only on success, so every failure path above leaves the dialog open for another
        ' choice.
        Me.Close()

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
End Class
