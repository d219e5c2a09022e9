Imports System.IO
Imports Geotech

''' <summary>
''' Range Scan > Add Cut > To UPL: reads an SPM (SS) file, adds a back cut to its ground surface
''' and writes the cross section as a .upl input file.
''' </summary>
Public Class SPM2CUT

    Private Sub btnInputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInputFile.Click
        txtInputFile.Text = SPM2BERM.BrowseFile(New OpenFileDialog, txtInputFile.Text)
    End Sub

    Private Sub btnOutputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputFile.Click
        txtOutputFile.Text = SPM2BERM.BrowseFile(New SaveFileDialog, txtOutputFile.Text)
    End Sub

    ''' <summary>
    ''' The output defaults to the input's name with .upl.
    ''' </summary>
    Private Sub txtInputFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInputFile.TextChanged
        If txtInputFile.Text <> "" Then txtOutputFile.Text = Path.ChangeExtension(txtInputFile.Text, ".upl")
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim values() As Double = SPM2BERM.ReadFields(Me, txtInputFile.Text, txtOutputFile.Text, txtElevation, txtWidth, txtSlope)
        If values Is Nothing Then Exit Sub

        Dim Analyzer As New StabilityAnalyzer
        Dim reader As New SSFileReader(Analyzer)
        If Not reader.Read(txtInputFile.Text) Then Exit Sub

        Dim XSectionArea As Double
        ' The engine's trace tells why a cut could not be added.
        If Not Analyzer.AddCut(values(0), values(1), values(2), XSectionArea) Then
            MessageBox.Show("The cut was not added.")
            Exit Sub
        End If

        Dim writer As New StabilityFileWriter
        If Not writer.Write(Analyzer, txtOutputFile.Text) Then Exit Sub
        MessageBox.Show(String.Format("Cut added. Cross-section area = {0:F2} sq. ft.", XSectionArea))
        Close()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Close()
    End Sub

End Class
