''' <summary>
''' Fills the about box when it loads with the application's title, product name and version from
''' assembly info.
''' </summary>
Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.Title & " のバージョン情報"
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = "バージョン " & My.Application.Info.Version.ToString
    End Sub

End Class
