''' <summary>
''' Runs the batch checker Form2 end to end. Button1 fills a twelve-row grid, and a number typed in
''' TxtFmN picks one problem. Enter shows that problem's worked steps in TxtRightAns and its advice
''' in TxtAdv, while Button2 reports a malformed problem's fault in TxtAdv.
''' </summary>
Public Class Form2Tests

    <Fact>
    Sub ChecksTheSheetAndListsOneRow()
        Dim F = My.MyProject.Forms.Form2
        F.Show()
        F.Button1.PerformClick()
        Dim Grid = CType(F.DataGridView1.DataSource, DataTable)
        Assert.Equal({"○○○○", "○○○○", "○○○○", "○○○○", "○○○○", "○○○○", "○○○○", "○○○○", "○○✕", "✕", "○✕", "○○○✕"},
                     Grid.Rows.Cast(Of DataRow).Select(Function(R) R(1) & R(2) & R(3) & R(6)))
        Assert.Equal("(x+1)(x+4)", Grid.Rows(11)(4))

        F.TxtFmN.Text = "8"
        Raise(F.TxtFmN, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.Enter))
        Assert.Equal({"(x+1)²-4", "", "[0]X²-4", "[1](X+2)(X-2)", "[2]{(x+1)+2}{(x+1)-2}", "[3](x+3)(x-1)", "[4]end", ""}, F.TxtRightAns.Lines)
        Assert.StartsWith("[0]x+1をXと置いて式を作ります。", F.TxtAdv.Text)

        F.TxtFmN.Text = "10"
        F.Button2.PerformClick()
        Assert.Equal("「+」が式の終わりにあります。", F.TxtAdv.Text)
        ' None of these picks one of the twelve problems, and both boxes are left empty.
        For Each Wrong In {"x", "0", "13"}
            F.TxtFmN.Text = Wrong
            F.Button2.PerformClick()
            Assert.Equal("", F.TxtAdv.Text & F.TxtRightAns.Text)
        Next
        F.Close()
    End Sub
End Class
