''' <summary>
''' About box: title, version, company and description from My.Application.Info.
''' </summary>
Public Class AboutBox1
    Inherits Form

    ''' <summary>
    ''' The controls get fixed positions here, but they appear only after the Load handler adds them
    ''' to the form.
    ''' </summary>
    Friend WithEvents lblProductName As New Label With {.Location = New Point(15, 15), .AutoSize = True}
    Friend WithEvents lblVersion As New Label With {.Location = New Point(15, 40), .AutoSize = True}
    Friend WithEvents lblCompanyName As New Label With {.Location = New Point(15, 65), .AutoSize = True}
    Friend WithEvents txtDescription As New TextBox With {.Location = New Point(15, 90), .Size = New Size(370, 80), .Multiline = True, .ReadOnly = True}
    ''' <summary>
    ''' Because DialogResult is set, clicking OK closes the dialog when it is shown modally.
    ''' </summary>
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(310, 180), .DialogResult = DialogResult.OK}

    ''' <summary>
    ''' All sizing, styling and text come from this handler, so they take effect only when the form
    ''' loads.
    ''' </summary>
    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClientSize = New Size(400, 215)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        Controls.AddRange({lblProductName, lblVersion, lblCompanyName, txtDescription, btnOK})
        ' Pressing Enter anywhere in the dialog acts like clicking OK.
        AcceptButton = btnOK
        Text = "About " & My.Application.Info.Title
        lblProductName.Text = My.Application.Info.Title
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        lblCompanyName.Text = My.Application.Info.CompanyName
        txtDescription.Text = My.Application.Info.Description
    End Sub

End Class
