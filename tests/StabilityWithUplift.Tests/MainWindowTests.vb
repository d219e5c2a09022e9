Imports StabilityWithUplift

Public Class MainWindowTests

    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    Public Sub MainFormMenusFollowRangeScan(ByVal RangeScan As String)
        ' The setting is written before the form is created, so the menus checked below are the
        ' ones built under that value; the Finally block puts "0" back even when an assertion
        ' fails.
        SetAppSetting("RangeScan", RangeScan)
        Try
            Using form As New CrossSectionDisplay
                Dim top = form.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text)
                ' The "File>" prefix keeps a File dropdown item apart from a top-level item with
                ' the same text.
                Dim file = form.FileToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) "File>" & i.Text)
                Dim menus = top.Concat(file).ToList()
                For Each item In {"Range Scan", "File>New", "File>Run FS004 in Parallel", "File>Offset"}
                    ' The expected value is the boolean RangeScan = "1": for "1" all four entries
                    ' must be present, and for "0" all four must be absent.
                    Assert.Equal(RangeScan = "1", menus.Contains(item))
                Next
                For Each item In {"File", "Window", "Help", "File>Open", "File>Save Analysis Report"}
                    Assert.Contains(item, menus)
                Next
            End Using
        Finally
            SetAppSetting("RangeScan", "0")
        End Try
    End Sub

End Class
