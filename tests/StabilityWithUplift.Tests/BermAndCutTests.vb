Imports Geotech
Imports StabilityWithUplift

''' <summary>Range Scan > Add Berm > To UPL and Add Cut > To UPL on an SPM file.</summary>
Public Class BermAndCutTests

    ''' <summary>Fills the dialog that the menu item opens, presses OK, then Exit if it stayed open.</summary>
    Private Shared Function Run(ByVal Item As Func(Of CrossSectionDisplay, ToolStripItem), ByVal Fields As Dictionary(Of String, String), Optional ByVal Check As String = Nothing) As List(Of String)
        ' Item picks which menu item of the window to click, so one helper drives both the berm
        ' and the cut dialogs. Each test compares the returned list whole, so an extra or a
        ' missing message fails it.
        Using form = NewWindow("1")
            Using answers As New DialogAnswers(Sub(f)
                                                   For Each field In Fields
                                                       ' Controls(name) looks only among the dialog's
                                                       ' direct children and gives Nothing for an unknown
                                                       ' name. A misspelled key, or a box moved into a
                                                       ' panel, fails here with a NullReferenceException.
                                                       f.Controls(field.Key).Text = field.Value
                                                   Next
                                                   ' Check names the radio button that sets the berm
                                                   ' type; the cut dialog is run without one.
                                                   If Check IsNot Nothing Then CType(f.Controls(Check), RadioButton).Checked = True
                                                   CType(f.Controls("btnOK"), Button).PerformClick()
                                                   If Not f.IsDisposed Then CType(f.Controls("btnExit"), Button).PerformClick()
                                               End Sub)
                Item(form).PerformClick()
                Return answers.Messages
            End Using
        End Using
    End Function

    Private Shared Function Surface(ByVal UplFile As String) As String
        Dim reader As New StabilityFileReader
        Assert.True(reader.Read(UplFile))
        ' Profile 0 is the surface, and each point prints with at most one decimal, so
        ' 329.1667,88.3333 compares as 329.2,88.3.
        Return String.Join(" ", reader.Analyzer.Profiles(0).Cast(Of Point).Select(Function(p) String.Format("{0:0.#},{1:0.#}", p.X, p.Y)))
    End Function

    ''' <summary>
    ''' Both berms get width 5, and the output defaults to the input path with a .upl extension,
    ''' which is the file Surface reads back.
    ''' </summary>
    Private Shared Function Berm(ByVal Input As String, ByVal Type As String, ByVal Elevation1 As String, Optional ByVal Elevation2 As String = "85", Optional ByVal Slope As String = "2", Optional ByVal Output As String = Nothing) As List(Of String)
        Return Run(Function(f) f.ToUPLToolStripMenuItem2, New Dictionary(Of String, String) From {
            {"txtInputFile", Input}, {"txtOutputFile", If(Output, Path.ChangeExtension(Input, ".upl"))}, {"txtElevation1", Elevation1}, {"txtWidth1", "5"}, {"txtSlope1", Slope},
            {"txtElevation2", Elevation2}, {"txtWidth2", "5"}, {"txtSlope2", Slope}}, Type)
    End Function

    <Fact>
    Public Sub ASingleBermIsAddedToTheSurfaceAndWrittenAsUpl()
        Dim input = DataCopy("ss/R20.SS")
        ' Traced: the expected points put the ground on a straight line from 300,100 to 350,80,
        ' 2.5 across per foot down, meeting 95 at 312.5. The 5-wide top ends at 317.5, and the 2:1
        ' face meets the ground where 317.5 + 2(95 − y) = 300 + 2.5(100 − y), at y = 85, x =
        ' 337.5. The triangle 312.5,95 / 317.5,95 / 337.5,85 has area ½ × 5 × 10 = 25.
        Assert.Equal({"Berm added. Cross-section area = 25.00 sq. ft."}, Berm(input, "rdoSingle", "95"))
        Assert.Equal("200,100 300,100 312.5,95 317.5,95 337.5,85 350,80 450,80", Surface(Path.ChangeExtension(input, ".upl")))
    End Sub

    <Fact>
    Public Sub SplitAndContinuousBermsAddBothBerms()
        Dim input = DataCopy("ss/R20.SS")
        ' The 95 berm adds the same 25 as above. The second top runs from 337.5 to 342.5 at 85,
        ' and its face drops 5 to the flat ground at 80 over 10 across, to 352.5. That adds 18.75,
        ' for a total of 43.75.
        Assert.Equal({"Berm added. Cross-section area = 43.75 sq. ft."}, Berm(input, "rdoSplit", "95"))
        Assert.Equal("200,100 300,100 312.5,95 317.5,95 337.5,85 342.5,85 352.5,80 450,80", Surface(Path.ChangeExtension(input, ".upl")))
        ' Removes the split result, so the file read at the next check can only come from the
        ' continuous run.
        File.Delete(Path.ChangeExtension(input, ".upl"))
        ' steeper faces: the continuous berm ends before the next ground vertex at 350,80
        Assert.Equal({"Berm added. Cross-section area = 23.33 sq. ft."}, Berm(input, "rdoContinuous", "95", "93", "1"))
        ' With slope 1 the second top runs from 319.5 to 324.5 at 93. Its face meets the ground
        ' where 324.5 + (93 − y) = 550 − 2.5y, so y = 88.33 and x = 329.17, shown rounded.
        Assert.Equal("200,100 300,100 312.5,95 317.5,95 319.5,93 324.5,93 329.2,88.3 350,80 450,80", Surface(Path.ChangeExtension(input, ".upl")))
        Dim reader As New StabilityFileReader
        reader.Read(Path.ChangeExtension(input, ".upl"))
        ' the berm is a new rock stratum over the old ground
        Assert.Equal(3, reader.Analyzer.NumberOfStrata)
        Assert.Equal("RK", CType(reader.Analyzer.Strata(0), Stratum).SoilNote)
    End Sub

    <Fact>
    Public Sub ABermAboveTheGroundOrAnOutputInAMissingFolderIsRefused()
        Dim input = DataCopy("ss/R20.SS")
        ' 105 lies above the highest ground, 100, so no berm is made and no UPL file is left
        ' behind.
        Assert.Equal({"The berm was not added."}, Berm(input, "rdoSingle", "105"))
        Assert.False(File.Exists(Path.ChangeExtension(input, ".upl")))
        ' The output folder is the input path with -none appended, a folder that does not exist.
        Assert.Equal({"The UPL file's folder does not exist."}, Berm(input, "rdoSingle", "95", Output:=Path.Combine(input & "-none", "R20.upl")))
    End Sub

    <Fact>
    Public Sub ACutIsTakenOutOfTheSurface()
        Dim input = DataCopy("ss/R20.SS")
        Dim cut = New Dictionary(Of String, String) From {{"txtInputFile", input}, {"txtElevation", "85"}, {"txtWidth", "5"}, {"txtSlope", "2"}}
        ' The 5-wide bench at 85 ends at the ground at 337.5 and starts at 332.5. The 2:1 back
        ' slope rises 10 across to meet the ground at 312.5,95, taking out a triangle of area ½ ×
        ' 5 × 10 = 25.
        Assert.Equal({"Cut added. Cross-section area = 25.00 sq. ft."}, Run(Function(f) f.ToUPLToolStripMenuItem3, cut))
        Assert.Equal("200,100 300,100 312.5,95 332.5,85 337.5,85 350,80 450,80", Surface(Path.ChangeExtension(input, ".upl")))
        ' 75 is below the lowest ground, 80, so the same dialog input is refused.
        cut("txtElevation") = "75"
        Assert.Equal({"The cut was not added."}, Run(Function(f) f.ToUPLToolStripMenuItem3, cut))
    End Sub

End Class
