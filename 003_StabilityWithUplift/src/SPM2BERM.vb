Imports System.IO
Imports Geotech

''' <summary>
''' Range Scan > Add Berm > To UPL: reads an SPM (SS) file, adds a single, split or continuous
''' berm to its ground surface and writes the cross section as a .upl input file.
''' </summary>
Public Class SPM2BERM

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        rdoSingle.Checked = True
    End Sub

    Private Sub btnInputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInputFile.Click
        txtInputFile.Text = BrowseFile(New OpenFileDialog, txtInputFile.Text)
    End Sub

    Private Sub btnOutputFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutputFile.Click
        txtOutputFile.Text = BrowseFile(New SaveFileDialog, txtOutputFile.Text)
    End Sub

    ''' <summary>
    ''' The chosen file, or FileName again when the dialog is cancelled.
    ''' </summary>
    Friend Shared Function BrowseFile(ByVal Dialog As FileDialog, ByVal FileName As String) As String
        Dialog.FileName = FileName
        If Dialog.ShowDialog() = DialogResult.OK Then Return Dialog.FileName
        Return FileName
    End Function

    ''' <summary>
    ''' The output defaults to the input's name with .upl.
    ''' </summary>
    Private Sub txtInputFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInputFile.TextChanged
        If txtInputFile.Text <> "" Then txtOutputFile.Text = Path.ChangeExtension(txtInputFile.Text, ".upl")
    End Sub

    ''' <summary>
    ''' Reads the files' names and the numbers of the boxes, each named by its label. A message
    ''' tells what is missing or where the UPL file cannot go, and Nothing is returned.
    ''' </summary>
    Friend Shared Function ReadFields(ByVal Form As Form, ByVal InputFile As String, ByVal OutputFile As String, ByVal ParamArray Boxes As TextBox()) As Double()
        If Not File.Exists(InputFile) Then
            MessageBox.Show("Please choose an existing SPM file.")
            Return Nothing
        End If
        If OutputFile = "" Then
            MessageBox.Show("Please enter the UPL file.")
            Return Nothing
        End If
        If Not Directory.Exists(Path.GetDirectoryName(Path.GetFullPath(OutputFile))) Then
            MessageBox.Show("The UPL file's folder does not exist.")
            Return Nothing
        End If
        Dim values(Boxes.Length - 1) As Double
        For i As Integer = 0 To Boxes.Length - 1
            If Not Double.TryParse(Boxes(i).Text, values(i)) Then
                MessageBox.Show(String.Format("{0} must be a number.", Form.Controls("lbl" & Boxes(i).Name.Substring(3)).Text.TrimEnd(":"c)))
                Return Nothing
            End If
        Next
        Return values
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A single berm uses only the first set of values.
        Dim values() As Double
        If rdoSingle.Checked Then
            values = ReadFields(Me, txtInputFile.Text, txtOutputFile.Text, txtElevation1, txtWidth1, txtSlope1)
        Else
            values = ReadFields(Me, txtInputFile.Text, txtOutputFile.Text, txtElevation1, txtWidth1, txtSlope1, txtElevation2, txtWidth2, txtSlope2)
        End If
        If values Is Nothing Then Exit Sub
        ReDim Preserve values(5)

        Dim Analyzer As New StabilityAnalyzer
        Dim reader As New SSFileReader(Analyzer)
        If Not reader.Read(txtInputFile.Text) Then Exit Sub

        Dim XSectionArea As Double
        Dim added As Boolean
        If rdoContinuous.Checked Then
            added = Analyzer.AddContinuousBerm(values(0), values(1), values(2), values(3), values(4), values(5), XSectionArea)
        Else
            added = Analyzer.AddBerm(If(rdoSplit.Checked, "SPLIT", "SINGLE"), values(0), values(1), values(2), values(3), values(4), values(5), XSectionArea)
        End If
        ' The engine's trace tells why a berm could not be added.
        If Not added Then
            MessageBox.Show("The berm was not added.")
            Exit Sub
        End If

        Dim writer As New StabilityFileWriter
        If Not writer.Write(Analyzer, txtOutputFile.Text) Then Exit Sub
        MessageBox.Show(String.Format("Berm added. Cross-section area = {0:F2} sq. ft.", XSectionArea))
        Close()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Close()
    End Sub

End Class
