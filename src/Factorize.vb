''' <summary>
''' Factorizes a polynomial given as text, step by step, and records each step as advice text in Adv
''' and the expected expression in RightAns, both indexed by the shared counter Nm. The constructor
''' runs Main. Main has GetCourse plan an ordered list of step names in Course, then carries them
''' out, passing the expression Fm and the common factor CF from step to step and joining them with
''' Connect. Helpers test the shape of the expression (IsFormulaStyle, GetMethod,
''' IsThereCommonFactor), reshape it (ArrangeToFormulaStyle, Remain, Div) and take square roots of
''' coefficient and letter strings (SQR, SQRI, SQRD, SQRF, SQRV). Once the constructor returns,
''' callers read the finished arrays and the help count through the three Result functions.
''' </summary>
Public Class Factorize
    ''' <summary>
    ''' Indexes 0 to 20, so there is room for 21 steps. Main shrinks the array with ReDim Preserve
    ''' so that its last slot holds the "end" marker.
    ''' </summary>
    Private RightAns(20) As String
    ''' <summary>
    ''' Every step routine writes Adv(Nm), and usually RightAns(Nm), for the current step and then
    ''' moves Nm on. Method_1 to Method_5 write only Adv(Nm) and leave the answer and the increment
    ''' to Main.
    ''' </summary>
    Private Nm As Integer
    Private Adv(20) As String
    ''' <summary>
    ''' Holds the signed common factor taken out so far. The value "+1" means none, and Connect then
    ''' writes no prefix.
    ''' </summary>
    Private CF As String = "+1"
    Private HelpTimes As Integer
    ''' <summary>
    ''' Holds the step names planned by GetCourse, in the order Main runs them.
    ''' </summary>
    Private Course As New List(Of String)
    ''' <summary>
    ''' All of the work happens here, so the Result functions return finished data straight after
    ''' construction.
    ''' </summary>
    Public Sub New(Fm As String)
        Main(Fm)
    End Sub
    ''' <summary>
    ''' Returns the array field itself, so a caller that changes the returned array changes this
    ''' object's data.
    ''' </summary>
    Public Function ResultAdv() As String()
        Return Adv
    End Function
    Public Function ResultRightAns() As String()
        Return RightAns
    End Function
    Public Function ResultHelpTimes() As Integer
        Return HelpTimes
    End Function
    Private Sub Main(Fm As String)
        Nm = 0
        Fm = MathFunction.BreakPwr(Fm)
        ' Fm is passed ByVal, so the planning rewrites only a copy. Main then applies each planned
        ' transformation again to its own Fm.
        GetCourse(Fm)
        For Each C In Course
            Select Case C
                Case "FactorByReplace"
                    ' FactorByReplace writes every one of its steps and moves Nm on by itself.
                    ' Exit For leaves the loop at once, which skips the shared answer recording
                    ' below.
                    FactorByReplace(Fm)
                    Exit For
                Case "GetCommonFactor"
                    Adv(Nm) = "共通因数でくくります。"
                    ' CF keeps the extracted factor for the later Connect calls, and Remain
                    ' divides each term by it.
                    CF = GetCommonFactor(Fm)
                    Fm = Remain(Fm, CF)
                Case "MustArrangeToFormulaStyle"
                    Adv(Nm) = MathFunction.Make(Fm) & "の変数を公式が使えるように整えます。"
                    ' Adv is built from the expression before it is rearranged, so the message
                    ' names the form the user started from.
                    Fm = ArrangeToFormulaStyle(Fm)
                Case "Method1"
                    ' Each Method routine overwrites Adv(Nm) with its formula text and replaces Fm
                    ' with the bracketed factors. RightAns(Nm) is then built below.
                    Method_1(Fm)
                Case "Method2"
                    Method_2(Fm)
                Case "Method3"
                    Method_3(Fm)
                Case "Method4"
                    Method_4(Fm)
                Case "Method5"
                    Method_5(Fm)
                Case "DistributiveLaw"
                    InstructDistributiveLaw(Fm)
                Case "CannotFactor"
                    ' GetCourse reduces the course to this single entry when factoring fails, so
                    ' this branch is taken on the first pass through the loop.
                    GoTo CannotFactor
            End Select
            ' Joins the current factor with the current expression. When CF is still "+1", the
            ' expression is written alone.
            RightAns(Nm) = Connect(CF, Fm)
            Nm += 1
        Next C
        Adv(Nm) = "因数分解完了！"
        ' ReDim Preserve cuts both arrays to Nm+1 slots, so their last index is the "end" entry.
        RightAns(Nm) = "end"
        ReDim Preserve Adv(Nm), RightAns(Nm)
        HelpTimes = 0
        ' Slots that were never assigned hold Nothing, which VB treats as equal to "", so they are
        ' not counted. Counting stops at the "end" marker.
        For i13 As Integer = 0 To Nm
            If RightAns(i13) = "end" Then
                Exit For
            ElseIf RightAns(i13) = "" Then

            Else
                HelpTimes += 1
            End If
        Next i13
        ' Halves the count with integer division. For example, 5 filled answers give 5 \ 2 = 2.
        HelpTimes = HelpTimes \ 2
        Exit Sub
CannotFactor:
        ' When factoring fails, both arrays shrink to one entry each and HelpTimes keeps its
        ' default of 0.
        Adv(0) = "因数分解はできません！"
        RightAns(0) = "end"
        ReDim Preserve Adv(0), RightAns(0)
    End Sub
    ''' <summary>
    ''' Plans the steps without writing Adv or RightAns. "Start" acts as a sentinel so that
    ''' Course.Last always has a value. Fm1 keeps the original text for the fallback to the
    ''' distributive law.
    ''' </summary>
    Private Sub GetCourse(Fm As String)
        Dim Fm1 As String = Fm
        Course.Add("Start")
        If Fm.Contains("(") Then
            Dim BraCount As Integer = 0
            For Each c In Fm
                If c = "(" Then
                    BraCount += 1
                End If
            Next c
            Course.Add("FactorByReplace")
            ' Takes the first "(" and the first ")" after it. Replace changes every identical copy
            ' of that group, so (a+b)x+(a+b)y becomes Xx+Xy. That form has no "(" left and
            ' BraCount is 2, so substitution stays in the plan.
            Dim a As Integer = Fm.IndexOf("(")
            Dim b As Integer = Fm.IndexOf(")", a)
            Dim FormerStr As String = Fm.Substring(a, b - a + 1)
            Fm = Fm.Replace(FormerStr, "X")
            ' A second, different bracket group becomes Y. The check below then drops substitution
            ' for it.
            If Fm.Contains("(") Then
                a = Fm.IndexOf("(")
                b = Fm.IndexOf(")")
                FormerStr = Fm.Substring(a, b - a + 1)
                Fm = Fm.Replace(FormerStr, "Y")
            End If
            ' A single bracket group, or two different groups, sends the plan to expanding the
            ' original text instead of substituting. Bracket and CombineLikeTerms are called for
            ' their effect on Fm, and their results are not assigned.
            If BraCount = 1 Or Fm.Contains("Y") Then
                Course.Remove("FactorByReplace")
                Course.Add("DistributiveLaw")
                Fm = Fm1
                MathFunction.Bracket(Fm)
                MathFunction.CombineLikeTerms(Fm)
            End If
            If Course.Last = "FactorByReplace" Then
                ' The substituted form is worth keeping if it fits a formula or has a common
                ' factor other than -1, unless it has a formula's shape that no formula factors.
                ' The course then ends with FactorByReplace, and GetCourse returns through
                ' TrimCourse.
                If IsFormulaStyle(Fm) = True Or (IsThereCommonFactor(Fm) And GetCommonFactor(Fm) <> "-1") Then
                    ' For the formula case, GetMethod is given the arranged form because it reads
                    ' the coefficients by position.
                    If Not IsFormulaStyle(Fm) OrElse GetMethod(ArrangeToFormulaStyle(Fm)) <> "Non" Then GoTo TrimCourse
                End If
            End If
        End If
        If IsFormulaStyle(Fm) Then
            ' The terms already fit a formula but are out of order, so an arranging step is
            ' planned and Fm is arranged for the checks that follow.
            If MustArrangeToFormulaStyle(Fm) Then
                Course.Add("MustArrangeToFormulaStyle")
                Fm = ArrangeToFormulaStyle(Fm)
            End If
        End If
        Dim CF1 As String = "+1"
        If IsThereCommonFactor(Fm) Then
            ' CF1 records the planned factor so that a lone -1 can be rejected further down.
            Course.Add("GetCommonFactor")
            CF1 = GetCommonFactor(Fm)
            Fm = Remain(Fm, CF1)
        End If
        If IsFormulaStyle(Fm) Then
            Dim Method1 As String = GetMethod(Fm)
            ' GetMethod can answer "Non", which gives "MethodNon". That entry is replaced below.
            Course.Add("Method" & Method1)
        End If
        ' Nothing was added after the sentinel, so no step applies.
        If Course.Last = "Start" Then
            Course.Add("CannotFactor")
        Else
            If Course.Last = "MethodNon" Then
                Course.Remove("MethodNon")
                Course.Add("CannotFactor")
            Else
                ' Substitution was planned but led to no formula. The plan falls back to expanding
                ' the original text, then to a common factor, then to a formula. The method is
                ' kept only when it is not "Non", and the arranging step is added only together
                ' with it.
                If Course.Last = "FactorByReplace" Then
                    Course.Remove("FactorByReplace")
                    Course.Add("DistributiveLaw")
                    Fm = Fm1
                    MathFunction.Bracket(Fm)
                    MathFunction.CombineLikeTerms(Fm)
                    If IsThereCommonFactor(Fm) Then
                        Course.Add("GetCommonFactor")
                        CF1 = GetCommonFactor(Fm)
                    End If
                    If IsFormulaStyle(Fm) Then
                        Dim Arrange As Boolean = MustArrangeToFormulaStyle(Fm)
                        Fm = ArrangeToFormulaStyle(Fm)
                        Dim Method2 As String = GetMethod(Fm)
                        If Method2 <> "Non" Then
                            If Arrange Then Course.Add("MustArrangeToFormulaStyle")
                            Course.Add("Method" & Method2)
                        End If
                    End If
                End If
                ' Expanding alone, with nothing to factor afterward, does not count as factoring.
                If Course.Last = "DistributiveLaw" Then
                    Course.Remove("DistributiveLaw")
                    Course.Add("CannotFactor")
                End If
                ' A common factor of exactly -1, with nothing after it, does not count as
                ' factoring either. For example, a first term of -x with coefficient GCD 1 gives
                ' "-1".
                If Course.Last = "GetCommonFactor" And CF1 = "-1" Then
                    Course.Remove("GetCommonFactor")
                    Course.Add("CannotFactor")
                End If
            End If
        End If
TrimCourse:
        ' CannotFactor replaces the whole plan. Otherwise only the sentinel is removed, so Main
        ' sees only step names it can run.
        If Course.Last = "CannotFactor" Then
            Course.Clear()
            Course.Add("CannotFactor")
        Else
            Course.Remove("Start")
        End If
    End Sub
    ''' <summary>
    ''' Carries out the substitution course from start to finish. It substitutes the bracket,
    ''' arranges the terms, takes out a common factor, applies a formula and substitutes back,
    ''' writing each step's Adv and RightAns. It updates the shared CF as it goes.
    ''' </summary>
    Private Sub FactorByReplace(ByRef Fm As String)
        Dim a As Integer = Fm.IndexOf("(")
        Dim b As Integer = Fm.IndexOf(")", a)
        Dim FormerStr As String = Fm.Substring(a, b - a + 1)
        ' LargeVar picks the capital letter from the lowercase letters inside the bracket.
        Dim NewStr As String = LargeVar(FormerStr)
        Fm = Fm.Replace(FormerStr, NewStr)
        ' Substring removes the outer brackets so that the message shows only the inner
        ' expression.
        Adv(Nm) = FormerStr.Substring(1, FormerStr.Length - 2) & "を" & NewStr & "と置いて式を作ります。"
        RightAns(Nm) = MathFunction.Make(Fm)
        Nm += 1
        If IsFormulaStyle(Fm) Then
#Region "並べ替えの時だけ使う"
            If MustArrangeToFormulaStyle(Fm) Then
                Dim Fm2 As String = Fm
                MathFunction.Restore(Fm2)
                MathFunction.TakeApart(Fm2)
                With MathFunction.Element
                    ' Two terms and three terms get different advice about reordering.
                    If .Length = 2 Then
                        Adv(Nm) = "公式が使えるように項を並べ替えます。"
                    ElseIf .Length = 3 Then
                        Adv(Nm) = "２乗の項に着目して変数を並べ替えます。"
                    End If
                End With
                Fm = ArrangeToFormulaStyle(Fm)
                RightAns(Nm) = MathFunction.Make(Fm)
                Nm += 1
            End If
#End Region
        End If
        If IsThereCommonFactor(Fm) Then
            Adv(Nm) = "共通因数でくくります。"
            CF = GetCommonFactor(Fm)
            Fm = Remain(Fm, CF)
            RightAns(Nm) = Connect(CF, Fm)
            Nm += 1
        End If
        If IsFormulaStyle(Fm) Then
            Dim MethodNum As String = GetMethod(Fm)
            ' When a formula matches, the Method routine called below replaces this generic
            ' message with its own formula text.
            Adv(Nm) = "公式" & MethodNum.ToUpper & "で因数分解します。"
            Select Case MethodNum
                Case "1"
                    Method_1(Fm)
                Case "2"
                    Method_2(Fm)
                Case "3"
                    Method_3(Fm)
                Case "4"
                    Method_4(Fm)
                Case "5"
                    Method_5(Fm)
            End Select
            Fm = MathFunction.Make(Fm)
            RightAns(Nm) = Connect(CF, Fm)
            Nm += 1
        End If
        ' This branch covers the case where the extracted factor, as rendered by Make, is exactly
        ' the substituted letter. Putting the bracket back then turns that factor into FormerStr
        ' itself. For example, Xx+Xy becomes (a+b) joined with x+y.
        If MathFunction.Make(CF) = NewStr Then
            Adv(Nm) = NewStr & "を元に戻します。"
            Fm = Fm.Replace(NewStr, FormerStr)
            MathFunction.Bracket(Fm)
            MathFunction.CombineLikeTerms(Fm)
            RightAns(Nm) = Connect(FormerStr, Fm)
            Nm += 1
        Else
            Adv(Nm) = NewStr & "を元に戻します。中括弧「{}」が必要です。"
            ' The letter is inside the factored brackets, so the existing parentheses become
            ' braces before the bracket text goes back in. This keeps the two levels of grouping
            ' apart.
            Fm = Fm.Replace("(", "{")
            Fm = Fm.Replace(")", "}")
            Fm = Fm.Replace(NewStr, FormerStr)
            RightAns(Nm) = Connect(CF, Fm)
            Nm += 1
            Dim BraCount As Integer = 0
            For Each c In Fm
                If c = "{" Then
                    BraCount += 1
                End If
            Next c
            Adv(Nm) = "括弧をはずして整理します。"
            ' A single brace group has the form {…}². Substring(1, Length-3) drops the leading "{"
            ' and the trailing "}²", which together are three characters.
            If BraCount = 1 Then
                Dim P As String = Fm.Substring(1, Fm.Length - 3)
                MathFunction.Bracket(P)
                MathFunction.CombineLikeTerms(P)
                Dim Q As String = P
                Dim ch As String = CF
                If IsThereCommonFactor(P) Then
                    Dim F As String = GetCommonFactor(P)
                    ' Mlt is applied twice because a factor taken out of a squared group comes out
                    ' squared. If P is 2x+2, then F is 2 and CF is multiplied by 4.
                    CF = MathFunction.Mlt(CF, F)
                    CF = MathFunction.Mlt(CF, F)
                    P = Remain(P, F)
                End If
                ' Q is the expanded group before extraction. When extraction changed it, an extra
                ' step first shows that square under the earlier factor ch.
                If Q <> P Then
                    Fm = "(" & MathFunction.Make(Q) & ")²"
                    RightAns(Nm) = Connect(ch, Fm)
                    Nm += 1
                    If ch = "+1" Then
                        Adv(Nm) = "括弧内の式の共通因数を括弧の外に出します。２乗しているので注意してください。"
                    Else
                        Adv(Nm) = "括弧内の式の共通因数を今ある共通因数にかけます。２乗しているので注意してください。"
                    End If
                End If
                Fm = "(" & MathFunction.Make(P) & ")²"
                RightAns(Nm) = Connect(CF, Fm)
                Nm += 1
            Else
                ' For two groups, "}{" marks where they meet. In {x+1}{y}, a is 4, so P =
                ' Substring(1, 3) = x+1 and Q = Substring(6, 8-7) = y.
                a = Fm.IndexOf("}{")
                Dim P As String = Fm.Substring(1, a - 1)
                Dim Q As String = Fm.Substring(a + 2, Fm.Length - (a + 3))
                ' R and S keep the unexpanded group texts for the advice messages.
                Dim R As String = P
                Dim S As String = Q
                MathFunction.Bracket(P)
                MathFunction.CombineLikeTerms(P)
                MathFunction.Bracket(Q)
                MathFunction.CombineLikeTerms(Q)
                Fm = "(" & MathFunction.Make(P) & ")(" & MathFunction.Make(Q) & ")"
                RightAns(Nm) = Connect(CF, Fm)
                Nm += 1
                ' A one-term group is multiplied into CF, and the other group may still give up a
                ' common factor. The += appends to the slot, which starts as Nothing.
                If MathFunction.IsMonomial(P) Then
                    If CF = "+1" Then
                        Adv(Nm) += MathFunction.Make(R) & "が単項式になるので、後ろにあるのなら前に持って行きます。"
                    Else
                        Adv(Nm) += MathFunction.Make(R) & "が単項式なので今ある共通因数にかけます。"
                    End If
                    CF = MathFunction.Mlt(CF, P)
                    RightAns(Nm) = Connect(CF, Q)
                    Nm += 1
                    If IsThereCommonFactor(Q) Then
                        Adv(Nm) = MathFunction.Make(Q) & "の共通因数を今ある共通因数にかけます。"
                        Dim F As String = GetCommonFactor(Q)
                        CF = MathFunction.Mlt(CF, F)
                        Fm = Remain(Q, F)
                        RightAns(Nm) = Connect(CF, Fm)
                        Nm += 1
                    Else
                        Fm = Q
                    End If
                End If
                If MathFunction.IsMonomial(Q) Then
                    If CF = "+1" Then
                        Adv(Nm) += MathFunction.Make(S) & "が単項式になるので、後ろにあるのなら前に持って行きます。"
                    Else
                        Adv(Nm) += MathFunction.Make(S) & "が単項式なので今ある共通因数にかけます。"
                    End If
                    CF = MathFunction.Mlt(CF, Q)
                    RightAns(Nm) = Connect(CF, P)
                    Nm += 1
                    If IsThereCommonFactor(P) Then
                        Adv(Nm) = MathFunction.Make(P) & "の共通因数を今ある共通因数にかけます。"
                        Dim F As String = GetCommonFactor(P)
                        CF = MathFunction.Mlt(CF, F)
                        Fm = Remain(P, F)
                        RightAns(Nm) = Connect(CF, Fm)
                        Nm += 1
                    Else
                        Fm = P
                    End If
                End If
                ' When neither group has one term, the common factor of each group is folded into
                ' CF. The unextracted product is recorded first, and ch remembers whether a factor
                ' existed before.
                If Not MathFunction.IsMonomial(P) And Not MathFunction.IsMonomial(Q) Then
                    If IsThereCommonFactor(P) Or IsThereCommonFactor(Q) Then
                        RightAns(Nm) = Connect(CF, "(" & P & ")(" & Q & ")")
                        Nm += 1
                        R = P
                        S = Q
                        Dim ch As String = CF
                        If IsThereCommonFactor(P) Then
                            Dim F As String = GetCommonFactor(P)
                            CF = MathFunction.Mlt(CF, F)
                            P = Remain(P, F)
                        End If
                        If IsThereCommonFactor(Q) Then
                            Dim F As String = GetCommonFactor(Q)
                            CF = MathFunction.Mlt(CF, F)
                            Q = Remain(Q, F)
                        End If
                        If R <> P Or S <> Q Then
                            If ch = "+1" Then
                                Adv(Nm) = "括弧内の式の共通因数を括弧の外に出します。"
                            Else
                                Adv(Nm) = "括弧内の式の共通因数を今ある共通因数にかけます。"
                            End If
                        End If
                        Fm = "(" & MathFunction.Make(P) & ")(" & MathFunction.Make(Q) & ")"
                        RightAns(Nm) = Connect(CF, Fm)
                        Nm += 1
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Arranging is needed exactly when the rendering of the arranged form differs from the
    ''' rendering of the input.
    ''' </summary>
    Private Function MustArrangeToFormulaStyle(Fm As String) As Boolean
        Dim Old As String = MathFunction.Make(Fm)
        Fm = ArrangeToFormulaStyle(Fm)
        Fm = MathFunction.Make(Fm)
        If Old <> Fm Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Takes out the common factor, reorders the terms, and multiplies each term back by CF. LV
    ''' holds the distinct letters in sorted order, and LV(0) is the letter whose square should
    ''' lead.
    ''' </summary>
    Private Function ArrangeToFormulaStyle(Fm As String) As String
        Dim CF As String = GetCommonFactor(Fm)
        Fm = Remain(Fm, CF)
        Dim LV As New List(Of String)
        For Each c In Fm
            If Text.RegularExpressions.Regex.IsMatch(c, ("[A-Za-z]")) Then
                LV.Add(c)
            End If
        Next c
        LV = LV.Distinct().ToList()
        LV.Sort()
        Fm = MathFunction.BreakPwr(Fm)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Select Case Elm.Length
            Case 2
                ' A negative CF comes from a negative first term. Swapping puts the second term
                ' first.
                If CF.StartsWith("-") Then
                    Dim t1 As String = Elm(0)
                    Elm(0) = Elm(1)
                    Elm(1) = t1
                End If
            Case 3
                Dim Ord(2) As Integer
                Dim i18 As Integer = 0
                For Each c In Elm.ToList
                    ' Sort keys are 1 for a square that contains the first letter, 3 for a square
                    ' without it or a constant, and 2 for the rest. Array.Sort(Ord, Elm) then
                    ' orders the terms as square, middle term, last term.
                    If SQRV(MathFunction.VarTrim(c)) <> "" And c.Contains(LV.Item(0)) Then
                        Ord(i18) = 1
                    ElseIf SQRV(MathFunction.VarTrim(c)) <> "" And Not c.Contains(LV.Item(0)) Or MathFunction.VarTrim(c) = "" Then
                        Ord(i18) = 3
                    Else
                        Ord(i18) = 2
                    End If
                    i18 += 1
                Next c
                Array.Sort(Ord, Elm)
        End Select
        Fm = ""
        For Each i In Elm.ToList()
            Fm += MathFunction.Mlt(i, CF)
        Next i
        Return Fm
    End Function
    ''' <summary>
    ''' Checks, once the common factor is removed, whether the terms have a formula's shape. Two
    ''' terms must both be squares in their letters, or one must be a constant and the other a
    ''' square. SQRV returns "" both for a constant and for a non-square, so constants are detected
    ''' by an empty VarTrim instead.
    ''' </summary>
    Private Function IsFormulaStyle(Fm As String) As Boolean
        Fm = MathFunction.BreakPwr(Fm)
        Dim CF As String = GetCommonFactor(Fm)
        Fm = Remain(Fm, CF)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Select Case Elm.Length
            Case 2
                If (SQRV(MathFunction.VarTrim(Elm(0))) <> "" And SQRV(MathFunction.VarTrim(Elm(1))) <> "") Or (MathFunction.VarTrim(Elm(0)) = "" And SQRV(MathFunction.VarTrim(Elm(1))) <> "") Or (SQRV(MathFunction.VarTrim(Elm(0))) <> "" And MathFunction.VarTrim(Elm(1)) = "") Then
                    Return True
                End If
            Case 3
                ' Tries every ordered choice of three different terms. The pattern is square,
                ' middle, square, where the middle term's letters equal the two roots together, or
                ' square, same letters as the root, constant. With letter strings xx, xy and yy,
                ' the roots are x and y, and xy matches.
                For Each Comp In Elm.ToList
                    For Each Comp1 In Elm.ToList
                        For Each Comp2 In Elm.ToList
                            If Comp <> Comp1 And Comp1 <> Comp2 And Comp2 <> Comp Then
                                Dim SQRVComp As String = SQRV(MathFunction.VarTrim(Comp))
                                Dim SQRVComp1 As String = SQRV(MathFunction.VarTrim(Comp1))
                                Dim SQRVComp2 As String = SQRV(MathFunction.VarTrim(Comp2))
                                If (SQRVComp <> "" And SameVars(MathFunction.VarTrim(Comp1), SQRVComp & SQRVComp2) And SQRVComp2 <> "") Or (SQRVComp <> "" And SameVars(MathFunction.VarTrim(Comp1), SQRVComp) And MathFunction.VarTrim(Comp2) = "") Then
                                    Return True
                                End If
                            End If
                        Next Comp2
                    Next Comp1
                Next Comp
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Compares the two strings as sorted multisets of characters, so yx and xy are equal but xy
    ''' and xxy are not.
    ''' </summary>
    Private Function SameVars(V1 As String, V2 As String) As Boolean
        Dim Vars1 As New List(Of String)
        For Each Var In V1
            Vars1.Add(Var)
        Next Var
        Vars1.Sort()
        V1 = ""
        For Each VAR1 In Vars1
            V1 += VAR1
        Next VAR1
        Dim Vars2 As New List(Of String)
        For Each Var In V2
            Vars2.Add(Var)
        Next Var
        Vars2.Sort()
        V2 = ""
        For Each VAR2 In Vars2
            V2 += VAR2
        Next VAR2
        If V1 = V2 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Searches i22 over the nonzero values from -|LCo| to |LCo|, with i23 = LCo \ i22. The product
    ''' check discards quotients that integer division truncated. For x²+5x+6, tF is 1 and the first
    ''' match is i22=2, i23=3, giving the factors x+2 and x+3.
    ''' </summary>
    Private Sub Method_1(ByRef Fm As String)
        Adv(Nm) = "公式１で因数分解します。" & vbCr & "　公式１　x²+(a+b)x+ab=(x+a)(x+b)"
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Dim FCo As Integer = MathFunction.CoTrim(Elm(0))
        Dim MCo As Integer = MathFunction.CoTrim(Elm(1))
        Dim LCo As Integer = MathFunction.CoTrim(Elm(2))
        Dim tF As Integer = SQRI(FCo)
        Dim i22 As Integer
        Dim i23 As Integer
        Dim HakkenB As Boolean
        For i22 = -Math.Abs(LCo) To Math.Abs(LCo)
            If i22 <> 0 Then
                i23 = LCo \ i22
                If MCo = tF * (i22 + i23) And LCo = i22 * i23 Then
                    HakkenB = True
                    Exit For
                End If
            End If
        Next i22
        Dim VF As String = SQRV(MathFunction.VarTrim(Elm(0)))
        Dim VL As String = SQRV(MathFunction.VarTrim(Elm(2)))
        Fm = "(" & tF.ToString & VF & MathFunction.SignAdd(i22.ToString) & VL & ")(" & tF.ToString & VF & MathFunction.SignAdd(i23.ToString) & VL & ")"
    End Sub
    Private Sub Method_2(ByRef Fm As String)
        Adv(Nm) = "公式２で因数分解します。" & vbCr & "　公式２　x²+2ax+a²=(x+a)²"
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        ' Substring(1) drops the sign character of the term before SQR takes its root.
        Dim F As String = SQR(Elm(0).Substring(1))
        Dim L As String = SQR(Elm(2).Substring(1))
        Fm = "(" & F & "+" & L & ")²"
    End Sub
    Private Sub Method_3(ByRef Fm As String)
        Adv(Nm) = "公式３で因数分解します。" & vbCr & "　公式３　x²-2ax+a²=(x-a)²"
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Dim F As String = SQR(Elm(0).Substring(1))
        Dim L As String = SQR(Elm(2).Substring(1))
        Fm = "(" & F & "-" & L & ")²"
    End Sub
    Private Sub Method_4(ByRef Fm As String)
        Adv(Nm) = "公式４で因数分解します。" & vbCr & "　公式４　x²-a²=(x+a)(x-a)"
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        ' The second term's sign is dropped, so for 4x²-9 the roots are 2x and 3.
        Dim F As String = SQR(Elm(0).Substring(1))
        Dim L As String = SQR(Elm(1).Substring(1))
        Fm = "(" & F & "+" & L & ")(" & F & "-" & L & ")"
    End Sub
    ''' <summary>
    ''' Looks for a·c = FCo, a·d + b·c = MCo and b·d = LCo, with a = i24, c = FCo \ i24, b = i26 and
    ''' d = LCo \ i26. For 2x²+7x+3, the search reaches a=1, c=2, b=3, d=1, giving (1x+3)(2x+1).
    ''' </summary>
    Private Sub Method_5(ByRef Fm As String)
        Adv(Nm) = "タスキ掛けで因数分解します。" & vbCr & "　acx²+(ad+bc)x+bd=(ax+b)(cx+d)"
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Dim FCo As Integer = MathFunction.CoTrim(Elm(0))
        Dim MCo As Integer = MathFunction.CoTrim(Elm(1))
        Dim LCo As Integer = MathFunction.CoTrim(Elm(2))
        Dim i24, i25, i26, i27 As Integer
        Dim HakkenB As Boolean = False
        For i24 = 1 To FCo
            i25 = FCo \ i24
            For i26 = -Math.Abs(LCo) To Math.Abs(LCo)
                If i26 <> 0 Then
                    i27 = LCo \ i26
                    If i24 * i25 = FCo And i24 * i27 + i26 * i25 = MCo And i26 * i27 = LCo Then
                        HakkenB = True
                        ' This exit leaves only the inner loop. HakkenB then stops the outer loop.
                        Exit For
                    End If
                End If
            Next i26
            If HakkenB Then
                Exit For
            End If
        Next i24
        If HakkenB Then

            Dim VF As String = SQRV(MathFunction.VarTrim(Elm(0)))
            Dim VL As String = SQRV(MathFunction.VarTrim(Elm(2)))
            Fm = "(" & i24.ToString & VF & MathFunction.SignAdd(i26.ToString) & VL & ")(" & i25.ToString & VF & MathFunction.SignAdd(i27.ToString) & VL & ")"
        End If
    End Sub
    ''' <summary>
    ''' Expands the brackets and combines like terms. Main records the answer afterward.
    ''' </summary>
    Private Sub InstructDistributiveLaw(ByRef Fm As String)
        MathFunction.Bracket(Fm)
        MathFunction.CombineLikeTerms(Fm)
        Adv(Nm) = "括弧をはずして同類項をまとめます。"
    End Sub
    ''' <summary>
    ''' Chooses the formula from the coefficients, read by position, so the terms must already be
    ''' arranged. For two terms, -4·FCo·LCo must be a perfect square: x²-9 gives 36, which is method
    ''' 4.
    ''' </summary>
    Private Function GetMethod(Fm As String) As String
        Dim MethodNum As String = ""
        Fm = MathFunction.BreakPwr(Fm)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Select Case Elm.Length
            Case 2
                Dim FCo As Integer = MathFunction.CoTrim(Elm(0))
                Dim LCo As Integer = MathFunction.CoTrim(Elm(1))
                Dim Discriminant As Integer = -4 * FCo * LCo
                If IsSquareNumber(Discriminant) Then
                    MethodNum = "4"
                Else
                    MethodNum = "Non"
                End If
            Case 3
                Dim FCo As Integer = MathFunction.CoTrim(Elm(0))
                Dim MCo As Integer = MathFunction.CoTrim(Elm(1))
                Dim LCo As Integer = MathFunction.CoTrim(Elm(2))
                ' For three terms, a discriminant of 0 means a perfect square, and the sign of the
                ' middle coefficient chooses method 2 or 3. A positive square discriminant chooses
                ' method 1 when CanFactorByMethod1 allows it, and method 5 otherwise. For x²+5x+6
                ' the discriminant is 1.
                Dim Discriminant As Integer = MCo ^ 2 - 4 * FCo * LCo
                Select Case Discriminant
                    Case = 0
                        If MCo > 0 Then
                            MethodNum = "2"
                        Else
                            MethodNum = "3"
                        End If
                    Case > 0
                        If IsSquareNumber(Discriminant) Then
                            If CanFactorByMethod1(Fm) Then
                                MethodNum = "1"
                            Else
                                MethodNum = "5"
                            End If
                        Else
                            MethodNum = "Non"
                        End If
                    Case < 0
                        MethodNum = "Non"
                End Select
        End Select
        Return MethodNum
    End Function
    ''' <summary>
    ''' Negative numbers and 0 give False, because the loop from 1 to 0 does not run. For 36, i1 is
    ''' 6 and the match is found.
    ''' </summary>
    Private Function IsSquareNumber(N As Integer) As Boolean
        Dim Kekka As Boolean = False
        If N < 0 Then
        Else
            Dim i1 As Integer = Math.Sqrt(N)
            For i2 As Integer = 1 To i1
                If i2 * i2 = N Then
                    Kekka = True
                    Exit For
                End If
            Next i2
        End If
        Return Kekka
    End Function
    ''' <summary>
    ''' Method 1 needs an integer square root of the leading coefficient. For 2x²+7x+3, SQRI("2") is
    ''' "", so the answer is False and GetMethod falls back to method 5. Here only the sum condition
    ''' tF·(i21+i22) = MCo is tested.
    ''' </summary>
    Private Function CanFactorByMethod1(Fm As String) As Boolean
        Fm = MathFunction.BreakPwr(Fm)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Dim FCo As Integer = MathFunction.CoTrim(Elm(0))
        Dim MCo As Integer = MathFunction.CoTrim(Elm(1))
        Dim LCo As Integer = MathFunction.CoTrim(Elm(2))
        If SQRI(FCo) = "" Then
            Return False
        Else
            Dim tF As Integer = SQRI(FCo)
            Dim i21 As Integer
            Dim i22 As Integer
            Dim HakkenB As Boolean
            For i21 = -Math.Abs(LCo) To Math.Abs(LCo)
                If i21 <> 0 Then
                    i22 = LCo \ i21
                    If MCo = tF * (i21 + i22) Then
                        HakkenB = True
                        Exit For
                    End If
                End If
            Next i21
            If HakkenB Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' The sign comes from the first term, and the number is the GCD of all coefficients. Each
    ''' letter of the first term that appears in every term is appended and divided out of every
    ''' term, so repeated letters can be counted more than once. If the terms read +2xx and +4x, the
    ''' result is +2x.
    ''' </summary>
    Private Function GetCommonFactor(Fm As String) As String
        Fm = MathFunction.BreakPwr(Fm)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        Dim CoGCD As Integer = MathFunction.CoTrim(Elm(0))
        Dim CoSign As String = Elm(0).Substring(0, 1)
        For Each i As String In Elm.ToList()
            CoGCD = MathFunction.GCD(CoGCD, MathFunction.CoTrim(i))
        Next i
        Dim CoCF As String = CoSign & CoGCD.ToString
        Dim VarCF As String = ""
        Dim VarGCD As String = MathFunction.VarTrim(Elm(0))
        For Each j As Char In VarGCD
            Dim InEveryTerm As Integer = 0
            For i19 As Integer = 0 To Elm.Length - 1
                If Elm(i19).Contains(j) Then
                    InEveryTerm += 1
                End If
            Next i19
            If InEveryTerm = Elm.Length Then
                VarCF += j
                For i20 As Integer = 0 To Elm.Length - 1
                    Elm(i20) = Div(Elm(i20), j)
                Next i20
            End If
        Next j
        Return CoCF & VarCF
    End Function
    ''' <summary>
    ''' Any factor other than exactly "+1", including "-1", counts as a common factor.
    ''' </summary>
    Private Function IsThereCommonFactor(Fm As String) As Boolean
        Dim CF As String = GetCommonFactor(Fm)
        If CF = "+1" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Divides each term by the factor with Div and joins the quotients back into one expression.
    ''' </summary>
    Private Function Remain(Fm As String, CommonFactor As String) As String
        Fm = MathFunction.BreakPwr(Fm)
        MathFunction.Restore(Fm)
        MathFunction.TakeApart(Fm)
        Dim Elm() As String = MathFunction.Element
        For i As Integer = 0 To Elm.Length - 1
            Elm(i) = Div(Elm(i), CommonFactor)
        Next i
        Fm = ""
        For Each i In Elm.ToList()
            Fm += i
        Next i
        Return Fm
    End Function
    ''' <summary>
    ''' Divides the coefficients with integer division and removes one copy of each of TermB's
    ''' letters from TermA's letters. For example, xxy divided by x leaves xy.
    ''' </summary>
    Private Function Div(TermA As String, TermB As String) As String
        Dim Co As String = (CInt(MathFunction.CoTrim(TermA)) \ CInt(MathFunction.CoTrim(TermB))).ToString
        Dim VarA As String = MathFunction.VarTrim(TermA)
        Dim VarB As String = MathFunction.VarTrim(TermB)
        For Each i As Char In VarB
            If VarA.Contains(i) Then
                Dim j As Integer = VarA.IndexOf(i)
                If j = 0 Then
                    VarA = VarA.Substring(1)
                Else
                    VarA = VarA.Substring(0, j) & VarA.Substring(j + 1)
                End If
            End If
        Next i
        Return MathFunction.SignAdd(Co & VarA)
    End Function
    Private Function LargeVar(Fm As String) As String
        Dim VS As New List(Of String)
        For Each c In Fm
            ' Only lowercase letters are collected, and duplicates are removed and sorted before
            ' the letter is chosen.
            If Text.RegularExpressions.Regex.IsMatch(c, ("[a-z]")) Then
                VS.Add(c)
            End If
        Next c
        VS = VS.Distinct().ToList()
        VS.Sort()
        Dim VSS As String = ""
        For Each VAR1 In VS
            VSS += VAR1
        Next VAR1
        Dim Kekka = ""
        ' A bracket in x alone becomes X, one in a alone becomes A, and one in another letter
        ' alone becomes X. With several letters, A is used when x is among them and X otherwise.
        If VSS.Length = 1 Then
            If VSS = "x" Then
                Kekka = "X"
            ElseIf VSS = "a" Then
                Kekka = "A"
            Else
                Kekka = "X"
            End If
        Else
            If VSS.Contains("x") Then
                Kekka = "A"
            Else
                Kekka = "X"
            End If
        End If
        Return Kekka
    End Function
    ''' <summary>
    ''' A leading "-" gives "", since such a term has no real root. The coefficient goes to SQRI,
    ''' SQRF or SQRD depending on whether it contains "/" or "."; the letters go to SQRV. Any
    ''' failure gives "". For example, +4xx gives 2 and x.
    ''' </summary>
    Private Function SQR(Term As String) As String
        If Term.StartsWith("-") Then
            Return ""
        End If
        Term = MathFunction.BreakPwr(Term)
        Dim J1 As String = ""
        Dim P As String
        If Term.StartsWith("+") Then
            P = MathFunction.CoTrim(Term).Substring(1)
        Else
            P = MathFunction.CoTrim(Term)
        End If
        Dim V1 As String = MathFunction.VarTrim(Term)
        If Not Term.Contains("/") And Not Term.Contains(".") Then
            J1 = SQRI(P)
            If J1 = "" Then
                GoTo ReturnRoot
            End If
        End If
        If Term.Contains("/") And Not Term.Contains(".") Then
            Dim j As Integer = P.IndexOf("/")
            Dim N As String = P.Substring(0, j)
            Dim D As String = P.Substring(j + 1)
            J1 = SQRF(N & "/" & D)
            If J1 = "" Then
                GoTo ReturnRoot
            End If
        End If
        If Not Term.Contains("/") And Term.Contains(".") Then
            J1 = SQRD(P)
            If J1 = "" Then
                GoTo ReturnRoot
            End If
        End If
        Dim J2 As String = ""
        If V1 <> "" Then
            J2 = SQRV(V1)
            If J2 = "" Then
                J1 = ""
                GoTo ReturnRoot
            End If
        End If
        J1 += J2
ReturnRoot:
        Return J1
    End Function
    ''' <summary>
    ''' Linear search upward from 1. It returns "" for 0, for negative input and for non-squares; 9
    ''' gives "3".
    ''' </summary>
    Private Function SQRI(N As String) As String
        Dim CF As String = ""
        For i1 As Integer = 1 To CInt(N)
            If i1 * i1 = CInt(N) Then
                CF = i1.ToString
                Exit For
            End If
        Next i1
        Return CF
    End Function
    ''' <summary>
    ''' An odd number of decimal places gives "". Otherwise the dot and leading zeros are removed,
    ''' the integer root is found, and the result is scaled back. For 0.09, S becomes 9, the root is
    ''' 3, and 3 / 10^1 gives 0.3.
    ''' </summary>
    Private Function SQRD(Deci As String) As String
        Dim Hakken As Boolean = False
        If MathFunction.DecimalDepth(Deci) Mod 2 <> 0 Then
            Return ""
        End If
        Dim S As String = Deci.Replace(".", "")
        Dim j = 0
        While Not Text.RegularExpressions.Regex.IsMatch(S.Substring(j, 1), ("[1-9]"))
            If S.Substring(j, 1) = "0" Then
                S = S.Substring(j + 1)
            Else
                j += 1
            End If
        End While
        For j = 1 To CInt(S)
            If j * j = CInt(S) Then
                Hakken = True
                Exit For
            End If
        Next j
        If Hakken = True Then
            S = j.ToString
            Dim D As Integer = MathFunction.DecimalDepth(Deci) \ 2
            Return (CInt(S) / 10 ^ D).ToString
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Both numerator and denominator must be perfect squares. For example, 4/9 gives 2/3.
    ''' </summary>
    Private Function SQRF(Fract As String) As String
        Dim i5 As Integer
        Dim N As Integer
        Dim D As Integer
        i5 = Fract.IndexOf("/")
        N = Fract.Substring(0, i5)
        D = Fract.Substring(i5 + 1)
        Dim Hakken = False
        For i5 = 1 To N
            If i5 * i5 = N Then
                Hakken = True
                Exit For
            End If
        Next i5
        If Hakken = True Then
            N = i5
        Else
            Return ""
        End If
        Hakken = False
        For i5 = 1 To D
            If i5 * i5 = D Then
                Hakken = True
                Exit For
            End If
        Next i5
        If Hakken = True Then
            D = i5
        Else
            Return ""
        End If
        Return N & "/" & D
    End Function
    ''' <summary>
    ''' Each distinct letter must occur an even number of times, and half of them go into the root
    ''' in order of first appearance. For example, xxyy gives xy, while xxy or empty input gives "".
    ''' </summary>
    Private Function SQRV(Vars As String) As String
        Dim CF = ""
        While Vars <> ""
            Dim CV As String = Vars.Substring(0, 1)
            Dim CVC As Integer = 0
            For i5 As Integer = 0 To Vars.Length - 1
                If Vars.Substring(i5, 1) = CV Then
                    CVC += 1
                End If
            Next i5
            If CVC Mod 2 = 0 Then
                Dim CVCH As Integer = CVC \ 2
                For i7 As Integer = 1 To CVCH
                    CF += CV
                Next i7
                Vars = Vars.Replace(CV, "")
            Else
                CF = ""
                Exit While
            End If
        End While
        Return CF
    End Function
    ''' <summary>
    ''' "+1" adds nothing, and "-1" adds just a minus sign. Any other factor is written in front.
    ''' The expression gets parentheses unless it already starts with "(" or "{", so +2 with x+1
    ''' becomes the factor followed by (x+1).
    ''' </summary>
    Private Function Connect(CF As String, Fm As String) As String
        Select Case CF
            Case "+1"
                Return MathFunction.Make(Fm)
            Case "-1"
                If Text.RegularExpressions.Regex.IsMatch(MathFunction.Make(Fm).Substring(0, 1), ("[^({]")) Then
                    Return "-(" & MathFunction.Make(Fm) & ")"
                Else
                    Return "-" & MathFunction.Make(Fm)
                End If
            Case Else
                If Text.RegularExpressions.Regex.IsMatch(MathFunction.Make(Fm).Substring(0, 1), ("[^({]")) Then
                    Return MathFunction.Make(CF) & "(" & MathFunction.Make(Fm) & ")"
                Else
                    Return MathFunction.Make(CF) & MathFunction.Make(Fm)
                End If
        End Select
    End Function
End Class
