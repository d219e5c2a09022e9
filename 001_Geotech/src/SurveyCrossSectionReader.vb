
''' <summary>
''' Loads one cross-section profile for a revetment location and range from the MASTER table, where
''' each row is a station distance with survey, LIDAR and BASE elevation columns. Read keeps one
''' elevation per row, taking the named survey column first and LIDAR as a fallback. Read_2 splices
''' three series: lidar points before the first survey point, base points bridging the gap, then
''' every survey point. Both return points in ascending distance.
''' </summary>
Public Class SurveyCrossSectionReader
    Dim ConnString As String

    Sub New(ByVal ConnectionString As String)
        ConnString = ConnectionString
    End Sub

    Public Function Read(ByVal River_Code As Integer, ByVal Baseline_Year As String, ByVal Revet_Code As String, ByVal Range As String, ByVal SurveyYear As String) As Profile

        Dim distances As New List(Of Double)
        Dim elevations As New List(Of Double)

        Using conn As New OleDb.OleDbConnection(ConnString)

            Dim Lidar As Double = -999
            Dim Found As Boolean = False

            Dim Count As Integer = 0

            Dim Sql As String = "Select * from MASTER Where REVETMENT_LOCATION=@locationCode And RANGE=@range Order By DISTANCE;"

            Dim cmd As New OleDb.OleDbCommand(Sql, conn)

            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd.Parameters.AddWithValue("@range", Range)

            conn.Open()

            Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader

            While reader.Read

                Lidar = -999

                ' Only an exact -999 in the survey column triggers the fallback, and the fallback
                ' is used only when LIDAR is above -900; for example, survey -999 with LIDAR 12.5
                ' gives a point at 12.5.
                Lidar = CDbl(reader(SurveyYear))

                If Lidar = -999 Then

                    If reader("LIDAR") > -900 Then
                        Lidar = CDbl(reader("LIDAR"))
                    End If

                End If

                ' Rows still at -999 are skipped, so distances and elevations stay paired index
                ' for index.
                If Lidar > -999 Then
                    Found = True
                    Count = Count + 1

                    distances.Add(CDbl(reader("DISTANCE")))
                    elevations.Add(Lidar)

                End If

            End While

            reader.Close()

            conn.Close()


        End Using 'conn

        Dim p As New Profile

        ' With no usable rows, an empty Profile is returned and the Item(0) lookup below is never
        ' reached.
        If distances.Count = 0 Then
            Read = p
        Else

            Dim FitFound As Boolean = False

            For i As Integer = 0 To distances.Count - 1
                Dim sp As New SurfacePoint
                sp.X = distances.Item(i)
                sp.Y = elevations.Item(i)
                sp.ProfileId = 0
                p.Add(sp)
            Next

            ' When the profile reports itself as horizontal, it is treated as a single specified
            ' elevation taken from its first point.
            p.SpecifiedElevationOnly = p.IsHorizontal

            If p.SpecifiedElevationOnly Then
                p.SpecifiedElevation = p.Item(0).Y
            End If

            Read = p

        End If

    End Function

    Public Function Read_2(ByVal River_Code As Integer, ByVal Baseline_Year As String, ByVal Revet_Code As String, ByVal Range As String, ByVal SurveyYear As String) As Profile

        Dim LidarProfile, BaseProfile, HydroProfile As New Profile
        Dim HXint, HYint As Double

        Dim BaseX_Int, BaseY_Int, LidarX As Double
        Dim Lidar As Integer = -999
        Dim Found As Boolean = False

        Dim Count As Integer = 0

        Using conn As New OleDb.OleDbConnection(ConnString)

            Dim Sql As String = "Select * from MASTER Where REVETMENT_LOCATION=@locationCode And RANGE=@range Order By DISTANCE;"

            Dim cmd As New OleDb.OleDbCommand(Sql, conn)

            cmd.Parameters.AddWithValue("@locationCode", Revet_Code)
            cmd.Parameters.AddWithValue("@range", Range)

            conn.Open()

            Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader

            ' Each row can feed any of the three series on its own terms; a value counts as
            ' present when it is above -900.
            While reader.Read

                If reader("LIDAR") > -900 Then
                    Dim sp As New SurfacePoint
                    sp.X = CDbl(reader("DISTANCE"))
                    sp.Y = CDbl(reader("LIDAR"))
                    sp.ProfileId = 0
                    sp.Note = "LID"
                    LidarProfile.Add(sp)
                End If

                If reader("BASE") > -900 Then
                    Dim sp As New SurfacePoint
                    sp.X = CDbl(reader("DISTANCE"))
                    sp.Y = CDbl(reader("BASE"))
                    sp.ProfileId = 0
                    sp.Note = "BAS"
                    BaseProfile.Add(sp)
                End If

                If reader(SurveyYear) > -900 Then
                    Dim sp As New SurfacePoint
                    sp.X = CDbl(reader("DISTANCE"))
                    sp.Y = CDbl(reader(SurveyYear))
                    sp.ProfileId = 0
                    sp.Note = "HYD"
                    HydroProfile.Add(sp)
                End If

            End While

            reader.Close()

            conn.Close()

        End Using 'conn

        Dim p As New Profile

        Dim FitFound As Boolean = False

        LidarX = -999
        BaseX_Int = -999

        ' The first survey point sets the split: BaseX_Int is its distance and LidarX is its
        ' elevation. Without survey points both stay -999, so lidar and base points are kept only
        ' at distances below -999.
        If HydroProfile.Count > 0 Then
            BaseX_Int = HydroProfile.Item(0).X
            LidarX = HydroProfile.Item(0).Y
        End If

        ' Lidar points are copied up to the first survey distance, and HXint and HYint end as the
        ' last point copied.
        For Each sp As Geotech.SurfacePoint In LidarProfile
            If sp.X >= BaseX_Int Then
                Exit For
            End If
            p.Add(sp.Clone())

            HYint = sp.Y
            HXint = sp.X

        Next

        Dim YInt As Double = -999
        Dim XInt As Double = -999

        For Each sp As Geotech.SurfacePoint In BaseProfile
            XInt = sp.X
            YInt = sp.Y

            ' Sorted by distance, the first lidar point is kept only if some lidar point lies
            ' before the first hydro distance.
            If LidarProfile.Count > 0 AndAlso LidarProfile(0).X < BaseX_Int Then

                ' This is the elevation at XInt on the straight line from (HXint, HYint) to
                ' (BaseX_Int, LidarX). For example, with a lidar end of (10, 5) and a survey start
                ' of (20, 1), a base point at 15 gives 1 - (5 × -4)/10 = 3.
                BaseY_Int = LidarX - ((BaseX_Int - XInt) * (LidarX - HYint)) / (BaseX_Int - HXint)

                ' Base points strictly inside the gap and above that line are kept, and any higher
                ' than the lidar end are lowered to HYint. In the example, an elevation of 4 stays
                ' 4, 6 becomes 5, and 2 is dropped.
                If XInt > HXint And XInt < BaseX_Int And BaseY_Int < YInt Then
                    If YInt > HYint Then
                        sp.Y = HYint
                        sp.Note = "FLT"
                    End If
                    p.Add(sp.Clone())
                End If
            Else
                ' With no lidar points before the first hydro distance, base points fill the whole
                ' span before it.
                If XInt < BaseX_Int Then
                    p.Add(sp.Clone())
                End If
            End If
        Next

        ' The earlier points all lie before the first survey distance, so appending every survey
        ' point keeps distance order.
        For Each sp As Geotech.SurfacePoint In HydroProfile
            p.Add(sp.Clone())
        Next

        p.SpecifiedElevationOnly = p.IsHorizontal

        If p.SpecifiedElevationOnly Then
            p.SpecifiedElevation = p.Item(0).Y
        End If

        Read_2 = p

    End Function

End Class
