' Turns trace output into events: Write and WriteLine on this listener raise Receive with the
' text, without calling the base writer, so subscribers get the output.
Imports System.Diagnostics

Public Class StabilityTraceListener
    Inherits System.Diagnostics.TextWriterTraceListener

    Public Event Receive(ByVal sender As Object, ByVal e As ReceiveEventArgs)

    Protected Sub OnReceive(ByVal e As ReceiveEventArgs)
        RaiseEvent Receive(Me, e)
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        OnReceive(New ReceiveEventArgs(message))
    End Sub
    Public Overrides Sub WriteLine(ByVal message As String)
        ' The CRLF is appended here so subscribers see line breaks.
        OnReceive(New ReceiveEventArgs(message & vbCrLf))
    End Sub
End Class
Public Class ReceiveEventArgs
    Inherits System.EventArgs

    Private m_Text As String

    Public Sub New(ByVal Text As String)
        ' Assigns through the property, not the field.
        Me.Text = Text
    End Sub

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

End Class
