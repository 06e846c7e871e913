' Rewrites and simplifies polynomial strings built from signed coefficients (whole numbers,
' decimals or fractions), ASCII letters, superscript powers and brackets. Work usually starts with
' Restore, which writes every sign and coefficient out in full. TakeApart then splits the text at
' signs into the shared Element array. Single terms are added or multiplied as reduced fractions,
' which expansion, like-term merging and degree sorting build on. Make finally turns the full form
' back into short display text with superscripts. Because Element is one shared field, each caller
' keeps a reference to it before the next TakeApart call.
Imports System.Text.RegularExpressions

Module MathFunction

    ''' <summary>
    ''' Terms written by TakeApart, each with its leading sign. Every call assigns a new array, so a
    ''' reference kept from an earlier call still holds its old terms.
    ''' </summary>
    Public Element() As String    '元の多項式を分解したもの

    ''' <summary>
    ''' Superscript characters indexed by exponent, so Exp(3) is "³". Make writes them, and BreakPwr
    ''' and IsMonomial read entries 2 to 9.
    ''' </summary>
    Public Exp() As String = {"º", "¹", "²", "³", "⁴", "⁵", "⁶", "⁷", "⁸", "⁹"}

    '項ではじめの「+1」を消すと項の掛け合わせが分かりにくくなってしまうので、入力された多項式を復元する
    Public Sub Restore(ByRef Fm As String)
        ' Empty input is left alone, since the first-character tests below would throw on it.
        If Fm = "" Then Exit Sub
        ' Letters are gathered once from the input, so the per-letter replacements below only look
        ' for letters already present.
        Dim Var() As String = UsingVarChar(Fm)

        '----------------------------------------------------------------------------------------------------------------

        If Regex.IsMatch(Fm.Substring(0, 1), "[0-9]") = True Then
            ' A leading digit only needs a sign, so "2x" becomes "+2x".
            Fm = "+" & Fm
        End If

        ' A leading bracket or letter needs both a sign and a coefficient, so "x-(y+2)" begins
        ' "+1x-(y+2)".
        If Regex.IsMatch(Fm.Substring(0, 1), "[({A-Za-z]") = True Then
            Fm = "+1" & Fm
        End If

        '----------------------------------------------------------------------------------------------------------------

        Fm = Fm.Replace("-(", "-1(")
        Fm = Fm.Replace("-{", "-1{")                 '「-」が係数の場合

        Fm = Fm.Replace("+(", "+1(")
        Fm = Fm.Replace("+{", "+1{")                 '「+」が係数の場合

        '----------------------------------------------------------------------------------------------------------------

        For Each y In Var
            ' A bare minus before a letter gets coefficient 1, as in "2-y" to "2-1y". A digit
            ' after the sign is never matched here, because y is always a letter.
            If InStr(Fm, "-" & y) > 0 Then          '項に「-」があった場合
                Fm = Replace(Fm, "-" & y, "-1" & y)
            End If
        Next

        For Each y In Var
            If Fm.Contains("+" & y) Then
                Fm = Fm.Replace("+" & y, "+1" & y)
            End If
        Next

        '----------------------------------------------------------------------------------------------------------------

        For Each y In Var
            ' Inside brackets the first term also gets an explicit sign, so "x-(y+2)" ends as
            ' "+1x-1(+1y+2)". That way each bracket's content can be split by TakeApart.
            If Fm.Contains("(" & y) Then
                Fm = Fm.Replace("(" & y, "(+1" & y)
            End If

            If Fm.Contains("{" & y) Then
                Fm = Fm.Replace("{" & y, "{+1" & y)
            End If
        Next

        Dim i As Integer

        For i = 0 To 9
            ' A number right after an opening bracket only gains "+", so "(3-x)" becomes
            ' "+1(+3-1x)".
            If Fm.Contains("(" & i) Then
                Fm = Fm.Replace("(" & i, "(+" & i)
            End If

            If Fm.Contains("{" & i) Then
                Fm = Fm.Replace("{" & i, "{+" & i)
            End If
        Next

        '----------------------------------------------------------------------------------------------------------------

        For Each y In Var
            ' The right-hand side of an equation is treated like a new start, so "=x" becomes
            ' "=+1x" and "=5" becomes "=+5".
            If Fm.Contains("=" & y) Then
                Fm = Fm.Replace("=" & y, "=+1" & y)
            End If
        Next

        For i = 0 To 9
            If Fm.Contains("=" & i) Then
                Fm = Fm.Replace("=" & i, "=+" & i)
            End If
        Next

        ' A bracket right after "=" gets the same signed multiplier that Bracket's last pass looks
        ' for before every "(".
        Fm = Fm.Replace("=(", "=+1(")
        Fm = Fm.Replace("={", "=+1{")
    End Sub

    '----------------------------------------------------------------------------------------------------------------

    '係数の四則演算を行う前処理として、'-'を','-'に変更する。
    Public Sub TakeApart(ByVal Fm As String)
        '1.'-'を','-'に変更する
        Fm = Fm.Replace("-", ",-")
        ' A comma before every sign marks where each term starts. Signs inside brackets are split
        ' too, so the text passed in should be free of brackets or be one bracket's inner text.
        Fm = Fm.Replace("+", ",+")


        '2.','で分割する
        Dim Alst As New List(Of String)

        Alst = Fm.Split(","c).ToList

        ' The piece before the first comma is dropped: "+2x-3y" splits into "", "+2x" and "-3y",
        ' and Element becomes "+2x", "-3y". The input must start with a sign, as Restore ensures,
        ' or its first term is lost.
        Alst.RemoveAt(0)
        Element = Alst.ToArray
    End Sub

    ''' <summary>
    ''' Expands every round bracket in Fm in three passes. The passes handle a bracket followed by
    ''' letters, then adjacent bracket pairs, then a bracket after a signed multiplier. The result
    ''' is a flat sum of terms whose like terms are not yet combined.
    ''' </summary>
    Sub Bracket(ByRef Fm As String)
        ' Powers are expanded first, so "(x+1)²" reaches the passes as "(x+1)(x+1)".
        Fm = BreakPwr(Fm)

        Dim b As Integer
        Dim c As Integer = 0, d As Integer

        ' First pass: for each ")" followed by a letter, every inner term is multiplied by the
        ' trailing letters, so "(x+1)y" becomes "(+1xy+1y)".
        Do Until Fm.IndexOf(")", c) = -1
            c = Fm.IndexOf(")", c)


            If c + 1 < Fm.Length AndAlso c <> -1 AndAlso Regex.IsMatch(Fm.Substring(c + 1, 1), "[A-Za-z]") Then
                ' b is the nearest "(" before this ")", so the bracket is taken to hold no nested
                ' bracket.
                b = Fm.LastIndexOf("(", c - 1)

                d = c + 1
                ' d stops at the next sign, at "(" or at the end, so _Str2 holds only the trailing
                ' letters.
                Do Until d = Fm.Length OrElse Regex.IsMatch(Fm.Substring(d, 1), "[-+(]")
                    d += 1
                Loop

                Dim s1 As String, s2 As String, s3 As String

                If b = 0 Then
                    s1 = ""
                    s2 = Fm.Substring(0, d - 1)
                    s3 = Fm.Substring(d)
                Else
                    s1 = Fm.Substring(0, b)
                    s2 = Fm.Substring(b, d - b)
                    s3 = Fm.Substring(d)
                End If

                Dim _
                    _Str1 As String = Fm.Substring(b + 1, c - b - 1),
                    _Str2 As String = Fm.Substring(c + 1, d - c - 1)

                ' The inner text is given explicit signs before splitting, since it may start with
                ' a bare letter.
                Restore(_Str1)
                TakeApart(_Str1)
                Dim _Str1Array As String() = Element

                s2 = ""

                For Each _SZ1 In _Str1Array
                    s2 &= Mlt(_SZ1, _Str2)
                Next

                s2 = "(" & s2 & ")"
                Fm = s1 & s2 & s3             'Fmを変形

                ' The search resumes just past the rebuilt bracket's closing ")".
                c = (s1.Length + s2.Length)
            Else
                ' No letter follows this ")", so the search moves on by one position.
                c += 1

            End If
        Loop

        ' Restore puts a sign at the start of each bracket's content and "+1" before a leading
        ' bracket or one directly after a sign. The two passes below rely on both.
        Restore(Fm)

        ' Second pass: two adjacent brackets are multiplied term by term and replaced by one
        ' bracket until none touch, so "(+1x+1)(+1x-1)" becomes "(+1xx-1x+1x-1)".
        Do Until Fm.Contains(")(") = False
            c = Fm.IndexOf(")(")
            ' b opens the left bracket and d closes the right one, so s1 and s2 keep the text on
            ' both sides of the pair.
            b = Fm.LastIndexOf("(", c - 1)
            d = Fm.IndexOf(")", c + 1)

            Dim s1 As String = Fm.Substring(0, b)
            Dim s2 As String = Fm.Substring(d + 1)

            Dim _Str1 As String = Fm.Substring(b + 1, c - b - 1)
            Dim _Str2 As String = Fm.Substring(c + 2, d - c - 2)

            ' No Restore is needed here, because the earlier Restore and every Mlt result give
            ' each term a sign.
            TakeApart(_Str1)
            Dim _Str1Array As String() = Element

            TakeApart(_Str2)
            Dim _Str2Array As String() = Element

            Dim _List As New List(Of String)

            For Each _SZ1 In _Str1Array
                For Each _SZ2 In _Str2Array
                    _List.Add(Mlt(_SZ1, _SZ2))
                Next
            Next

            Dim _Str As String = ""

            For Each _Term In _List
                _Str &= _Term
            Next

            Fm = s1 & "(" & _Str & ")" & s2

        Loop

        ' Third pass: each remaining bracket is multiplied by the signed coefficient before it and
        ' its brackets are dropped, so "+2-1(+1x+3)" becomes "+2-1x-3".
        Do Until Fm.Contains("(") = False
            c = Fm.IndexOf("(")
            b = c - 1
            ' Walks back to the sign that starts the multiplier. This needs a sign before every
            ' "(", which the Restore call above supplies.
            Do Until Regex.IsMatch(Fm.Substring(b, 1), "[-+]")
                b -= 1
            Loop

            d = Fm.IndexOf(")", c + 1)

            Dim s1 As String = Fm.Substring(0, b)
            Dim s2 As String = Fm.Substring(d + 1)

            Dim _Str As String = Fm.Substring(c + 1, d - c - 1)
            Dim _Str2 As String = Fm.Substring(b, c - b)

            TakeApart(_Str)
            Dim _Str1Array As String() = Element

            Dim _Res As String = ""
            For Each _t In _Str1Array
                _Res &= Mlt(_Str2, _t)
            Next

            Fm = s1 & _Res & s2
        Loop

    End Sub

    '同類項の係数を計算する
    Sub CombineLikeTerms(ByRef Fm As String)

        ' Terms are matched by VarTrim text, so letters must be in the same order: "xy" and "yx"
        ' count as different.
        Restore(Fm)
        TakeApart(Fm)

        Dim _Array As String() = Element

        For i As Integer = 0 To _Array.Length - 1
            For j As Integer = i + 1 To _Array.Length - 1
                ' Each matching pair is summed into the earlier slot and the later slot is marked
                ' "@". A zero sum marks both, so "+2x-3y+5x" ends as "+7x-3y".
                If _Array(i) <> "@" And
                    _Array(j) <> "@" And
                    VarTrim(_Array(i)) = VarTrim(_Array(j)) Then

                    If Add(_Array(i), _Array(j)) = "+0" Then
                        _Array(i) = "@"
                    Else
                        _Array(i) = Add(_Array(i), _Array(j))
                    End If

                    _Array(j) = "@"

                End If
            Next
        Next

        ' Marked and zero terms are left out, so a sum that cancels fully gives an empty string.
        Fm = ""
        For Each j In _Array
            If j <> "@" And
                j <> "+0" Then

                Fm &= j
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds two like terms as fractions, a/b + c/d = (ad + cb)/bd, reduced by GCD, and keeps T1's
    ''' letters. For "+1/2x" and "+1/3x" this gives 5/6, so "+5/6x".
    ''' </summary>
    Function Add(ByVal T1 As String, ByVal T2 As String) As String
        Dim T1N As String = CoTrim(T1)
        Dim N As Integer

        T1N = CFract(T1N)
        N = T1N.IndexOf("/")

        ' CInt accepts the leading sign and the denominator has none, so the sign travels on the
        ' numerator.
        Dim T1Num As Integer = CInt(T1N.Substring(0, N))
        Dim T1Dnm As Integer = CInt(T1N.Substring(N + 1))

        Dim T2N As String = CoTrim(T2)
        T2N = CFract(T2N)
        N = T2N.IndexOf("/")

        Dim T2Num As Integer = CInt(T2N.Substring(0, N))
        Dim T2Dnm As Integer = CInt(T2N.Substring(N + 1))

        Dim Num As Integer = T1Num * T2Dnm + T2Num * T1Dnm
        Dim Dnm As Integer = T1Dnm * T2Dnm

        ' A zero numerator makes GCD return the denominator, so 0/6 reduces to 0/1 and the result
        ' is "+0".
        Dim i As Integer = GCD(Num, Dnm)

        Num \= i
        Dnm \= i

        Dim Nmr2 As String
        If Dnm = 1 Then
            Nmr2 = Num.ToString
        Else
            Nmr2 = Num.ToString & "/" & Dnm.ToString
        End If

        Dim Trm As String = VarTrim(T1)

        Add = If(Nmr2 = "0", "+0", SignAdd(Nmr2) & Trm)

    End Function

    ''' <summary>
    ''' Multiplies two terms: numerators and denominators are multiplied and reduced, and the letter
    ''' parts are joined and sorted by InOrder. "+2/3x" times "-3/4y" gives -6/12, reduced to
    ''' "-1/2xy".
    ''' </summary>
    Function Mlt(ByVal T1 As String, ByVal T2 As String) As String
        Dim T1N As String = CoTrim(T1)
        Dim T2N As String = CoTrim(T2)
        Dim N As Integer

        T1N = CFract(T1N)
        N = T1N.IndexOf("/")

        Dim T1Num As Integer = CInt(T1N.Substring(0, N))
        Dim T1Dnm As Integer = CInt(T1N.Substring(N + 1))

        Dim T2Num As Integer
        Dim T2Dnm As Integer

        T2N = CFract(T2N)
        N = T2N.IndexOf("/")

        T2Num = CInt(T2N.Substring(0, N))
        T2Dnm = CInt(T2N.Substring(N + 1))

        Dim Num As Integer = T1Num * T2Num
        Dim Dnm As Integer = T1Dnm * T2Dnm

        Dim i As Integer = GCD(Num, Dnm)
        Num \= i
        Dnm \= i

        Dim Nmr2 As String
        If Dnm = 1 Then
            Nmr2 = Num.ToString
        Else
            Nmr2 = Num.ToString & "/" & Dnm.ToString
        End If

        Dim Trm1 As String = VarTrim(T1)
        Dim Trm2 As String = VarTrim(T2)
        Dim Trm As String = Trm1 & Trm2

        ' A zero product drops its letters and becomes "+0".
        Mlt = If(Nmr2 = "0", "+0", SignAdd(Nmr2) & Trm)
        Mlt = InOrder(Mlt)
    End Function

    ''' <summary>
    ''' Tries every x from 1 to the larger absolute value and keeps the last common divisor, so the
    ''' cost grows with the numbers. One zero argument gives the other's absolute value, and two
    ''' zeros give 0.
    ''' </summary>
    Function GCD(ByVal N1 As Integer, ByVal N2 As Integer) As Integer
        N1 = Math.Abs(N1)
        N2 = Math.Abs(N2)

        Dim i As Integer, j As Integer

        If N1 > N2 Then
            j = N1
        Else
            j = N2
        End If

        For x As Integer = 1 To j
            If N1 Mod x = 0 And
                N2 Mod x = 0 Then
                i = x
            End If
        Next

        Return i
    End Function

    ''' <summary>
    ''' Uses a·b = GCD·LCM, written as i·(a/i)·(b/i): for 4 and 6, GCD 2 gives 2·2·3 = 12.
    ''' </summary>
    Function LCM(ByVal N1 As Integer, ByVal N2 As Integer) As Integer
        Dim _N1 As Integer = Math.Abs(N1)
        Dim _N2 As Integer = Math.Abs(N2)

        Dim i As Integer = GCD(_N1, _N2)

        LCM = i * (_N1 \ i) * (_N2 \ i)
    End Function

    ''' <summary>
    ''' Writes a coefficient as "numerator/denominator". Fractions pass through and whole numbers
    ''' get "/1". Decimals are scaled by a power of ten and reduced, so "+1.25" becomes 125/100 and
    ''' then "5/4".
    ''' </summary>
    Function CFract(ByVal N As String) As String
        If N.Contains("/") Then
            CFract = N
        Else
            If N.Contains(".") Then
                Dim _depth As Integer = DecimalDepth(N)

                Dim _numer As Integer = CInt(N.Replace(".", ""))
                Dim _denom As Integer = CInt(10 ^ _depth)

                Dim _Gcd As Integer = GCD(_numer, _denom)

                _numer \= _Gcd
                _denom \= _Gcd

                CFract = _numer.ToString & "/" & _denom.ToString

            Else
                CFract = N & "/1"

            End If
        End If
    End Function

    ''' <summary>
    ''' Counts the characters after the ".", giving 2 for "1.25" and 0 when there is no point.
    ''' </summary>
    Function DecimalDepth(ByVal N As String) As Integer
        Dim _pos As Integer = N.IndexOf(".")

        If _pos = -1 Then
            DecimalDepth = 0
        Else
            DecimalDepth = N.Length - _pos - 1
        End If
    End Function

    '******************************************************************************************************************
    '次数の高い順に並べる
    '******************************************************************************************************************
    Function DescendingOrder(ByVal Fm As String) As String

        ' Powers are expanded first so that a term's letter count equals its degree.
        Fm = BreakPwr(Fm)

        'Fmを項で分解
        Restore(Fm)
        ' Letters inside each term are sorted before the keys are built.
        TakeApart(Fm)

        Dim Dividing() As String = Element
        For i As Integer = 0 To Dividing.Length - 1
            Dividing(i) = InOrder(Dividing(i))
        Next

        Fm = ""
        For i As Integer = 0 To Dividing.Length - 1
            Fm &= Dividing(i)
        Next

        Dim Var = UsingVarChar(Fm)

        Restore(Fm)
        TakeApart(Fm)

        Dim Dividing2() As String = Element

        '各項に使われている文字数の多い順に並び替え
        Dim Count(Dividing2.Length - 1) As String
        Dim s1 As String

        ' Each key is the term's letter count followed by how often each variable appears, in
        ' alphabetical order. With x and y, "+3xxy" gets "321", "+1y" "101" and "+5" "000".
        For i As Integer = 0 To Dividing2.Length - 1
            s1 = VarTrim(Dividing2(i))
            Count(i) = s1.Length.ToString
            For j As Integer = 0 To Var.Length - 1
                Dim Num As Integer = 0
                For k As Integer = 0 To s1.Length - 1
                    Dim s2 As String = s1.Substring(k, 1)
                    If s2 = Var(j) Then
                        Num += 1
                    End If
                Next
                Count(i) &= Num.ToString
            Next
        Next

        ' Keys are compared as text, ranking by degree and then by each variable's count.
        ' Reversing both arrays puts the highest first, giving "+3xxy+1y+5".
        Array.Sort(Count, Dividing2)

        Array.Reverse(Count)
        Array.Reverse(Dividing2)

        DescendingOrder = ""
        For Each j In Dividing2
            DescendingOrder &= j
        Next

    End Function

    Function Make(ByVal Fm As String) As String
        ' Turns Restore's full form into display form. It drops unit coefficients and plus signs
        ' at the start or after "=". Runs of one letter then become a letter with a superscript,
        ' so "+1xxy=+2" becomes "x²y=2".
        Dim Var() As String = UsingVarChar(Fm)

        '係数が「1」のものを変形
        For Each y In Var
            Fm = Fm.Replace("-1" & y, "-" & y)         '「-1」を「-」に変える
            Fm = Fm.Replace("+1" & y, "+" & y)         '「+1」を「+」に変える
        Next

        Fm = Fm.Replace("-1(", "-(")
        Fm = Fm.Replace("+1(", "+(")     '「+1」を「+」に変える

        Fm = Fm.Replace("-1{", "-{")
        Fm = Fm.Replace("+1{", "+{")     '「+1」を「+」に変える

        'Fmが「+」で始まる場合はそれを削る
        If Fm.StartsWith("+") Then
            Fm = Fm.Substring(1)
        End If

        'イコール直後の符号を消す
        Dim i As Integer = Fm.IndexOf("=")

        ' Without "=", i is -1 and this test looks at the first character instead.
        If Fm.Substring(i + 1, 1) = "+" Then

            Fm = Fm.Substring(0, i + 1) & Fm.Substring(i + 2)
        End If

        ' The first term inside a bracket loses its sign and unit coefficient too, so "(+1x+3)"
        ' shows as "(x+3)".
        Fm = Fm.Replace("(+", "(")
        For Each y In Var
            Fm = Fm.Replace("(1" & y, "(" & y)
        Next

        Fm = Fm.Replace("(1(", "((")                 '「(1」を「(」に変える

        Dim s As String = ""
        i = 0
        Dim c As Integer = 0

        Do Until i = Fm.Length
            If Regex.IsMatch(Fm.Substring(i, 1), "[A-Za-z]") Then               'その変数がはじめに出てきたとき

                s = Fm.Substring(i, 1)
                c += 1                                  '変数の文字数をカウント
                'Fmの後に続く変数が同じであればその変数をカウントしていく
                Dim j As Integer = i + 1
                ' j runs to the end of this run of the same letter, so c becomes the run length.
                Do Until j = Fm.Length OrElse Fm.Substring(j, 1) <> s
                    c += 1
                    j += 1
                Loop

                If c > 1 Then
                    ' The run is cut to one letter plus Exp(c), and i then moves onto the
                    ' superscript, which is not a letter. Exp only has entries up to 9.
                    Fm = Fm.Substring(0, i + 1) & Exp(c) & Fm.Substring(i + c)
                End If
            End If
            c = 0
            s = ""
            i += 1
        Loop

        Make = Fm

    End Function

    ''' <summary>
    ''' Removes superscript powers 2 to 9, and a letter power is written out as repeated letters, so
    ''' "x³y" becomes "xxxy". Replace changes every copy of the matched text at once.
    ''' </summary>
    Function BreakPwr(ByVal Fm As String) As String
        For b As Integer = 2 To 9
            Do Until Not Fm.Contains(Exp(b))
                If Fm.Contains(Exp(b)) Then

                    Dim Pos As Integer = Fm.IndexOf(Exp(b))
                    If Regex.IsMatch(Fm.Substring(Pos - 1, 1), "[A-Za-z]") Then
                        Dim s1 As String = Fm.Substring(Pos - 1, 1)
                        Dim s2 As String = ""

                        For k As Integer = 1 To b
                            s2 &= s1
                        Next
                        Fm = Fm.Replace(s1 & Exp(b), s2)
                    ElseIf Fm.Substring(Pos - 1, 1) = ")" Or Fm.Substring(Pos - 1, 1) = "}" Then

                        ' The group copied runs from the nearest "(" before the ")", or "{" before
                        ' the "}". For example, "(x+1)³" becomes "(x+1)(x+1)(x+1)".
                        Dim _Pos As Integer = Fm.LastIndexOf(If(Fm.Substring(Pos - 1, 1) = ")", "(", "{"), Pos - 1)

                        Dim s1 As String = Fm.Substring(_Pos, Pos - _Pos)
                        Dim s2 As String = ""

                        For k As Integer = 1 To b
                            s2 &= s1
                        Next
                        Fm = Fm.Replace(s1 & Exp(b), s2)
                    ElseIf Regex.IsMatch(Fm.Substring(Pos - 1, 1), "[0-9]") Then
                        ' A number's power is worked out, so "3²" becomes "9".
                        Dim s1 As String = Regex.Match(Fm.Substring(0, Pos), "[0-9.]+$").Value
                        Fm = Fm.Substring(0, Pos - s1.Length) & (Val(s1) ^ b).ToString & Fm.Substring(Pos + 1)
                    Else
                        ' A power after any other character, such as a sign, has nothing to copy and is left as it is.
                        Exit Do
                    End If
                End If
            Loop
        Next
        Return Fm
    End Function

    ''' <summary>
    ''' Rebuilds a term as its signed coefficient followed by its letters in sorted order, so "3yx"
    ''' becomes "+3xy". Superscripts kept by VarTrim are sorted with the letters, so powers should
    ''' already be expanded.
    ''' </summary>
    Function InOrder(ByVal T As String) As String
        Dim N As String = CoTrim(T)    '係数
        Dim Var As String = VarTrim(T)

        Dim List As New List(Of String)()
        For Each Z As String In Var
            List.Add(Z)
        Next

        List.Sort()

        InOrder = ""
        For Each Letter As String In List
            InOrder &= Letter
        Next

        InOrder = N & InOrder

    End Function

    ''' <summary>
    ''' Returns a term's signed coefficient by supplying 1 for a bare letter and deleting letters:
    ''' "x" gives "+1", "-xy" gives "-1" and "3x" gives "+3". Superscripts are not deleted.
    ''' </summary>
    Function CoTrim(ByVal T As String) As String
        If Regex.IsMatch(T.Substring(0, 1), "[A-Za-zＡ-Ｚ]") Then
            T = "1" & T
        End If

        If T.StartsWith("-") AndAlso Regex.IsMatch(T.Substring(1, 1), "[A-Za-zＡ-Ｚ]") Then
            T = T.Replace("-", "-1")
        End If

        Dim re As Regex = New Regex("[A-Za-zＡ-Ｚ]")                       '「A-Za-zＡ-Ｚ」を削除
        T = re.Replace(T, "")

        CoTrim = SignAdd(T)
    End Function

    ''' <summary>
    ''' Keeps only ASCII letters and superscripts 2 to 9, which is the key for like terms. "+3x²y"
    ''' gives "x²y", and a constant gives an empty string.
    ''' </summary>
    Function VarTrim(ByVal Term As String) As String
        Dim re As Regex = New Regex("[^A-Za-z²³⁴⁵⁶⁷⁸⁹]")
        Term = re.Replace(Term, "")

        Return Term
    End Function

    Function SignAdd(ByVal N As String) As String
        SignAdd = N
        ' The Like pattern "[!-+]" matches one character that is neither "-" nor "+", so "+" is
        ' added only when no sign leads. An empty string does not match and stays empty.
        If Mid(N, 1, 1) Like "[!-+]" Then      '+記号追加
            SignAdd = "+" & N
        End If
    End Function


    ''' <summary>
    ''' Returns each distinct ASCII letter of Fm once, sorted, so "yx+x" gives "x" and "y".
    ''' </summary>
    Private Function UsingVarChar(ByVal Fm As String) As String()
        Dim Lst As New List(Of String)
        For Each y In Fm
            If Regex.IsMatch(y, "[A-Za-z]") Then
                Lst.Add(y)
            End If
        Next

        Lst = Lst.Distinct.ToList
        Lst.Sort()

        UsingVarChar = Lst.ToArray
    End Function


    Public Function IsMonomial(ByVal Fm As String) As Boolean
        If (Not Fm.StartsWith("+")) AndAlso (Not Fm.StartsWith("-")) Then Fm = "+" & Fm

        Dim reg As New Regex("[A-Za-z0-9./]")
        ' Only the signs of the terms should remain. For example, "-3x²y" leaves "-", while "x+1"
        ' leaves "++".
        Fm = reg.Replace(Fm, "")

        For i As Integer = 2 To 9
            Fm = Fm.Replace(Exp(i), "")
        Next

        ' Brackets and "=" are not removed, so "2(x+1)" leaves "+(+)" and is not treated as a
        ' monomial.
        If Fm = "+" Or Fm = "-" Then
            IsMonomial = True
        Else
            IsMonomial = False
        End If
    End Function

End Module
