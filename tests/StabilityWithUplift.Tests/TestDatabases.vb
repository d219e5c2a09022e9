Imports System.Data.OleDb

''' <summary>
''' The program's databases as SQLite files made from the shipped schema, holding a small river
''' of revetments with their ranges, surveys and SS files; the program's settings point at them.
''' </summary>
Friend Class TestDatabases
    ''' <summary>
    ''' Each instance gets a new folder named by a fresh GUID under the temp path, so no two
    ''' instances share files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "SS"))
        Directory.CreateDirectory(Path.Combine(Folder, "out"))
        For Each name In {"BANK1.SS", "BANK2.SS"}
            File.Copy(DataFile("ss/" & name), Path.Combine(Folder, "SS", name))
        Next
        ' The schema scripts are read from a "Database" folder beside the program's assembly.
        Dim schema = Path.Combine(Path.GetDirectoryName(GetType(StabilityWithUplift.CrossSectionDisplay).Assembly.Location), "Database")
        ' Each entry is "key:script". For example, "Miss:RiverData" creates Miss.db, runs
        ' RiverData.sql on it and sets ConnStringMiss.
        For Each db In {"CI:CI", "Miss:RiverData", "Geotech:Geotech", "SafetyFactors:SafetyFactors"}
            Dim names = db.Split(":"c)
            ' Writing an empty array creates the database file, or truncates an existing one,
            ' before its schema script runs on it.
            File.WriteAllBytes(FileOf(names(0)), {})
            Execute(names(0), File.ReadAllText(Path.Combine(schema, names(1) & ".sql")))
            SetAppSetting("ConnString" & names(0), ConnectionString(names(0)))
        Next
        SetAppSetting("SubSurfaceFileDirectory", Path.Combine(Folder, "SS"))
        SetAppSetting("RangeScanOutputFolder", Path.Combine(Folder, "out"))

        For Each location In {"B01,BOHEMIA,1", "C02,CARROLLTON,1"}
            Dim v = location.Split(","c)
            Execute("CI", "INSERT INTO LOCATIONS VALUES (?,?,?)", v(0), v(1), CInt(v(2)))
            Execute("Geotech", "INSERT INTO LOCATIONS VALUES (?,?,?)", v(0), v(1), CInt(v(2)))
            Execute("Geotech", "INSERT INTO LIMITS VALUES (?,?,?)", v(1), v(0), "MRRLIMIT")
        Next
        Execute("Geotech", "INSERT INTO LIMITS VALUES (?,?,?)", "OTHER BANK", "OTH", "OTHLIMIT")
        For Each endPoint In {"B01,1-000,10,100+00", "B01,1-500,11,150+00", "B01,2-000,12,200+00", "C02,5-000,20,500+00"}
            Dim v = endPoint.Split(","c)
            ' Every end point has river code 1 and year 2004. The split fields are location,
            ' range, sequence id and station.
            Execute("CI", "INSERT INTO END_POINTS (RIVER_CODE, YEAR, REVET_LOCATION, RANGE, SEQ_ID, STATION) VALUES (?, ?, ?, ?, ?, ?)", 1, 2004, v(0), v(1), CInt(v(2)), v(3))
        Next
        ' Fields are limit, number, name, location, from range, to range, from sequence, to
        ' sequence and SS file. For example, the first entry covers B01 from 1-000 to 1-500, with
        ' sequences 10 to 11, using BANK1.SS.
        For Each index In {"MRRLIMIT,1,BOHEMIA,B01,1-000,1-500,10,11,BANK1.SS", "MRRLIMIT,1,BOHEMIA,B01,2-000,2-000,12,12,BANK2.SS",
                           "OTHLIMIT,0,OTHER BANK,OTH,U-300,U-200,0,0,BANK1.SS", "OTHLIMIT,0,OTHER BANK,OTH,U-150,U-90,0,0,BANK2.SS"}
            Dim v = index.Split(","c)
            ' "BANK" is added as the fifth column, between location and from range.
            Execute("Geotech", "INSERT INTO RANGE_INDEX VALUES (?,?,?,?,?,?,?,?,?,?)", v(0), CInt(v(1)), v(2), v(3), "BANK", v(4), v(5), CInt(v(6)), CInt(v(7)), v(8))
        Next
        ' the 2010 survey of each range of B01: a bank falling from 30 + 2 i to -20 + 2 i
        For Each range In {"1-000", "1-500", "2-000"}
            ' i is the range's position, 0 to 2.
            Dim i = Array.IndexOf({"1-000", "1-500", "2-000"}, range)
            For Each point In {"0,30", "100,30", "200,-20", "300,-20"}
                Dim v = point.Split(","c)
                ' The column name "2010" is quoted because it is a bare number. The stored
                ' elevation is the point's value plus 2i, so range 1-500 (i = 1) at distance 200
                ' stores -18.
                Execute("Miss", "INSERT INTO MASTER (REVETMENT_LOCATION, RANGE, DISTANCE, ""2010"") VALUES (?, ?, ?, ?)", "B01", range, CDbl(v(0)), CDbl(v(1)) + 2 * i)
            Next
        Next
    End Sub

    Public Function FileOf(ByVal Database As String) As String
        Return Path.Combine(Folder, Database & ".db")
    End Function

    Public Function ConnectionString(ByVal Database As String) As String
        Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & FileOf(Database)
    End Function

    ''' <summary>
    ''' OleDb fills "?" placeholders by position and ignores parameter names, so Values must follow
    ''' the order of the placeholders in Sql.
    ''' </summary>
    Public Sub Execute(ByVal Database As String, ByVal Sql As String, ByVal ParamArray Values As Object())
        Using connection As New OleDbConnection(ConnectionString(Database))
            connection.Open()
            Dim command As New OleDbCommand(Sql, connection)
            For Each value In Values
                command.Parameters.AddWithValue("?", value)
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as its values.</summary>
    Public Function Rows(ByVal Database As String, ByVal Sql As String, ByVal ParamArray Columns As String()) As List(Of Object())
        ' Values are picked by column name in the order of Columns. A query with no rows gives an
        ' empty list.
        Dim result As New List(Of Object())
        Using connection As New OleDbConnection(ConnectionString(Database))
            connection.Open()
            Dim reader = New OleDbCommand(Sql, connection).ExecuteReader()
            While reader.Read()
                result.Add(Columns.Select(Function(c) reader(c)).ToArray())
            End While
            reader.Close()
        End Using
        Return result
    End Function

End Class
