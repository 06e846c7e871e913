' Checks whether one formula string is acceptable, where a formula is built from lowercase
' letters, digits, + - * ÷ =, parentheses, "." and "/" inside numbers, and the superscript
' exponents ² to ⁹. The constructor runs every check at once through Main. Each failed check sets
' IsCorrect to False and appends a Japanese message, so one call can report several problems. The
' checks run in this order: forbidden characters, the shape of each number, the count of "=",
' bracket balance, the first and last character, forbidden neighbouring pairs, bracket nesting,
' and whether each bracketed group is needed.
Imports System.Text.RegularExpressions

Public Class IsOKAsFormula
    Dim ErrorMessage As List(Of String)
    Dim IsCorrect As Boolean
    ''' <summary>
    ''' Written by IsOKBracketCount only when the brackets do not balance and an "=" is present,
    ''' then read by Main right after that call.
    ''' </summary>
    Private Side As String
    Public Sub New(ByVal Fm As String)
        ' The list must exist before Main appends messages.
        ErrorMessage = New List(Of String)
        Main(Fm)
    End Sub
    Public Function ResultIsCorrect() As Boolean
        Return IsCorrect
    End Function
    Public Function ResultErrorMessage() As List(Of String)
        Return ErrorMessage
    End Function

    Private Sub Main(ByVal Fm As String)
        ' Starts as True and is only ever set to False, so any single failed check makes the whole
        ' result False.
        IsCorrect = True


        'まず、使ってはいけない文字を検出
        Dim r As Regex = New Regex("[^-+*÷=a-z0-9²³⁴⁵⁶⁷⁸⁹./()]")
        If r.IsMatch(Fm) Then
            ' Only the first forbidden character goes into the message. For example, "x^2" reports
            ' "^".
            Dim m1 As Match = r.Match(Fm)
            IsCorrect = False
            ErrorMessage.Add("数式に使われない文字が含まれています。例「" + m1.ToString + "」")
        End If


        '文字、係数、演算子をすべて取り除き、各項をカンマグループにする
        Dim FmS As String = Fm
        ' Every symbol that is not part of a number becomes a comma, so only digits, "." and "/"
        ' are left as tokens. For example, "2x+0.50=3/4" becomes "2,,0.50,3/4", which collapses to
        ' the tokens 2, 0.50 and 3/4.
        r = New Regex("[-+*÷=a-z()²³⁴⁵⁶⁷⁸⁹]")
        Fm = r.Replace(Fm, ",")
        Do While Fm.Contains(",,")
            Fm = Fm.Replace(",,", ",")
        Loop
        ' Trimming removes the empty first and last tokens that a leading or trailing symbol would
        ' otherwise leave.
        If Fm.StartsWith(",") Then Fm = Fm.Substring(1)
        If Fm.EndsWith(",") Then Fm = Fm.Substring(0, Fm.Length - 1)
        Dim Ks() As String = Fm.Split(","c)

        '各項が数値かを検証
        Dim Kl As String = ""
        For Each k In Ks
            Kl &= k
        Next
        ' If the formula has no digits at all, the joined tokens are empty and the number checks
        ' are skipped.
        If Kl <> "" Then
            ' Accepted forms are a lone 0, an integer with no leading zero, a decimal whose last
            ' digit is not zero, and a fraction of two integers with no leading zeros. So 0.50
            ' from the earlier example fails and is reported.
            r = New Regex("^0$|^[^0]\d*$|^0\.\d*[^0]$|^[^0]\d*\.\d*[^0]$|^[^0]\d*/[^0]\d*$")
            For Each k In Ks
                If r.IsMatch(k) = False Then
                    IsCorrect = False
                    ErrorMessage.Add("「" + k + "」 が数として不適切です。")
                End If
            Next
        End If


        'イコールの数が1以上ならダメ
        Fm = FmS
        ' CountChar measures how much shorter the string gets once every "=" is removed.
        Dim NumEq As Integer = CountChar(Fm, "="c)
        If NumEq > 1 Then
            IsCorrect = False
            ErrorMessage.Add("「=」が" & NumEq & "個あります。")
        End If

        'いけなかったのが左辺なら、右辺なのか
        Side = ""  '左辺、右辺のどちらで多いのかを入れる

        'カッコの数が適切か
        If IsOKBracketCount(Fm) = False Then
            IsCorrect = False
            If Side = "" Then
                ErrorMessage.Add("「(」と「)」の数が一致していません。")
            Else
                ErrorMessage.Add(Side & "で「(」と「)」の数が一致していません。")
            End If
        End If

        'はじまりの文字がOKかどうか
        r = New Regex("[=)+*÷./²³⁴⁵⁶⁷⁸⁹]")
        ' Only the very first character is tested. "-", "(", letters and digits may start a
        ' formula.
        Dim ch As String = Fm.Substring(0, 1)
        If r.IsMatch(ch) Then
            Dim m As Match = r.Match(ch)
            IsCorrect = False
            ErrorMessage.Add("「" + m.Value + "」が式の始めにあります。")
        End If

        'おわりがOKかどうか
        r = New Regex("[-+*÷=(./]")
        ' ")" and the superscripts may end a formula, because "(x+1)²" is valid.
        ch = Fm.Substring(Fm.Length - 1, 1)
        If r.IsMatch(ch) Then
            Dim m As Match = r.Match(ch)
            IsCorrect = False
            ErrorMessage.Add("「" + m.Value + "」が式の終わりにあります。")
        End If

        'その他の文字の連続がOKか
        Dim rr(6) As Regex
        rr(0) = New Regex("[a-z][0-9.]") '変数の係数がなし、
        rr(1) = New Regex("[-+*÷][-+*÷)=./²³⁴⁵⁶⁷⁸⁹]")  '演算子の後(前)が演算子、イコール、カッコ、ドット、さらに1が入る場合
        rr(2) = New Regex("[(][)=./²³⁴⁵⁶⁷⁸⁹]")   'カッコの直後が終わり、イコール、ドット、さらに1が入る場合
        rr(3) = New Regex("[)][0-9.]")   ')の直後に係数、ドットがくる場合
        rr(4) = New Regex("[=][=)./²³⁴⁵⁶⁷⁸⁹]")   'イコールの直後がイコール、カッコ終わり、ドット、さらに1が入る場合
        rr(5) = New Regex("[./][-+*÷a-z()=./]")   'ドットの直後が演算子、消したい文字、カッコ、イコール、ドットの場合
        rr(6) = New Regex("[²³⁴⁵⁶⁷⁸⁹][0-9(.²³⁴⁵⁶⁷⁸⁹]") 'べき上が数字、カッコ、さらに1が続く場合
        For Each R2 As Regex In rr
            If R2.IsMatch(Fm) Then
                Dim m As MatchCollection = R2.Matches(Fm)
                IsCorrect = False
                Dim Message As String = ""
                For Each v As Match In m
                    Message &= "「" + v.Value + "」"
                Next
                ErrorMessage.Add(Message & "が不適切です。")
            End If
        Next

        'カッコの使い方
        If IsOKBracketUsage(Fm) = False Then
            IsCorrect = False
            ErrorMessage.Add("「(」、「)」の使い方が不適切です。")
        End If

        'カッコの中身がOKか

        'カッコを検索して、逐一中身チェック
        If (Fm.Contains("(") OrElse Fm.Contains(")")) AndAlso IsOKBracketCount(Fm) = True AndAlso _
            IsOKBracketUsage(Fm) = True Then '上の処理でフォロー済みだが、カッコがどっちの場合にかかわらず通るループとする
            Dim PointStart As Integer = 0

            Do Until Fm.IndexOf("(", PointStart) = -1
                PointStart = Fm.IndexOf("(", PointStart)
                ' The closing bracket used is the first ")" after this "(". In "((x+1)y)", the
                ' outer "(" therefore takes the slice "((x+1)".
                Dim PointEnd As Integer = Fm.IndexOf(")", PointStart)
                ch = Fm.Substring(PointStart, PointEnd - PointStart + 1)
                Dim InBrackets As String = ch.Substring(1, ch.Length - 2)

                '単項式か
                If IsMonomial(InBrackets) = True Then  '単項式の場合の処理へ
                    '単項式じゃなかったのか、ダメ
                    'ただし、単項式でなくてもカッコの中が数や+,-から始まっていればpass
                    'また、べき上単項式で、カッコを括弧として使っていない場合以外はダメ
                    Dim BA As String = ""  'べき上にする文字 2や3など
                    Dim IsBa As Boolean = False  'べき上かそうじゃないかのフラグ

                    ' The character after ")" decides whether the group is raised to a power. A
                    ' group at the very end of the formula has no such character.
                    If PointEnd < Fm.Length - 1 Then
                        '処理しているカッコがかたまりの一番最後ではなく、さらに後ろに式が続いている場合
                        '処理しているほうのカッコ名後に続く文字はべき上か
                        BA = Fm.Substring(PointEnd + 1, 1)
                        If System.Text.RegularExpressions.Regex.IsMatch(BA, "[²³⁴⁵⁶⁷⁸⁹]") = True Then IsBa = True
                    End If

                    If IsBa = False Then
                        ' Without an exponent, a plain monomial such as "2(3x)" is rejected.
                        ' "2(-3x)" passes because the sign needs the brackets.
                        If IsMonomial(InBrackets) = True AndAlso (Not InBrackets.StartsWith("+")) AndAlso (Not InBrackets.StartsWith("-")) Then
                            IsCorrect = False
                            ErrorMessage.Add("「" + ch + "」が不適切です。")
                        End If
                    Else

                        'べき上


                        Dim Bak As Boolean = False
                        If System.Text.RegularExpressions.Regex.IsMatch(InBrackets, "[²³⁴⁵⁶⁷⁸⁹]") Then Bak = True


                        ' With an exponent, a group holding a single letter, such as "(x)²", is
                        ' rejected because "x²" means the same thing.
                        If IsThereVars(InBrackets) = True AndAlso InBrackets.Length = 1 Then
                            'カッコ内に文字が存在かつ１文字で、かっこが無くても同じ場合
                            IsCorrect = False
                            ErrorMessage.Add("「" + ch + "」が不適切です。")
                        ElseIf IsThereVars(InBrackets) = False AndAlso IsMonomial(InBrackets) AndAlso _
                            Bak = False AndAlso InBrackets.StartsWith("-") = False AndAlso InBrackets.StartsWith("+") = False AndAlso _
                                InBrackets.Contains("/") = False Then

                            'カッコが単項式で、べき上ではなく、先頭に+-もなくて、1だけの項でもなくて分数でもなくて、カッコがないのがベスト
                            IsCorrect = False
                            ErrorMessage.Add("「" + ch + "」が不適切です。")

                        End If
                    End If
                End If

                ' Stepping one past the current "(" makes the next IndexOf find the following
                ' group. The loop ends when no "(" is left.
                PointStart += 1
            Loop


        End If


    End Sub

    Private Function CountChar(ByVal s As String, ByVal c As Char) As Integer
        ' For example, "a=b=c" has length 5 and length 3 after removal, which gives 2.
        Return s.Length - s.Replace(c.ToString, "").Length
    End Function

    ''' <summary>
    ''' The split happens at the first "=" only, so a second "=" stays inside the right side. When
    ''' counts differ, the function records Side and returns the default False.
    ''' </summary>
    Private Function IsOKBracketCount(ByVal Fm As String) As Boolean
        If Fm.Contains("="c) Then
            Dim PointEq As Integer = Fm.IndexOf("=")
            Dim LeftSide As String = Fm.Substring(0, PointEq)
            Dim RightSide As String = Fm.Substring(PointEq + 1)
            Dim NumOpen1 As Integer = CountChar(LeftSide, "("c)
            Dim NumClose1 As Integer = CountChar(LeftSide, ")"c)
            Dim NumOpen2 As Integer = CountChar(RightSide, "("c)
            Dim NumClose2 As Integer = CountChar(RightSide, ")"c)
            If NumOpen1 = NumClose1 AndAlso NumOpen2 = NumClose2 Then
                Return True
            Else
                If NumOpen1 <> NumClose1 AndAlso NumOpen2 <> NumClose2 Then
                    Side = "左辺、右辺のそれぞれ"
                ElseIf NumOpen1 = NumClose1 AndAlso NumOpen2 <> NumClose2 Then
                    Side = "右辺"
                    '両方ともだと一回判定されるのでダブルしないように
                ElseIf NumOpen1 <> NumClose1 AndAlso NumOpen2 = NumClose2 Then
                    Side = "左辺"
                    '両方ともだと一回判定されるのでダブルしないように
                    'この判定をすると、数が合っていないのが左辺か右辺がわかり、処理が簡単になる
                End If
            End If
        Else
            Dim NumOpen As Integer = CountChar(Fm, "("c)
            Dim NumClose As Integer = CountChar(Fm, ")"c)
            If NumOpen = NumClose Then
                Return True
            End If
        End If
    End Function

    Private Function IsOKBracketUsage(ByVal Fm As String) As Boolean
        ' Removing everything except brackets and then deleting "()" pairs again and again leaves
        ' an empty string only when the brackets nest properly. For example, "(a(b))" becomes
        ' "(())", then "()", then "". ")(" stays as it is and gives False.
        Dim r As Regex = New Regex("[^()]")
        If Fm.Contains("="c) Then
            Dim PointEq As Integer = Fm.IndexOf("=")
            Dim LeftSide As String = Fm.Substring(0, PointEq)
            Dim RightSide As String = Fm.Substring(PointEq + 1)
            LeftSide = r.Replace(LeftSide, "")
            Do While LeftSide.Contains("()") '空の括弧があったので、削除
                LeftSide = LeftSide.Replace("()", "")
            Loop
            RightSide = r.Replace(RightSide, "")
            Do While RightSide.Contains("()") '空の括弧があったので、削除
                RightSide = RightSide.Replace("()", "")
            Loop
            If LeftSide = "" AndAlso RightSide = "" Then Return True
        Else
            ' Without "=", the whole formula is reduced in the same way.
            Fm = r.Replace(Fm, "")
            Do While Fm.Contains("()") '空の括弧があったので、削除
                Fm = Fm.Replace("()", "")
            Loop
            If Fm = "" Then Return True
        End If
    End Function
    Private Function IsThereVars(ByVal Fm As String) As Boolean
        'インデックスを返すIndexOfAnyは-1で見つからない必要にあたる
        Dim abc As String = "abcdefghijklmnopqrstuvwxyz"
        Dim cs As New List(Of Char)
        For Each c As Char In abc
            cs.Add(c)
        Next
        ' Returns True as soon as any lowercase letter appears anywhere in the string.
        Dim p As Integer = Fm.IndexOfAny(cs.ToArray)

        If p = -1 Then Return False 'みつからなかった
        Return True  '見つかった

    End Function

    Private Function IsMonomial(ByVal Fm As String) As Boolean
        ' One leading sign is allowed. After that, removing letters, digits, ".", "/" and
        ' superscripts must leave nothing. So "-3x²" is a monomial, while "x+1", or a string
        ' containing brackets or "=", is not.
        If Fm.StartsWith("-") OrElse Fm.StartsWith("+") Then Fm = Fm.Substring(1)
        Dim r As Regex = New Regex("[a-z0-9./²³⁴⁵⁶⁷⁸⁹]")
        Fm = r.Replace(Fm, "")
        If Fm = "" Then Return True
        Return False
    End Function

End Class
