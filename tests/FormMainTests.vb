''' <summary>
''' Drives the main window as a user would, through buttons, menu items and raised key, wheel and
''' scroll events, and reads back the Process and Advice line lists, the showing tooltip and the
''' scrollbars. Each test that uses the window begins with Main(), which shows the shared default
''' instance and clears it with もう一度, so it starts from an empty window whatever an earlier test
''' left. Modal answers any message or about box, and the keyboard test kills the process it finds.
''' </summary>
Public Class FormMainTests

    <Fact>
    Sub OpensWhereItWasClosedWithTheHint()
        Dim F = Main()
        F.Location = New Point(140, 120)
        F.Close()
        Assert.Equal(140, My.Settings.Left)
        Assert.Equal(120, My.Settings.Top)
        ' Close disposed the default instance, so this Main builds a fresh form, and that form
        ' must take its place from the Left and Top just saved.
        F = Main()
        Assert.Equal(New Point(140, 120), F.Location)
        Assert.Equal("ここに因数分解したい式を入力します。", Tip(F))
    End Sub

    <Fact>
    Sub FiltersKeysAndChecksTheExpression()
        Dim F = Main()
        Dim Hat As New KeyPressEventArgs("^"c), Two As New KeyPressEventArgs("2"c), Capital As New KeyPressEventArgs("A"c)
        ' ^ and a capital letter are swallowed, and the digit 2 is changed into ² inside the event
        ' itself.
        Raise(F.TxtEq, "OnKeyPress", Hat)
        Raise(F.TxtEq, "OnKeyPress", Two)
        Raise(F.TxtEq, "OnKeyPress", Capital)
        Assert.True(Hat.Handled)
        Assert.Equal("²"c, Two.KeyChar)
        Assert.True(Capital.Handled)
        ' Raising the event inserts no character of its own, so the lone ) and the caret at 0 both
        ' come from the handler, which puts only the closing bracket after the caret.
        Raise(F.TxtEq, "OnKeyPress", New KeyPressEventArgs("("c))
        Assert.Equal(")", F.TxtEq.Text)
        Assert.Equal(0, F.TxtEq.SelectionStart)

        F.TxtEq.Text = "x²+5x+"
        ' An expression ending in + is refused through a 確認 message box that Modal answers; the
        ' entry is emptied and nothing reaches the Process pane.
        Dim Box = Modal(Sub() F.BtnStart.PerformClick())
        Assert.Equal("確認", Box.Text)
        Assert.Contains("もう一度式を入れ直してください。", Field(Of String)(Box, "msgbox_text"))
        Assert.Equal("", F.TxtEq.Text)
        Assert.Empty(Lines(F, "Process"))

        F.TxtEq.Text = "x²+5x+6"
        F.BtnStart.PerformClick()
        Assert.Equal({"x²+5x+6 を因数分解します。", "  x²+5x+6"}, Lines(F, "Process"))
    End Sub

    <Fact>
    Sub StepsThroughAndJudges()
        Dim F = Main()
        F.TxtEq.Text = "2x²+10x+12"
        F.BtnStart.PerformClick()
        F.BtnNext.PerformClick()
        Assert.Equal("①共通因数でくくります。", Lines(F, "Advice").Last)
        ' The ten boxes match the length of the expected answer 2(x²+5x+6), with ² and each
        ' bracket counted as one character.
        Assert.Equal(" =□□□□□□□□□□", Lines(F, "Process").Last)

        Dim Blocked As New KeyPressEventArgs("B"c)
        Raise(F.TxtMyAns, "OnKeyPress", Blocked)
        Assert.True(Blocked.Handled)
        F.TxtMyAns.Text = "2(x"
        Raise(F.TxtMyAns, "OnKeyUp", New KeyEventArgs(Keys.X))
        ' Typing 2(x, three characters, leaves 10 − 3 = 7 of the boxes.
        Assert.Equal("(残り 7 文字)", F.LblRemain.Text)

        F.TxtMyAns.Text = ""
        F.BtnJudge.PerformClick()
        Assert.Equal("式を入れてください。", Tip(F))
        For Each Unfinished In {"2(x²+5x+6", "2()", "2(x+²)"}
            F.TxtMyAns.Text = Unfinished
            F.BtnJudge.PerformClick()
            Assert.Equal(Unfinished & "　は、まちがいです。", Tip(F))
        Next
        F.TxtMyAns.Text = "2(x²+5x+5)"
        F.BtnJudge.PerformClick()
        Assert.Equal("2(x²+5x+5)　は、まちがいです。", Tip(F))
        F.TxtMyAns.Text = "2(x²+5x+6)"
        F.BtnJudge.PerformClick()
        Assert.Equal(" =2(x²+5x+6)", Lines(F, "Process").Last)

        F.BtnNext.PerformClick()
        F.TxtMyAns.Text = "2(x+2)(x+3)"
        F.BtnJudge.PerformClick()
        Assert.Equal("     答　2(x+2)(x+3)", Lines(F, "Process").Last)
        Assert.Equal("③因数分解完了！", Lines(F, "Advice").Last)
        ' The second step finishes the factoring, so the 答 line closes the pane, the advice reads
        ' ③ done and Next is disabled.
        Assert.False(F.BtnNext.Enabled)
    End Sub

    <Fact>
    Sub ThroughFillsTheStepAsOftenAsAllowed()
        Dim F = Main()
        F.TxtEq.Text = "(x+1)²-4"
        F.BtnStart.PerformClick()
        ' Two skips are allowed here, the same help count that the rules test gives (x+1)²-4.
        Assert.Equal("スルー(2)", F.BtnThrough.Text)
        F.BtnNext.PerformClick()
        F.BtnThrough.PerformClick()
        Assert.Equal(" =X²-4", Lines(F, "Process").Last)
        Assert.Equal("スルー(1)", F.BtnThrough.Text)
        F.BtnNext.PerformClick()
        ' Ctrl+T in the answer box acts like the スルー button: it writes the step's answer and
        ' counts down from 1 to 0.
        Raise(F.TxtMyAns, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.Control Or Keys.T))
        Assert.Equal(" =(X+2)(X-2)", Lines(F, "Process").Last)
        Assert.Equal("スルー(0)", F.BtnThrough.Text)
        F.BtnNext.PerformClick()
        Assert.False(F.BtnThrough.Enabled)
    End Sub

    <Fact>
    Sub F1ShowsTheWholeSolution()
        Dim F = Main()
        F.TxtEq.Text = "x²+5x+6"
        Raise(F.TxtEq, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.F1))
        Assert.Equal({"x²+5x+6 を因数分解します。", "  x²+5x+6", " =(x+2)(x+3)", " ", "     答　(x+2)(x+3)"}, Lines(F, "Process"))
        Assert.Equal({"①公式１で因数分解します。" & vbCr & "　公式１　x²+(a+b)x+ab=(x+a)(x+b)", "②因数分解完了！"}, Lines(F, "Advice"))
        Assert.True(Field(Of Single)(F, "KotaeLineMeasure") > 0)
    End Sub

    <Fact>
    Sub SaysWhenItCannotFactor()
        Dim F = Main()
        F.TxtEq.Text = "x²+1"
        F.BtnStart.PerformClick()
        F.BtnNext.PerformClick()
        Assert.Equal({"①因数分解はできません！"}, Lines(F, "Advice"))
        ' When factoring is impossible, the pane skips the indented working line and goes straight
        ' from the heading to a blank line and the 答 line.
        Assert.Equal({"x²+1 を因数分解します。", " ", "     答　因数分解不可能"}, Lines(F, "Process"))
    End Sub

    <Fact>
    Sub ScrollsBothPanes()
        Dim F = Main()
        F.TxtEq.Text = "4+6(2x+2)+2(2x+2)²"
        Raise(F.TxtEq, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.F1))
        Assert.True(F.VSBProcess.Enabled)
        Assert.True(F.VSBAdvice.Enabled)
        Dim Bottom = Field(Of Single)(F, "OY")
        Raise(F.PicProcess, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
        ' One wheel notch of +120 moves the bar to five below its Maximum, and OY grows past the
        ' value it had before the wheel.
        Assert.Equal(F.VSBProcess.Maximum - 5, F.VSBProcess.Value)
        Assert.True(Field(Of Single)(F, "OY") > Bottom)
        F.VSBAdvice.Value = 0
        Raise(F.VSBAdvice, "OnScroll", New ScrollEventArgs(ScrollEventType.ThumbPosition, 0))
        Assert.Equal(0, Field(Of Single)(F, "OYAdvice"))
    End Sub

    <Fact>
    Sub AgainClearsTheWindow()
        Dim F = Main()
        F.TxtEq.Text = "x²+5x+6"
        Raise(F.TxtEq, "OnPreviewKeyDown", New PreviewKeyDownEventArgs(Keys.F1))
        F.もう一度AToolStripMenuItem.PerformClick()
        Assert.Empty(Lines(F, "Process"))
        Assert.Empty(Lines(F, "Advice"))
        Assert.Equal("", F.TxtEq.Text)
        Assert.True(F.TxtEq.Enabled)
    End Sub

    <Fact>
    Sub SheetShowsTheProblemsAndCopiesOne()
        Dim F = Main()
        F.問題シートPToolStripMenuItem.PerformClick()
        Dim Sheet = My.MyProject.Forms.FactorizeSheet
        Dim Problems = IO.File.ReadAllLines(Application.StartupPath & "\Parts\FactorizeSheet.txt")
        Dim Labels = Sheet.Controls.OfType(Of Label).ToList
        Assert.Equal(Problems.Select(Function(P) P.Replace("-", "－")), Labels.Select(Function(L) L.Text))
        Assert.True(Labels(10).Left > Labels(9).Right)
        Assert.Equal(F.Left + F.Width, Sheet.Left)
        Raise(Labels(11), "OnClick", EventArgs.Empty)
        Sheet.Close()
        ' Clicking label 11 copies problem 11 into the entry with its plain -, not the full-width
        ' sign the label shows.
        Assert.Equal(Problems(11), F.TxtEq.Text)
    End Sub

    <Fact>
    Sub StartsTheKeyboardAtTheBottomLeft()
        Dim F = Main()
        F.ソフトウェアキーボードKToolStripMenuItem.PerformClick()
        ' The keyboard should run as SKFct.exe with one argument, the main window's left edge and
        ' bottom edge as x,y; /proc cmdline ends each argument with a NUL byte.
        Dim Args = "SKFct.exe" & vbNullChar & F.Left & "," & (F.Top + F.Height) & vbNullChar
        Dim Keyboard As Process = Nothing
        For Try1 = 1 To 50
            Keyboard = Process.GetProcesses.FirstOrDefault(Function(P) IO.File.Exists("/proc/" & P.Id & "/cmdline") AndAlso IO.File.ReadAllText("/proc/" & P.Id & "/cmdline").EndsWith(Args))
            If Keyboard IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotNull(Keyboard)
        Keyboard.Kill()
    End Sub

    <Fact>
    Sub TheManualShipsAsAPdf()
        Dim Manual = IO.File.ReadAllBytes(Application.StartupPath & "\Parts\因数分解指南操作説明書.pdf")
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(Manual, 0, 4))
    End Sub

    <Fact>
    Sub ShowsTheVersion()
        Dim F = Main()
        Dim About = CType(Modal(Sub() F.バージョン情報AToolStripMenuItem.PerformClick()), AboutBox1)
        Assert.EndsWith(" のバージョン情報", About.Text)
        Assert.StartsWith("バージョン ", About.LabelVersion.Text)
    End Sub
End Class
