Imports System.Reflection

''' <summary>
''' Answers the modal dialogs that a job opens, in order, as a user would: each answer gets the
''' next dialog that shows. Message boxes are recorded in Messages; one that no answer is left
''' for is closed with its first button.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    Private ReadOnly Handled As New HashSet(Of Form)
    Private WithEvents Clock As New Timer With {.Interval = 50}
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal ParamArray Answers As Action(Of Form)())
        For Each a In Answers
            Me.Answers.Enqueue(a)
        Next
        Clock.Start()
    End Sub

    Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal OrElse Handled.Contains(f) Then Continue For
            Handled.Add(f)
            Dim text = f.GetType.GetField("msgbox_text", Flags)
            If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
            ' Posted, so that the answer runs after this tick and a dialog that it opens in turn is
            ' answered by a later tick.
            Dim answer = If(Answers.Count > 0, Answers.Dequeue(), If(text IsNot Nothing, Press("OK"), Nothing))
            If answer IsNot Nothing Then f.BeginInvoke(answer, f)
        Next
    End Sub

    ''' <summary>Clicks the dialog's button with this text.</summary>
    Public Shared Function Press(ByVal ButtonText As String) As Action(Of Form)
        Return Sub(f)
                   Dim b = AllControls(f).OfType(Of Button).FirstOrDefault(Function(c) c.Text.Replace("&", "") = ButtonText)
                   If b Is Nothing Then b = AllControls(f).OfType(Of Button).First()
                   b.PerformClick()
               End Sub
    End Function

    ''' <summary>Types the file name into a file dialog and accepts it.</summary>
    Public Shared Function ChooseFile(ByVal Dialog As FileDialog, ByVal FileName As String) As Action(Of Form)
        Return Sub(f)
                   CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(Dialog), ComboBox).Text = FileName
                   CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(Dialog), Button).PerformClick()
               End Sub
    End Function

    ''' <summary>Types the file name into the file dialog that shows and accepts it.</summary>
    Public Shared Function ChooseFile(ByVal FileName As String) As Action(Of Form)
        Return Sub(f) ChooseFile(CType(f.GetType.GetField("owner", Flags).GetValue(f), FileDialog), FileName)(f)
    End Function

    Public Shared Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' Disposes the dialogs too: Mono's finalizer of an undisposed dialog lays it out again and
    ''' can fail once its owner is gone. A file dialog keeps its form for the next time.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
        For Each f In Handled
            If Not f.IsDisposed AndAlso f.GetType.DeclaringType IsNot GetType(CommonDialog) Then f.Dispose()
        Next
    End Sub

End Class
