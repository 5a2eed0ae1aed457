''' <summary>
''' Shows the program's name, version, company, copyright and description.
''' </summary>
Public NotInheritable Class AboutBox1

    ''' <summary>
    ''' Fills the window title and labels on load from the assembly's attributes, as read through
    ''' My.Application.Info.
    ''' </summary>
    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With My.Application.Info
            Me.Text = "About " & .ProductName
            Me.LabelProductName.Text = .ProductName
            Me.LabelVersion.Text = "Version " & .Version.ToString
            Me.LabelCopyright.Text = .Copyright
            Me.LabelCompanyName.Text = .CompanyName
            Me.TextBoxDescription.Text = .Description
        End With
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Closing the box returns nothing to its caller.
        Me.Close()
    End Sub

End Class
