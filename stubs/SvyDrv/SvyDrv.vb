' Stand-in for the survey-file driver library (SvyDrv): the survey factory, surveys, cross
' sections and their points, with the members RangeScanner calls. It reads a plain text
' survey file: "#" lines are comments, "RANGE <name> <station>" starts a cross section and
' each following "<baseline offset> <elevation>" line is one of its points.
Imports System.Globalization
Imports System.IO

Public Interface ISurveyPoint
    ReadOnly Property BaselineOffset As Double
    ReadOnly Property Z As Double
End Interface

Public Interface ISurveyPointIterator
    Function GetNext() As ISurveyPoint
End Interface

Public Interface ICrossSection
    ReadOnly Property AltName As String
    ReadOnly Property Station As Double
    ReadOnly Property Points As ISurveyPointIterator
End Interface

Public Interface ICrossSectionIterator
    Function GetNext() As ICrossSection
End Interface

Public Interface ISurvey
    ReadOnly Property CrossSections As ICrossSectionIterator
End Interface

Public Class SurveyFactory
    Public Function OpenSurveyFile(ByVal FileName As String) As ISurvey
        Dim survey As New Survey
        Dim current As CrossSection = Nothing
        Dim lineNumber As Integer = 0
        For Each line As String In File.ReadAllLines(FileName)
            lineNumber += 1
            Dim fields = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length = 0 OrElse fields(0).StartsWith("#") Then Continue For
            If fields(0).ToUpper = "RANGE" AndAlso fields.Length >= 3 Then
                current = New CrossSection(fields(1), Double.Parse(fields(2), CultureInfo.InvariantCulture))
                survey.List.Add(current)
            ElseIf fields.Length = 2 AndAlso current IsNot Nothing Then
                current.List.Add(New SurveyPoint(Double.Parse(fields(0), CultureInfo.InvariantCulture), Double.Parse(fields(1), CultureInfo.InvariantCulture)))
            Else
                Throw New InvalidDataException(String.Format("{0} line {1}: {2}", FileName, lineNumber, line))
            End If
        Next
        Return survey
    End Function
End Class

Friend Class ListIterator(Of T As Class)
    Implements ICrossSectionIterator, ISurveyPointIterator
    Private ReadOnly Items As List(Of T)
    Private Index As Integer = 0

    Public Sub New(ByVal Items As List(Of T))
        Me.Items = Items
    End Sub

    Private Function NextItem() As T
        If Index >= Items.Count Then Return Nothing
        Index += 1
        Return Items(Index - 1)
    End Function

    Private Function NextCrossSection() As ICrossSection Implements ICrossSectionIterator.GetNext
        Return NextItem()
    End Function

    Private Function NextPoint() As ISurveyPoint Implements ISurveyPointIterator.GetNext
        Return NextItem()
    End Function
End Class

Friend Class Survey
    Implements ISurvey
    Public ReadOnly List As New List(Of ICrossSection)

    Public ReadOnly Property CrossSections As ICrossSectionIterator Implements ISurvey.CrossSections
        Get
            Return New ListIterator(Of ICrossSection)(List)
        End Get
    End Property
End Class

Friend Class CrossSection
    Implements ICrossSection
    Public ReadOnly List As New List(Of ISurveyPoint)
    Private ReadOnly mName As String
    Private ReadOnly mStation As Double

    Public Sub New(ByVal Name As String, ByVal Station As Double)
        mName = Name
        mStation = Station
    End Sub

    Public ReadOnly Property AltName As String Implements ICrossSection.AltName
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Station As Double Implements ICrossSection.Station
        Get
            Return mStation
        End Get
    End Property

    Public ReadOnly Property Points As ISurveyPointIterator Implements ICrossSection.Points
        Get
            Return New ListIterator(Of ISurveyPoint)(List)
        End Get
    End Property
End Class

Friend Class SurveyPoint
    Implements ISurveyPoint
    Private ReadOnly mOffset As Double
    Private ReadOnly mZ As Double

    Public Sub New(ByVal Offset As Double, ByVal Z As Double)
        mOffset = Offset
        mZ = Z
    End Sub

    Public ReadOnly Property BaselineOffset As Double Implements ISurveyPoint.BaselineOffset
        Get
            Return mOffset
        End Get
    End Property

    Public ReadOnly Property Z As Double Implements ISurveyPoint.Z
        Get
            Return mZ
        End Get
    End Property
End Class
