''' <summary>
''' Fills the dialog's caption, labels and description from the application's assembly information
''' when the form loads, and closes the form when OK is clicked.
''' </summary>
Public NotInheritable Class AboutBox

    ''' <summary>
    ''' Shows the assembly's title, version, copyright and description.
    ''' </summary>
    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ApplicationTitle As String = My.Application.Info.Title
        ' An empty title falls back to the assembly name with any extension removed, so the
        ' caption and product label still get a name.
        If ApplicationTitle = "" Then ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        Me.Text = String.Format("About {0}", ApplicationTitle)
        Me.LabelProductName.Text = ApplicationTitle
        Me.LabelVersion.Text = String.Format("Version {0}", My.Application.Info.Version.ToString)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
