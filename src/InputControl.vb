''' <summary>
''' Decides whether a formula string is acceptable as a factoring problem and collects a reason for
''' each rule it breaks. All checks run once, in the constructor; callers then read ResultPermit and
''' ResultMessage. Permit starts True, and every failing check sets it False and appends a message,
''' so one formula can gather several messages. The term checks depend on shared state in
''' MathFunction: TakeApart must run before Element is read.
''' </summary>
Public Class InputControl
    Private Permit As Boolean                           '入力許可
    Private Message As New List(Of String)              '禁止ポイントの説明

    Sub New(ByVal Fm As String)
        Main(Fm)                                        'メインメソッド
    End Sub

    Function ResultPermit() As Boolean
        Return Permit
    End Function

    Function ResultMessage() As List(Of String)
        Return Message
    End Function

    Private Sub Main(ByVal Fm As String)

        ' No check ever sets Permit back to True.
        Permit = True                                   '初期値は入力OK
        If Fm.StartsWith("-") Then                      '先頭が「-」ならNG
            Permit = False
            Message.Add("式の先頭が「－」です。")
        End If

        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        Dim reg = New System.Text.RegularExpressions.Regex(
        "^[-+]?[0-9]*[a-z]*\([^()]+\)$|" +
        "^[-+]?[0-9]*[a-z]*\([^()]+\)\([^()]+\)$")

        ' This catches a formula that is only an optional sign, a number and lowercase letters,
        ' followed by one or two parenthesized groups without nesting. For example, "3x(a+b)" and
        ' "(a+b)(a-b)" are rejected, but "(a+b)+c" is not.
        If reg.IsMatch(Fm) Then                         '全項が()でくくられたときNG
            Permit = False
            Message.Add("因数分解の問題として、適切ではありません。")
        End If
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－

        If Text.RegularExpressions.Regex.IsMatch(Fm, "[A-Z]") Then      '大文字があればNG
            Permit = False
            Message.Add("変数を小文字にしてください。")
        End If

        ' Every "(" is counted; "(a+b)(c+d)(e+f)" gives n = 3 and is rejected.
        If Fm.Contains("(") Then
            Dim n As Integer = 0
            For Each CH As Char In Fm
                If CH = "(" Then n += 1
            Next
            If n > 2 Then           '"("が2個より多い式はNG
                Permit = False
                Message.Add("(　)が３組以上の因数分解はできません。")
            End If
        End If

        ' The original is kept because Fm is rewritten below to count top-level terms.
        Dim Fm_Bu As String = Fm             '並列の項分解に必要

        If Fm.Contains("(") Then                        '()内を項数で評価するため、それらを置換する
            ' The first bracket group becomes X and the second becomes Y, so "x(a+b)+y(c-d)" turns
            ' into "xX+yY". Replace substitutes every copy of the same text, so "(a+b)+(a+b)"
            ' becomes "X+X".
            Dim n1 As Integer = Fm.IndexOf("(")
            Dim n2 As Integer = Fm.IndexOf(")", n1)
            Dim Ptn As String = Fm.Substring(n1, (n2 - n1) + 1)
            Fm = Fm.Replace(Ptn, "X")
            If Fm.Contains("(") Then
                n1 = Fm.IndexOf("(")
                n2 = Fm.IndexOf(")", n1)
                Ptn = Fm.Substring(n1, (n2 - n1) + 1)
                Fm = Fm.Replace(Ptn, "Y")
            End If
        End If

        MathFunction.Restore(Fm)
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        MathFunction.TakeApart(Fm)
        ' Element is read from MathFunction right after TakeApart, so the call order must stay as
        ' it is.
        Dim Elements As String() = MathFunction.Element
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        If Elements.Length = 1 Then
            ' A single term passes only if it contains X, which stands for a bracketed factor.
            Dim Element As String = Elements(0)
            If Not Element.Contains("X") Then       'Xを含まない項が1個のみならNG
                Permit = False
                Message.Add("項が１つしかありません。")
            End If
        ElseIf Elements.Length > 3 Then             '項数が3より多い場合NG
            Permit = False
            Message.Add("項は3項までです。")
        End If

        ' Each pair of terms is compared once by its VarTrim form, and each matching pair adds its
        ' own message.
        For i = 0 To Elements.Length - 1            '同類項があればNG
            For j = i + 1 To Elements.Length - 1
                If MathFunction.VarTrim(Elements(i)) = MathFunction.VarTrim(Elements(j)) Then
                    ' A match that contains X or Y comes from the bracket substitution, so it gets
                    ' a different message from a plain like term.
                    If Text.RegularExpressions.Regex.IsMatch(MathFunction.VarTrim(Elements(i)), "[XY]") Then    'X、Yを含む式が同類項

                        Permit = False
                        Message.Add("因数分解するには不適切な式です。" + vbCrLf + "置換すると同類項をまとめることになります。")
                    Else                            'それ以外なら単純な同類項
                        Permit = False
                        Message.Add("同類項があります。まとめてから入力してください。")
                    End If
                End If
            Next
        Next
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－

        Fm = Fm_Bu                                      '処理に必要な項目はすべて判定している。

        ' Only bracketed formulas are expanded and combined; a result that is a single term, such
        ' as from "x(a+b)-xa", is rejected.
        If Fm.Contains("(") Then
            MathFunction.Bracket(Fm)
            MathFunction.CombineLikeTerms(Fm)
            If MathFunction.IsMonomial(Fm) Then
                Permit = False
                Message.Add("展開して整理すると単項式になるので" + vbCrLf + "因数分解の問題としては不適切です。")
            End If
        End If
    End Sub

End Class
