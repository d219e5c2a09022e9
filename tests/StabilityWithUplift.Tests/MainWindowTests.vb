Imports StabilityWithUplift

Public Class MainWindowTests

    ''' <summary>Creates the main form in its domain and lists its menus.</summary>
    Public Class MenuProbe
        Inherits MarshalByRefObject

        Public Function Menus() As String()
            Using form As New CrossSectionDisplay
                Dim top = form.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text)
                Dim file = form.FileToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) "File>" & i.Text)
                Return top.Concat(file).ToArray()
            End Using
        End Function
    End Class

    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    Public Sub MainFormMenusFollowRangeScan(ByVal RangeScan As String)
        Dim domain = DomainWithSettings("RangeScan", RangeScan)
        Dim menus = Create(Of MenuProbe)(domain).Menus()
        AppDomain.Unload(domain)
        For Each item In {"Range Scan", "File>New", "File>Run FS004 in Parallel", "File>Offset"}
            Assert.Equal(RangeScan = "1", menus.Contains(item))
        Next
        For Each item In {"File", "Window", "Help", "File>Open", "File>Save Analysis Report"}
            Assert.Contains(item, menus)
        Next
    End Sub

End Class
