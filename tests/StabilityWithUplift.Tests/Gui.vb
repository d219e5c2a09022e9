Imports System.Reflection
Imports StabilityWithUplift

''' <summary>Drives the program's windows as a user does: menus, keys and mouse clicks.</summary>
Friend Module Gui

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A copy of a file of tests/data in a new temporary folder.</summary>
    Friend Function DataCopy(ByVal Name As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Directory.CreateDirectory(folder)
        Dim target = Path.Combine(folder, Path.GetFileName(Name))
        File.Copy(DataFile(Name), target)
        Return target
    End Function

    Friend Function DataFile(ByVal Name As String) As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Gui).Assembly.Location), "..", "..", "..", "..", "data", Name))
    End Function

    ''' <summary>The main window, built with the RangeScan setting given: "1" gives it the range-scan menus.</summary>
    Friend Function NewWindow(Optional ByVal RangeScan As String = "0") As CrossSectionDisplay
        SetAppSetting("RangeScan", RangeScan)
        Dim form As New CrossSectionDisplay
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>File > Open (or another item that asks for an input file) on FileName.</summary>
    Friend Function OpenWith(ByVal Form As CrossSectionDisplay, ByVal Item As ToolStripItem, ByVal FileName As String, ByVal ParamArray More As Action(Of Form)()) As List(Of String)
        Using answers As New DialogAnswers({DialogAnswers.ChooseFile(Form.OpenInputFileDialog, FileName)}.Concat(More).ToArray())
            Item.PerformClick()
            Application.DoEvents()
            Return answers.Messages
        End Using
    End Function

    Friend Sub Key(ByVal Form As Form, ByVal KeyCode As Keys)
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(Form, {New KeyEventArgs(KeyCode)})
        Application.DoEvents()
    End Sub

    ''' <summary>A mouse press, release and click on the chart at a pixel.</summary>
    Friend Sub ClickChart(ByVal Chart As Control, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Dim e As New MouseEventArgs(Button, 1, X, Y, 0)
        For Each name In {"OnMouseDown", "OnMouseUp", "OnClick"}
            GetType(Control).GetMethod(name, Flags).Invoke(Chart, {e})
        Next
        Application.DoEvents()
    End Sub

    Friend Sub DragChart(ByVal Chart As Control, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        GetType(Control).GetMethod("OnMouseDown", Flags).Invoke(Chart, {New MouseEventArgs(MouseButtons.Left, 1, X1, Y1, 0)})
        GetType(Control).GetMethod("OnMouseMove", Flags).Invoke(Chart, {New MouseEventArgs(MouseButtons.Left, 0, X2, Y2, 0)})
        GetType(Control).GetMethod("OnMouseUp", Flags).Invoke(Chart, {New MouseEventArgs(MouseButtons.Left, 1, X2, Y2, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>The pixel of the chart whose axis value is nearest Value.</summary>
    Friend Function Pixel(ByVal Axis As DataVisualization.Charting.Axis, ByVal Value As Double, ByVal Size As Integer) As Integer
        Return Enumerable.Range(0, Size).OrderBy(Function(p) Math.Abs(Axis.PixelPositionToValue(p) - Value)).First()
    End Function

End Module
