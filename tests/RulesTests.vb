''' <summary>
''' Checks the rule classes directly and answer judging through the main window. Factorize yields
''' the step answers, advice and help count. IsOKAsFormula names syntax faults, InputControl refuses
''' well-formed but unsuitable problems, and BuildPaintData turns a line into glyph records for a
''' picture box.
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' Each case gives ResultRightAns joined by " ; " and ending in end, plus ResultHelpTimes; a
    ''' bare end means the expression cannot be factored. In every case here the help count is the
    ''' step count halved and rounded down, so the six steps for (2x+2)²-4 give 3.
    ''' </summary>
    <Theory>
    <InlineData("3x²+6x", "3x(x+2) ; end", 0)>
    <InlineData("x²+5x+6", "(x+2)(x+3) ; end", 0)>
    <InlineData("x²+6x+9", "(x+3)² ; end", 0)>
    <InlineData("x²-6x+9", "(x-3)² ; end", 0)>
    <InlineData("x²-9", "(x+3)(x-3) ; end", 0)>
    <InlineData("6x²+7x+2", "(2x+1)(3x+2) ; end", 0)>
    <InlineData("2x²-8", "2(x²-4) ; 2(x+2)(x-2) ; end", 1)>
    <InlineData("(x+1)²-4", "X²-4 ; (X+2)(X-2) ; {(x+1)+2}{(x+1)-2} ; (x+3)(x-1) ; end", 2)>
    <InlineData("(x-1)²-4(x-1)", "X²-4X ; X(X-4) ; (x-1)(x-5) ; end", 1)>
    <InlineData("(2x+2)²-4", "X²-4 ; (X+2)(X-2) ; {(2x+2)+2}{(2x+2)-2} ; (2x+4)(2x) ; 2x(2x+4) ; 4x(x+2) ; end", 3)>
    <InlineData("(a+b)x+(a+b)y", "Xx+Xy ; X(x+y) ; (a+b)(x+y) ; end", 1)>
    <InlineData("(x+2)(x+3)-2", "x²+5x+4 ; (x+1)(x+4) ; end", 1)>
    <InlineData("(2x-2)²-4", "X²-4 ; (X+2)(X-2) ; {(2x-2)+2}{(2x-2)-2} ; (2x)(2x-4) ; 2x(2x-4) ; 4x(x-2) ; end", 3)>
    <InlineData("(y+1)²-4", "X²-4 ; (X+2)(X-2) ; {(y+1)+2}{(y+1)-2} ; (y+3)(y-1) ; end", 2)>
    <InlineData("4x²-3²", "(2x+3)(2x-3) ; end", 0)>
    <InlineData("(x+1)x(x+2)", "x³+3x²+2x ; x(x²+3x+2) ; x(x+1)(x+2) ; end", 1)>
    <InlineData("1+(x+1)²+x", "2+x²+3x ; x²+3x+2 ; (x+1)(x+2) ; end", 1)>
    <InlineData("(x+1)²+3(x+1)+1", "end", 0)>
    <InlineData("x²+3x+1", "end", 0)>
    Sub Factorize_TakesEachCourse(Fm As String, Steps As String, HelpTimes As Integer)
        Dim F As New Factorize(Fm)
        Assert.Equal(Steps, String.Join(" ; ", F.ResultRightAns))
        ' The last advice line is chosen only by whether the steps are exactly end.
        Assert.Equal(If(Steps = "end", "因数分解はできません！", "因数分解完了！"), F.ResultAdv.Last)
        Assert.Equal(HelpTimes, F.ResultHelpTimes)
    End Sub

    ''' <summary>
    ''' Each input carries one fault, and its message is matched with Contains rather than equality.
    ''' </summary>
    <Theory>
    <InlineData("x+Y", "数式に使われない文字が含まれています。例「Y」")>
    <InlineData("x²+05x", "「05」 が数として不適切です。")>
    <InlineData("x=1=2", "「=」が2個あります。")>
    <InlineData("(x+1", "「(」と「)」の数が一致していません。")>
    <InlineData("+x", "「+」が式の始めにあります。")>
    <InlineData("x-", "「-」が式の終わりにあります。")>
    <InlineData("x2+1", "「x2」が不適切です。")>
    <InlineData("x)+(1", "「(」、「)」の使い方が不適切です。")>
    <InlineData("(3x)+1", "「(3x)」が不適切です。")>
    Sub IsOKAsFormula_NamesEachFault(Fm As String, Message As String)
        Dim Check As New IsOKAsFormula(Fm)
        Assert.False(Check.ResultIsCorrect)
        Assert.Contains(Message, Check.ResultErrorMessage)
    End Sub

    <Theory>
    <InlineData("(a+b)x+(a+b)y", "")>
    <InlineData("-x²+1", "式の先頭が「－」です。")>
    <InlineData("2x(a+b)", "因数分解の問題として、適切ではありません。")>
    <InlineData("X²+1", "変数を小文字にしてください。")>
    <InlineData("(a+b)+(c+d)x+(e+f)y", "(　)が３組以上の因数分解はできません。")>
    <InlineData("((a+b)+c)+(d+e)", "(　)が３組以上の因数分解はできません。")>
    <InlineData("x²", "項が１つしかありません。")>
    <InlineData("x³+x²+x+1", "項は3項までです。")>
    <InlineData("x²+2x+3x", "同類項があります。まとめてから入力してください。")>
    <InlineData("2(a+b)+3(a+b)", "因数分解するには不適切な式です。" & vbCrLf & "置換すると同類項をまとめることになります。")>
    <InlineData("(x+1)²-(x-1)²", "展開して整理すると単項式になるので" & vbCrLf & "因数分解の問題としては不適切です。")>
    Sub InputControl_RefusesEachKind(Fm As String, Message As String)
        Dim Rules As New InputControl(Fm)
        ' ResultPermit must be true exactly when no message is expected; two bracket pairs pass,
        ' as in the first case, while three pairs, nested or not, are refused.
        Assert.Equal(Message = "", Rules.ResultPermit)
        If Message <> "" Then Assert.Contains(Message, Rules.ResultMessage)
    End Sub

    <Fact>
    Sub Judging_AcceptsSwappedFactorsAndReorderedTerms()
        Dim F = Main()
        F.TxtEq.Text = "(x+1)²-4"
        F.BtnStart.PerformClick()
        For Each Answer In {"X²-4", "(X-2)(X+2)", "{(x+1)-2}{(x+1)+2}"}
            F.BtnNext.PerformClick()
            ' Dropping the last character, e.g. X²-4 to X²- or (X-2)(X+2) to (X-2)(X+2, must be
            ' judged wrong before the full answer is tried.
            F.TxtMyAns.Text = Answer.Remove(Answer.Length - 1)
            F.BtnJudge.PerformClick()
            Assert.Equal(F.TxtMyAns.Text & "　は、まちがいです。", Tip(F))
            F.TxtMyAns.Text = Answer
            F.BtnJudge.PerformClick()
            ' Swapped factors are recorded as typed, not in the order of the model answer.
            Assert.Equal(" =" & Answer, Lines(F, "Process").Last)
        Next
        F.BtnNext.PerformClick()
        F.TxtMyAns.Text = "(x+1)(x+3)"
        F.BtnJudge.PerformClick()
        Assert.Equal("(x+1)(x+3)　は、まちがいです。", Tip(F))
        ' The final step expects (x+3)(x-1). (x+1)(x+3) fails, while (-1+x)(x+3) passes, with
        ' terms reordered inside one factor and the two factors swapped.
        F.TxtMyAns.Text = "(-1+x)(x+3)"
        F.BtnJudge.PerformClick()
        Assert.Equal("     答　(-1+x)(x+3)", Lines(F, "Process").Last)
    End Sub

    <Fact>
    Sub BuildPaintData_DrawsRootsFractionsAndCapitals()
        Dim F = Main()
        Dim Glyphs = Function(Line As String, Pic As PictureBox) New BuildPaintData(New List(Of String) From {Line}, Pic).Result(0).Split("#"c).Select(Function(R) R.Split("@"c)(0)).ToArray
        ' Glyphs keeps the part before @ of each #-separated record; each r[…] yields one ¡, so
        ' two roots give two.
        Assert.Equal(2, Glyphs("r[2]r[3]", F.PicProcess).Count(Function(G) G = "¡"))
        Assert.Contains("¬", Glyphs("r(3/4)²", F.PicProcess))
        ' A capital B stays B when drawn for the advice pane.
        Assert.Contains("B", Glyphs("Bの値", F.PicAdvice))
    End Sub
End Class
