''' <summary>
''' Help > About: title, product, version, copyright, company and description from
''' My.Application.Info, and an OK button.
''' </summary>
Public NotInheritable Class MsAccessRepairCompactAboutBox
    Inherits Form

    Private ReadOnly LabelProductName As New Label With {.AutoSize = True}
    Private ReadOnly LabelVersion As New Label With {.AutoSize = True}
    Private ReadOnly LabelCopyright As New Label With {.AutoSize = True}
    Private ReadOnly LabelCompanyName As New Label With {.AutoSize = True}
    ''' <summary>
    ''' The panel's 10-pixel padding on each side leaves 390 of the 410-pixel client width, so this
    ''' 380-pixel box fits.
    ''' </summary>
    Private ReadOnly TextBoxDescription As New TextBox With {.Multiline = True, .ReadOnly = True, .Width = 380, .Height = 80}
    Private ReadOnly OKButton As New Button With {.Text = "&OK", .DialogResult = DialogResult.OK}

    Public Sub New()
        ' Top-down flow stacks the controls one under another, in the order they are added on the
        ' next line.
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(10)}
        layout.Controls.AddRange({LabelProductName, LabelVersion, LabelCopyright, LabelCompanyName, TextBoxDescription, OKButton})
        Controls.Add(layout)
        ClientSize = New Size(410, 240)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ' Enter presses OK, and because OK carries DialogResult.OK, a click or Enter closes the
        ' dialog when it is shown modally.
        AcceptButton = OKButton
    End Sub

    Private Sub MsAccessRepairCompactAboutBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        With My.Application.Info
            ' An empty title falls back to the assembly name, passed through
            ' GetFileNameWithoutExtension.
            Text = "About " & If(.Title <> "", .Title, IO.Path.GetFileNameWithoutExtension(.AssemblyName))
            LabelProductName.Text = .ProductName
            LabelVersion.Text = "Version " & .Version.ToString()
            LabelCopyright.Text = .Copyright
            LabelCompanyName.Text = .CompanyName
            TextBoxDescription.Text = .Description
        End With
    End Sub
End Class
