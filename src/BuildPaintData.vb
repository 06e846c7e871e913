' Turns lines of a plain-text math notation into positioned glyph records for painting: each
' output line is a '#'-separated list of 'glyph@font tag@colour@x@y' records. The constructor runs
' MakeArrangedSentence, which rewrites each line in a fixed order (Replace_rToR, ArrangeRoot,
' InsertPrefix, ArrangeFraction), may wrap it to the picture box width, splits it at carriage
' returns, assigns a baseline and hands it to InsertData. InsertData lays out fractions, roots of
' fractions and tagged groups on three rows (YL − LFH, YL, YL + LFH) and passes plain runs to
' InsertBasicData or InsertDataInLineContainingRoot, which share a ByRef x position measured by
' Pitch. The fields YL and EqLX carry state from one line to the next, so lines must be processed
' in order.
Imports System.Drawing.Text
Imports System.Text.RegularExpressions
Public Class BuildPaintData
    ''' <summary>
    ''' Baseline of the line being built. It is shared state: MakeArrangedSentence resets it to 0
    ''' and advances it, and a "%" line lowers it for itself and every later line.
    ''' </summary>
    Dim YL As Single = 100
    ''' <summary>
    ''' Baseline step between two consecutive lines that both lack a fraction slash; lines with
    ''' fractions use 33 or 44 instead (see MakeArrangedSentence).
    ''' </summary>
    Const LFU As Single = 22
    ''' <summary>
    ''' Offset of the upper and lower rows of a fraction, root sign or tall bracket from the
    ''' baseline; also the amount a leading '%' subtracts from YL.
    ''' </summary>
    Const LFH As Single = 11
    ''' <summary>
    ''' The six single-character colour codes: embedded in the text, each switches the colour field
    ''' of the records that follow, is never drawn and has zero pitch.
    ''' </summary>
    Const Blk As String = "ð"
    Const Gry As String = "ñ"
    Const Blu As String = "ò"
    Const Red As String = "ó"
    Const Grn As String = "ô"
    Const Yel As String = "õ"
    ''' <summary>
    ''' Root-sign pieces for a root over a fraction: BRU, BRM and BRL are stacked on the upper,
    ''' middle and lower rows, and BRB is repeated along the upper row above the fraction.
    ''' </summary>
    Const BRU As String = "¬"
    Const BRM As String = "«"
    Const BRL As String = "ª"
    Const BRB As String = "®"
    ''' <summary>
    ''' Three-row pieces for the tall left (LB*) and right (RB*) brackets drawn around R([...])² and
    ''' !(...) groups.
    ''' </summary>
    Const LBU As String = "À"
    Const LBM As String = "Á"
    Const LBL As String = "Â"
    Const RBU As String = "à"
    Const RBM As String = "á"
    Const RBL As String = "â"
    ''' <summary>
    ''' Fraction bar pieces: LBar, one MBar per character of the longer part, then RBar, so a bar is
    ''' two glyphs longer than its longest part.
    ''' </summary>
    Const LBar As String = "¤"
    Const MBar As String = "¥"
    Const RBar As String = "¦"
    ''' <summary>
    ''' Rt is the root sign drawn before an r{...} radicand; RtBar is the over-bar glyph, repeated
    ''' once per radicand character.
    ''' </summary>
    Const Rt As String = "¡"
    Const RtBar As String = "¢"
    ''' <summary>
    ''' Font tags written into each record: InsertBasicData uses MeF for characters above code 255
    ''' and MyF otherwise, and every constructed glyph uses MyF.
    ''' </summary>
    Const MyF As String = "MyF"
    Const MeF As String = "MeF"
    ''' <summary>
    ''' Line-start markers: '&amp;' moves the line to EqLX, '$' moves it so that its own '=' lands
    ''' at EqLX; both are drawn as a blank with zero pitch.
    ''' </summary>
    Const EqSp As String = "&"
    Const EqAlign As String = "$"
    ''' <summary>
    ''' x of the first '=' record from the latest InsertData call whose output contained '='; it
    ''' persists across lines so a following '&amp;' or '$' line can align to it.
    ''' </summary>
    Dim EqLX As Single
    ''' <summary>
    ''' Font file that Pitch loads from the Parts folder under the application startup path.
    ''' </summary>
    Const BaseFontName As String = "MathAppli.ttf"
    Private MyFont As Font
    ''' <summary>
    ''' Signs the constructor writes in place of backslash, vertical bar and asterisk once layout is
    ''' done.
    ''' </summary>
    Const PlusMinus As String = "±"
    Const DivSign As String = "÷"
    Const MltSign As String = "×"
    ''' <summary>
    ''' Filled only by MakeArrangedSentence, one entry per display line in top-to-bottom order, then
    ''' rewritten in place by the constructor.
    ''' </summary>
    Private ReadOnly Data As New List(Of String)
    ''' <summary>
    ''' Layout runs first, so Pitch measured '\', '|' and '*' rather than ±, ÷ and ×. The swap is a
    ''' plain text replace over whole record strings, which works because the numeric fields and
    ''' font tags never contain these characters.
    ''' </summary>
    Public Sub New(Sentence As List(Of String), PictureBox As PictureBox)
        Call MakeArrangedSentence(Sentence, PictureBox)
        For i As Integer = 0 To Data.Count - 1
            Dim weq As String = Data(i)
            weq = weq.Replace("\", PlusMinus)
            weq = weq.Replace("|", DivSign)
            weq = weq.Replace("*", MltSign)
            Data(i) = weq
        Next
    End Sub
    ''' <summary>
    ''' Returns the Data list itself, so changes the caller makes to it are visible through this
    ''' object.
    ''' </summary>
    Public Function Result() As List(Of String)
        Return Data
    End Function
    Public Property MyFont1 As Font
        Get
            Return MyFont
        End Get
        Set(value As Font)
            MyFont = value
        End Set
    End Property
    ''' <summary>
    ''' The rewrites run in an order later steps rely on: Replace_rToR turns roots of fractions into
    ''' 'R' before ArrangeRoot rewrites every lowercase 'r', and InsertPrefix tags parenthesised
    ''' fractions with '!' before ArrangeFraction adds brackets inside them. Wrapping comes after,
    ''' so it sees the final bracket forms. Reassigning Sentence only replaces the local reference;
    ''' the caller's list is not modified.
    ''' </summary>
    Private Sub MakeArrangedSentence(Sentence As List(Of String), PictureBox As PictureBox)
        Dim NewSentence As New List(Of String)
        For Each Line In Sentence
            Dim wLine As String = Line
            wLine = Replace_rToR(wLine)
            wLine = ArrangeRoot(wLine)
            wLine = InsertPrefix(wLine)
            ' Lines without a slash skip ArrangeFraction; the other rewrites change nothing on
            ' lines that lack their patterns.
            If wLine.Contains("/") Then
                wLine = ArrangeFraction(wLine)
            End If
            NewSentence.Add(wLine)
        Next
        Sentence = NewSentence
        ' Only the box referenced by FormMain.PicAdvice gets automatic wrapping; for any other box
        ' the input's own carriage returns are the only line breaks.
        If PictureBox Is FormMain.PicAdvice Then
            Dim w As String
            NewSentence = New List(Of String)
            For Each NewLine In Sentence
                w = NewLine
                NewSentence.Add(MakeMatchInPictureBoxWidth(w, PictureBox))
            Next
            Sentence = NewSentence
        End If
        ' After this step every entry is exactly one display line.
        If Sentence.Any(Function(s) s.Contains(vbCr)) Then Sentence = CutInVbCr(Sentence)
        ' Baselines of the returned records start at 0. The wrapping step above already ran
        ' InsertData while YL still held its earlier value, but only the x fields from that run
        ' are used.
        YL = 0
        Dim OruR As Boolean
        ' OruR records whether the previous line contained a fraction slash, because fraction
        ' lines need room for their upper and lower rows.
        If Sentence(0).Contains("/") Then OruR = True Else OruR = False
        For i As Integer = 0 To Sentence.Count - 1
            Dim Line As String = Sentence(i)
            ' Traced: plain after plain adds 22, a switch between plain and fraction adds 33,
            ' fraction after fraction adds 44. For the lines 'a', '[1/2]', '[3/4]', 'b' the
            ' baselines are 0, 33, 77 and 110.
            If i > 0 Then
                If OruR AndAlso Line.Contains("/") Then
                    YL += 44
                ElseIf OruR AndAlso Line.Contains("/") = False Then
                    YL += 33
                    OruR = False
                ElseIf OruR = False AndAlso Line.Contains("/") Then
                    YL += 33
                    OruR = True
                ElseIf OruR = False AndAlso Line.Contains("/") = False Then
                    YL += LFU
                End If
            End If
            ' InsertData reads YL and EqLX and may change both, so these calls must stay in line
            ' order.
            Data.Add(InsertData(Line))
        Next
    End Sub
    ''' <summary>
    ''' Entries without vbCr pass through unchanged; split pieces keep their order, and a vbCr at
    ''' the very end of an entry yields an empty piece.
    ''' </summary>
    Private Function CutInVbCr(Sentence As List(Of String)) As List(Of String)
        Dim vs As String()
        Dim NewSentence As New List(Of String)
        For Each Line In Sentence
            If Line.Contains(vbCr) Then
                vs = Line.Split(vbCr)
                For Each s In vs
                    NewSentence.Add(s)
                Next
            Else
                NewSentence.Add(Line)
            End If
        Next
        Return NewSentence
    End Function
    ''' <summary>
    ''' Marks roots whose radicand is a fraction, 'r[digits/digits]' or 'r(digits/digits)²', by
    ''' turning their leading 'r' into 'R', so ArrangeRoot, which only looks for lowercase 'r',
    ''' leaves them whole for InsertData's root-of-fraction branches. Example: 'r[1/2]+r(3/4)²'
    ''' becomes 'R[1/2]+R(3/4)²'.
    ''' </summary>
    Private Function Replace_rToR(Line As String) As String
        Dim rRN As String = "r\[\d+/\d+\]"
        Dim rRNK As String = "r\(\d+/\d+\)²"
        Dim sRN As String
        Dim sRNK As String
        Dim nRN As String
        Dim nRNK As String
        ' Each pass upper-cases at least one match, and Replace rewrites every identical copy at
        ' once, so the number of matches falls until the loop ends.
        While (Regex.IsMatch(Line, rRN) OrElse Regex.IsMatch(Line, rRNK))
            If Regex.IsMatch(Line, rRN) Then
                sRN = Regex.Match(Line, rRN).ToString()
                ' The matched text contains only one 'r', its first character, so only that letter
                ' changes.
                nRN = sRN.Replace("r", "R")
                Line = Line.Replace(sRN, nRN)
            End If
            If Regex.IsMatch(Line, rRNK) Then
                sRNK = Regex.Match(Line, rRNK).ToString()
                nRNK = sRNK.Replace("r", "R")
                Line = Line.Replace(sRNK, nRNK)
            End If
        End While
        Return Line
    End Function
    ''' <summary>
    ''' Wraps each lowercase-r root's radicand in braces. 'r[...]' becomes 'r{...}' using the first
    ''' ']' after the r; a bare 'r' takes the following run of digits and dots. Example:
    ''' 'r12.5+r[x+1]' becomes 'r{12.5}+r{x+1}'.
    ''' </summary>
    Private Function ArrangeRoot(Line As String) As String
        Dim LLeft As String
        Dim LMid As String
        Dim RMid As String
        Dim LRight As String
        Dim i As Integer = 0
        While (Line.IndexOf("r", i) <> -1)
            i = Line.IndexOf("r", i)
            If Line.Substring(i + 1, 1) = "[" Then
                Dim i2 As Integer = Line.IndexOf("]", i)
                If i = 0 Then LLeft = "" Else LLeft = Line.Substring(0, i)
                LMid = Line.Substring(i, i2 - i + 1)
                RMid = LMid.Substring(2, LMid.Length - 3)
                If i2 = Line.Length - 1 Then LRight = "" Else LRight = Line.Substring(i2 + 1)
                Line = LLeft & "r{" & RMid & "}" & LRight
                ' The 'r' is still at index i, so resuming at i + 1 skips the new '{' and the same
                ' root is not rewritten twice.
                i += 1
            Else
                Dim i2 As Integer = i + 1
                ' The regex matches any character that is not a digit or '.', so the scan stops at
                ' the first such character or at the end of the line.
                While (Not i2 = Line.Length AndAlso Not Regex.IsMatch(Line.Substring(i2, 1), "[^\d.]"))
                    i2 += 1
                End While
                If i = 0 Then LLeft = "" Else LLeft = Line.Substring(0, i)
                LMid = Line.Substring(i, i2 - i)
                RMid = LMid.Substring(1)
                If i2 = Line.Length Then LRight = "" Else LRight = Line.Substring(i2)
                Line = LLeft & "r{" & RMid & "}" & LRight
                i += 1
            End If
        End While
        Return Line
    End Function
    ''' <summary>
    ''' Rewrites every '/' into the bracket form '[numerator/denominator]' that InsertData expects,
    ''' choosing a rule by the characters beside the slash: ']/[' merges two groups, a ']' before or
    ''' a '[' after extends an existing group over the bare side, a ')' before converts a
    ''' parenthesised numerator, and otherwise the run of digits, 'r' and braces on both sides is
    ''' bracketed.
    ''' </summary>
    Private Function ArrangeFraction(line As String) As String
        Dim wL As String
        Dim fL As String
        Dim wR As String
        Dim i As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        ' For the bracket cases a bare operand is a run of '-', '+', digits and lowercase letters;
        ' sT matches any other character, which ends the run.
        Dim sT As String = "[^-+0-9a-z]"
        i = 0
        While (line.IndexOf("/", i) <> -1)
            i = line.IndexOf("/", i)
            ' Example: '[a]/[b]' becomes '[a/b]'. The backward LastIndexOf from the slash finds
            ' the numerator's '[', not the denominator's.
            If line.Substring(i - 1, 1) = "]" AndAlso line.Substring(i + 1, 1) = "[" Then
                i2 = line.LastIndexOf("[", i)
                i3 = line.IndexOf("]", i)
                wL = line.Substring(i2, i3 - i2 + 1)
                Dim wK As String = wL
                wK = wK.Replace("]/[", "/")
                line = line.Replace(wL, wK)
            ElseIf line.Substring(i - 1, 1) = "]" AndAlso Not line.Substring(i + 1, 1) = "[" Then
                i2 = line.LastIndexOf("[", i)
                i3 = i + 1
                While (Not i3 = line.Length AndAlso Not Regex.IsMatch(line.Substring(i3, 1), sT))
                    i3 += 1
                End While
                If i3 = line.Length Then wR = "" Else wR = line.Substring(i3)
                wL = line.Substring(0, i2 + 1)
                fL = line.Substring(i2 + 1, i3 - i2 - 1)
                fL = fL.Replace("]", "")
                line = wL & fL & "]" & wR
            ElseIf Not line.Substring(i - 1, 1) = "]" AndAlso line.Substring(i + 1, 1) = "[" Then
                i2 = i - 1
                While (Not i2 = -1 AndAlso Not Regex.IsMatch(line.Substring(i2, 1), sT))
                    i2 -= 1
                End While
                i3 = line.IndexOf("]", i)
                If i2 = -1 Then wL = "" Else wL = line.Substring(0, i2 + 1)
                wR = line.Substring(i3 + 1)
                fL = line.Substring(i2 + 1, i3 - i2)
                fL = fL.Replace("[", "")
                line = wL & "[" & fL & wR
            ElseIf line.Substring(i - 1, 1) = ")" Then
                i2 = line.LastIndexOf("(", i - 1)
                i3 = i + 1
                While (Not i3 = line.Length AndAlso Not Regex.IsMatch(line.Substring(i3, 1), "[^\d]"))
                    i3 += 1
                End While
                wL = line.Substring(0, i2)
                fL = line.Substring(i2, i3 - i2)
                fL = fL.Replace("(", "[")
                fL = fL.Replace(")", "")
                fL = fL & "]"
                wR = line.Substring(i3)
                line = wL & fL & wR
            Else
                i2 = i - 1
                While (Not i2 = -1 AndAlso Not Regex.IsMatch(line.Substring(i2, 1), "[^\dr\{\}]"))
                    i2 -= 1
                End While
                i3 = i + 1
                While (Not i3 = line.Length AndAlso Not Regex.IsMatch(line.Substring(i3, 1), "[^\dr\{\}]"))
                    i3 += 1
                End While
                If i2 = -1 Then
                    wL = ""
                Else
                    wL = line.Substring(0, i2 + 1)
                    If wL.EndsWith("[") Then wL = wL.Substring(0, wL.Length - 1)
                End If
                If i3 = line.Length Then
                    wR = ""
                Else
                    wR = line.Substring(i3)
                    If wR.StartsWith("]") Then wR = wR.Substring(1, wR.Length - 1)
                End If
                fL = line.Substring(i2 + 1, i3 - i2 - 1)
                line = wL & "[" & fL & "]" & wR
            End If
            ' The slash's new position is not tracked; the search resumes two places past its old
            ' index.
            i = i + 2
        End While
        Return line
    End Function
    ''' <summary>
    ''' Prefixes '!' to each parenthesised group that contains a '/' and is not directly preceded by
    ''' 'R', marking it for InsertData's tall-bracket branch: '(1/2+x)' becomes '!(1/2+x)', while
    ''' 'R(1/2)²' is left alone. Since [^)] cannot cross ')', a group whose slash comes after its
    ''' closing parenthesis, such as '(x+1)/3', is not tagged.
    ''' </summary>
    Private Function InsertPrefix(Line As String) As String
        Dim RP As New Regex("(?<!R)\([^)]+?/[^(]+?\)")
        Dim MC As MatchCollection = RP.Matches(Line)
        Dim sTx As New List(Of String)
        For Each Mt As Match In MC
            sTx.Add(Mt.Value)
        Next
        ' Replace already rewrites every copy of a group, so handling a repeated group twice would
        ' produce '!!'.
        sTx = sTx.Distinct().ToList()
        For Each tS As String In sTx
            Line = Line.Replace(tS, "!" & tS)
        Next
        Return Line
    End Function
    ''' <summary>
    ''' Wraps one line to the picture box width by inserting vbCr. Fractions, roots and tagged
    ''' groups are first swapped for one-letter keys (B, C, D… from ChrW(66 + Code)) so each is
    ''' measured and moved as one unit. The line is then broken greedily, character by character,
    ''' and the keys are swapped back. Line is ByRef, so the caller's variable is left holding the
    ''' keyed form.
    ''' </summary>
    Private Function MakeMatchInPictureBoxWidth(ByRef Line As String, PictureBox As PictureBox) As String
        Dim RaFgIn As New Regex("R\[\d+/\d+\]")
        Dim RrFgKIN As New Regex("R\(\[\d+/\d+\]\)²")
        Dim PlRaKST As New Regex("!\(.+?\)")
        Dim FgIn As New Regex("\[\d+/\d+\]")
        Dim RtSBr As New Regex("r\{.+?\}")
        ' Order matters: roots of fractions are keyed before the plain '[d/d]' pattern, so their
        ' inner fraction is already gone when FgIn runs.
        Dim Rgxs As Regex() = {RaFgIn, RrFgKIN, PlRaKST, FgIn, RtSBr}
        Dim DicKey As New List(Of String)
        Dim DicVal As New List(Of String)
        Dim DicVal_fl As New List(Of Single)
        Dim Code As Integer = 0
        For Each RGX As Regex In Rgxs
            Dim MC As MatchCollection = RGX.Matches(Line)
            If MC.Count > 0 Then
                For I As Integer = 0 To MC.Count - 1
                    ' Code counts keys across all patterns, so DicKey, DicVal and the later
                    ' DicVal_fl stay index-aligned.
                    DicKey.Add(ChrW(66 + Code))
                    Line = Line.Replace(MC(I).ToString, DicKey(Code))
                    Code += 1
                    DicVal.Add(MC(I).ToString)
                Next
            End If
        Next
        ' A keyed token's width is the largest x among its own layout records plus the pitch of
        ' that record's glyph; ties keep the first. Example: if the records reach x = 30 with a
        ' glyph of pitch 9.2, the width is 39.2.
        For Each Valstr As String In DicVal
            Dim Mojiretu As String = InsertData(Valstr)
            Dim MArr As String() = Mojiretu.Split("#")
            Dim Spc As Single = 0
            Dim LTrSpc As String = ""
            For Each M As String In MArr
                Dim Fields As String() = M.Split("@")
                Dim Spc1 As Single = Fields(3)
                If Spc1 > Spc Then
                    Spc = Spc1
                    LTrSpc = Fields(0)
                End If
            Next
            Spc += Pitch(LTrSpc)
            DicVal_fl.Add(Spc)
        Next
        ' The usable width leaves a margin of 28.6 plus the scroll bar's width when the box hosts
        ' a VScrollBar, and 24.3 otherwise. Example: a 400-wide box without a scroll bar wraps at
        ' 375.7.
        Dim VScrollBarExist As Boolean = False
        Dim VScrollBar1 As VScrollBar = Nothing
        For Each conta As Control In PictureBox.Controls
            If TypeOf conta Is VScrollBar Then
                VScrollBar1 = CType(conta, VScrollBar)
                VScrollBarExist = True
            End If
        Next
        Dim TeiGenHaba As Single
        If VScrollBarExist Then
            TeiGenHaba = PictureBox.Width - 28.6F - VScrollBar1.Width
        Else
            TeiGenHaba = PictureBox.Width - 14.3F - 10
        End If
        Dim NewLine As String = ""
        Dim OddLineWidth As Single = 0
        ' Greedy break: a character that would push the running width past the limit starts a new
        ' line, and an existing vbCr resets the running width. A key wider than the limit is still
        ' placed, after a break.
        For Cnt As Integer = 0 To Line.Length - 1
            Dim Ltr As String = Line.Substring(Cnt, 1)
            Dim wPitch As Single
            ' Only the placeholder keys are looked up; other characters are measured with Pitch.
            If DicKey.Contains(Ltr) Then
                Dim index As Integer = DicKey.IndexOf(Ltr)
                wPitch = DicVal_fl(index)
            Else
                wPitch = Pitch(Ltr)
            End If
            If Ltr = vbCr Then
                NewLine = NewLine & Ltr
                OddLineWidth = 0
            ElseIf OddLineWidth + wPitch > TeiGenHaba Then
                NewLine = NewLine & vbCr & Ltr
                OddLineWidth = wPitch
            ElseIf OddLineWidth + wPitch <= TeiGenHaba Then
                NewLine = NewLine & Ltr
                OddLineWidth += wPitch
            End If
        Next
        For Cnt As Integer = 0 To DicKey.Count - 1
            NewLine = NewLine.Replace(DicKey(Cnt), DicVal(Cnt))
        Next
        ' Moves a break that would start a line with '、', '。' or ')' to after that character, so
        ' it stays at the end of the previous line.
        NewLine = NewLine.Replace(vbCr & "、", "、" & vbCr)
        NewLine = NewLine.Replace(vbCr & "。", "。" & vbCr)
        NewLine = NewLine.Replace(vbCr & ")", ")" & vbCr)
        ' A final break and doubled breaks would otherwise become empty entries when CutInVbCr
        ' splits the line.
        If NewLine.EndsWith(vbCr) Then NewLine = NewLine.Substring(0, NewLine.Length - 1)
        NewLine = NewLine.Replace(vbCr & vbCr, vbCr)

        Return NewLine
    End Function
    ''' <summary>
    ''' Lays out one line into records and returns them joined by '#'. It consumes the line left to
    ''' right: for each slash it finds the construct that encloses it, emits the text before that
    ''' construct, draws the construct on the three rows, and continues with the text after it;
    ''' whatever remains is emitted last. xL runs across all segments and Col carries colour changes
    ''' forward.
    ''' </summary>
    Private Function InsertData(Line As String) As String
        Dim ABtn As Integer
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim Part_L As String = ""
        Dim Col As String = Blk
        Dim xL As Single = 0
        ' The '%' is removed before layout, so it produces no record.
        If Line.StartsWith("%") Then
            YL -= LFH
            Line = Line.Substring(1)
        End If
        ' A line starting with '&' begins at the remembered '=' position.
        If Line.Substring(0, 1) = EqSp Then xL += EqLX
        ' The width of everything before the '=' is subtracted so that the line's own '=' falls at
        ' EqLX. Example: EqLX = 120 and the text before '=' measures 35, so the line starts at 85.
        ' The line must contain '='.
        If Line.Substring(0, 1) = EqAlign Then
            Dim EqpS As Integer = Line.IndexOf("=")
            Dim PreStr As String = Line.Substring(0, EqpS)
            Dim Spc As Single = 0
            For Each ltr In PreStr
                Spc += Pitch(ltr)
            Next
            xL += EqLX - Spc
        End If
        While (Line.IndexOf("/") <> -1)
            Index2 = Line.IndexOf("/")
            Dim Fraction_Root As String = ""
            Dim UpPartP1 As String = ""
            Dim DwPartP1 As String = ""
            ' Branch order matters because later patterns occur inside earlier ones: 'R[' and
            ' 'R([' must be tested before the plain '[', and '!(' before '[', or a root or group
            ' would be drawn as a bare fraction.
            If Line.LastIndexOf("R[", Index2) <> -1 Then
                ' Root over a fraction, e.g. 'R[1/2]': the root sign is stacked from BRU, BRM and
                ' BRL, BRB runs along the upper row, and the fraction sits inside, with its
                ' numerator on the upper row, bar on the baseline and denominator on the lower
                ' row.
                ABtn = Line.LastIndexOf("R", Index2)
                Index1 = Line.IndexOf("]", Index2)
                Fraction_Root = Line.Substring(ABtn, Index1 - ABtn + 1)
                UpPartP1 = Line.Substring(0, ABtn)
                DwPartP1 = Line.Substring(Index1 + 1)
                If UpPartP1.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(UpPartP1, Col, xL, YL)
                Else
                    Part_L = Part_L & InsertBasicData(UpPartP1, Col, xL, YL)
                End If
                Part_L = Part_L & BRU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L = Part_L & BRM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L = Part_L & BRL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(BRM)
                Dim xLx As Single = xL
                Fraction_Root = Fraction_Root.Replace("R", "")
                Dim BrIndex As Integer = Fraction_Root.IndexOf("[")
                Dim SlIndex As Integer = Fraction_Root.IndexOf("/")
                Dim UpKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                BrIndex = Fraction_Root.IndexOf("/", BrIndex)
                SlIndex = Fraction_Root.IndexOf("]", BrIndex)
                Dim LOKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                ' Example: for '1/23' the bar is LBar, two MBar, RBar.
                Dim SlBar As String = MBar.PadRight(Math.Max(UpKAZ.Length, LOKAZ.Length), MBar)
                SlBar = LBar & SlBar & RBar
                Dim MbrGrk As String = BRB.PadRight(SlBar.Length, BRB)
                Dim SpsUpSl As String = ""
                If UpKAZ.Length > LOKAZ.Length Then
                    SpsUpSl = UpKAZ
                Else
                    SpsUpSl = LOKAZ
                End If
                ' SpsUpSl pairs one character with each bar glyph, so the glyphs step by ' ', the
                ' longer part's characters, then ' ', spanning the wider part plus 10 on each
                ' side.
                SpsUpSl = " " & SpsUpSl & " "
                xL = xLx
                Dim fCnt As Integer = 0
                For Each Mojiretu As Char In MbrGrk
                    Part_L &= BRB & "@"
                    Part_L &= MyF & "@"
                    Part_L &= Col & "@"
                    Part_L &= xL.ToString & "@"
                    Part_L &= (YL - LFH).ToString & "#"
                    Dim fOnePtch As String = SpsUpSl.Substring(fCnt, 1)
                    xL += Pitch(fOnePtch)
                    fCnt += 1
                Next
                ' xLxx keeps the end of the upper row, so layout resumes after the whole construct
                ' once both parts are drawn.
                Dim xLxx As Single = xL
                Dim XShft As Single() = FractionXLocation(Fraction_Root)
                xL = xLx + XShft(0)
                Part_L &= InsertBasicData(UpKAZ, Col, xL, YL - LFH)
                xL = xLx
                fCnt = 0
                For Each Mojiretu As Char In SlBar
                    Part_L &= Mojiretu & "@"
                    Part_L &= MyF & "@"
                    Part_L &= Col & "@"
                    Part_L &= xL.ToString & "@"
                    Part_L &= YL.ToString & "#"
                    Dim fOnePtch As String = SpsUpSl.Substring(fCnt, 1)
                    xL += Pitch(fOnePtch)
                    fCnt += 1
                Next
                xL = xLx + XShft(1)
                Part_L &= InsertBasicData(LOKAZ, Col, xL, YL + LFH)
                xL = xLxx

                ' Only the text after the construct is kept; everything before it has been
                ' emitted.
                Line = DwPartP1
                If Line.Contains("/") = False Then
                    Exit While
                End If
            ElseIf Line.LastIndexOf("R([", Index2) <> -1 Then
                ABtn = Line.LastIndexOf("R", Index2)
                Index1 = Line.IndexOf("²", Index2)
                Fraction_Root = Line.Substring(ABtn, Index1 - ABtn + 1)
                Fraction_Root = Fraction_Root.Substring(2, Fraction_Root.Length - 4)
                UpPartP1 = Line.Substring(0, ABtn)
                DwPartP1 = Line.Substring(Index1 + 1)
                If UpPartP1.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(UpPartP1, Col, xL, YL)
                Else
                    Part_L = Part_L & InsertBasicData(UpPartP1, Col, xL, YL)
                End If
                Part_L = Part_L & BRU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L = Part_L & BRM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L = Part_L & BRL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(BRM)
                Dim xLx As Single = xL
                Fraction_Root = Fraction_Root.Replace("R", "")
                Dim BrIndex As Integer = Fraction_Root.IndexOf("[")
                Dim SlIndex As Integer = Fraction_Root.IndexOf("/")
                Dim UpKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                BrIndex = Fraction_Root.IndexOf("/", BrIndex)
                SlIndex = Fraction_Root.IndexOf("]", BrIndex)
                Dim LOKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                Dim SlBar As String = MBar.PadRight(Math.Max(UpKAZ.Length, LOKAZ.Length), MBar)
                SlBar = LBar & SlBar & RBar
                ' The BRB run covers three extra glyphs, the left bracket, right bracket and '²',
                ' and SpsUpSl is built with the same three extras, so each BRB advances by the
                ' pitch of what it sits over.
                Dim MbrGrk As String = BRB.PadRight(SlBar.Length + 3, BRB)
                Dim SpsUpSl As String
                If UpKAZ.Length > LOKAZ.Length Then
                    SpsUpSl = LBL & " " & UpKAZ & " " & RBM & "²"
                Else
                    SpsUpSl = LBL & " " & LOKAZ & " " & RBM & "²"
                End If
                Dim fCnt As Integer = 0
                For Each Mojiretu As Char In MbrGrk
                    Part_L &= BRB & "@"
                    Part_L &= MyF & "@"
                    Part_L &= Col & "@"
                    Part_L &= xL.ToString & "@"
                    Part_L &= (YL - LFH).ToString & "#"
                    Dim fOnePtch As String = SpsUpSl.Substring(fCnt, 1)
                    xL += Pitch(fOnePtch)
                    fCnt += 1
                Next
                ' Swaps the pitch of the final '²' for that of BRB, so layout resumes at the far
                ' end of the last BRB glyph.
                Dim xLxx As Single = xL + (Pitch(BRB) - Pitch("²"))
                xL = xLx
                Part_L &= LBU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L &= LBM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L &= LBL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(LBM)
                xLx = xL
                Dim XShft As Single() = FractionXLocation(Fraction_Root)
                xL = xLx + XShft(0)
                Part_L &= InsertBasicData(UpKAZ, Col, xL, YL - LFH)
                xL = xLx
                If UpKAZ.Length > LOKAZ.Length Then
                    SpsUpSl = UpKAZ
                Else
                    SpsUpSl = LOKAZ
                End If
                SpsUpSl = " " & SpsUpSl & " "
                fCnt = 0
                For Each Mojiretu As Char In SlBar
                    Part_L &= Mojiretu & "@"
                    Part_L &= MyF & "@"
                    Part_L &= Col & "@"
                    Part_L &= xL.ToString & "@"
                    Part_L &= YL.ToString & "#"
                    Dim fOnePtch As String = SpsUpSl.Substring(fCnt, 1)
                    xL += Pitch(fOnePtch)
                    fCnt += 1
                Next
                xL = xLx + XShft(1)
                Part_L &= InsertBasicData(LOKAZ, Col, xL, YL + LFH)
                ' Advances xLx over ' ', the longer part and ' ' to find where the right bracket
                ' goes.
                For Each Mojiretu As Char In SpsUpSl
                    xLx += Pitch(Mojiretu)
                Next
                xL = xLx
                Part_L &= RBU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L &= RBM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L &= RBL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(RBM)
                Part_L &= "²" & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L &= " " & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L &= " " & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL = xLxx
                Line = DwPartP1
                If Line.Contains("/") = False Then
                    Exit While
                End If
            ElseIf Line.LastIndexOf("!(", Index2) <> -1 Then
                ABtn = Line.LastIndexOf("!(", Index2)
                Index1 = Line.IndexOf(")", Index2)
                ' The substring runs from '(' through the first ')' after the slash; the next step
                ' strips both.
                Dim FractionNumerator As String = Line.Substring(ABtn + 1, Index1 - ABtn)
                FractionNumerator = FractionNumerator.Substring(1, FractionNumerator.Length - 2)
                UpPartP1 = Line.Substring(0, ABtn)
                DwPartP1 = Line.Substring(Index1 + 1)
                If UpPartP1.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(UpPartP1, Col, xL, YL)
                Else
                    Part_L = Part_L & InsertBasicData(UpPartP1, Col, xL, YL)
                End If
                Part_L = Part_L & LBU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L = Part_L & LBM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L = Part_L & LBL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(LBM)
                Dim xLx As Single = xL
                Dim SansCol As String = Col
                Dim NmKAZ As String = InsertData(FractionNumerator)
                Dim SNmKAZ As String() = NmKAZ.Split("#")
                For CNT As Integer = 0 To SNmKAZ.Length - 1
                    Dim Arr As String() = SNmKAZ(CNT).Split("@")
                    Arr(2) = SansCol
                    SNmKAZ(CNT) = Arr(0) & "@" & Arr(1) & "@" & Arr(2) & "@" & CType(Arr(3), Single) + xLx & "@" & Arr(4) & "#"
                Next
                For Each Fg As String In SNmKAZ
                    Part_L &= Fg
                Next
                ' When the content's last '+'/'-' term is a fraction ending in ']', the right
                ' bracket goes after the last RBar record plus its fixed 9.2 pitch, because the
                ' bar extends past the denominator's glyphs; otherwise it goes after the last
                ' record's x plus that glyph's pitch.
                Dim Signs() As Char = {"+"c, "-"c}
                Dim LastKazu As String() = FractionNumerator.Split(Signs)
                Dim FgKAZSltIndx As Integer = 0
                If LastKazu(LastKazu.Length - 1).Contains("/") AndAlso LastKazu(LastKazu.Length - 1).EndsWith("]") Then
                    FgKAZSltIndx = Array.FindLastIndex(SNmKAZ, Function(s) s.Contains(RBar))
                    Dim Sarr As String() = SNmKAZ(FgKAZSltIndx).Split("@")
                    xL = CType(Sarr(3), Single) + Pitch(RBar)
                Else
                    Dim Las1 As String()
                    Las1 = SNmKAZ.Last.Split("@")
                    xL = CType(Las1(3), Single) + Pitch(Las1(0))
                End If
                Part_L = Part_L & RBU & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                Part_L = Part_L & RBM & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                Part_L = Part_L & RBL & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                xL += Pitch(RBM)
                ' A '²' right after the ')' is drawn on the upper row and removed from the
                ' remaining text.
                If Not DwPartP1 = "" AndAlso DwPartP1.Substring(0, 1) = "²" Then
                    Part_L = Part_L & "²" & "@" & MyF & "@" & Col & "@" & xL & "@" & YL - LFH & "#"
                    Part_L = Part_L & " " & "@" & MyF & "@" & Col & "@" & xL & "@" & YL & "#"
                    Part_L = Part_L & " " & "@" & MyF & "@" & Col & "@" & xL & "@" & YL + LFH & "#"
                    xL += Pitch("²")
                    DwPartP1 = DwPartP1.Substring(1)
                End If
                Line = DwPartP1
            ElseIf Line.LastIndexOf("[", Index2) <> -1 Then
                ABtn = Line.LastIndexOf("[", Index2)
                Index1 = Line.IndexOf("]", Index2)
                Fraction_Root = Line.Substring(ABtn, Index1 - ABtn + 1)
                UpPartP1 = Line.Substring(0, ABtn)
                DwPartP1 = Line.Substring(Index1 + 1)
                If UpPartP1.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(UpPartP1, Col, xL, YL)
                Else
                    Part_L = Part_L & InsertBasicData(UpPartP1, Col, xL, YL)
                End If
                Dim xLx As Single = xL
                Dim BrIndex As Integer = Fraction_Root.IndexOf("[")
                Dim SlIndex As Integer = Fraction_Root.IndexOf("/")
                Dim UpKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                Dim exp As New Regex("[ðñòóôõ{}]")
                Dim UpKAZ2 As String = exp.Replace(UpKAZ, "")
                BrIndex = Fraction_Root.IndexOf("/", BrIndex)
                SlIndex = Fraction_Root.IndexOf("]", BrIndex)
                Dim LOKAZ As String = Fraction_Root.Substring(BrIndex + 1, SlIndex - BrIndex - 1)
                Dim LOKAZ2 As String = exp.Replace(LOKAZ, "")
                Dim SlBar As String = MBar.PadRight(Math.Max(UpKAZ2.Length, LOKAZ2.Length), MBar)
                SlBar = LBar & SlBar & RBar
                Dim XShft As Single() = FractionXLocation(Fraction_Root)
                xL = xLx + XShft(0)
                If UpKAZ.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(UpKAZ, Col, xL, YL - LFH)
                Else
                    Part_L = Part_L & InsertBasicData(UpKAZ, Col, xL, YL - LFH)
                End If
                Dim SpsUpSl As String = ""
                If UpKAZ2.Length > LOKAZ2.Length Then
                    SpsUpSl = UpKAZ2
                Else
                    SpsUpSl = LOKAZ2
                End If
                SpsUpSl = " " & SpsUpSl & " "
                xL = xLx
                Dim fCnt As Integer = 0
                Dim xLz As Single
                For Each Mojiretu As Char In SlBar
                    Part_L &= Mojiretu & "@"
                    Part_L &= MyF & "@"
                    Part_L &= Col & "@"
                    Part_L &= xL.ToString & "@"
                    Part_L &= YL.ToString & "#"
                    Dim fOnePtch As String = SpsUpSl.Substring(fCnt, 1)
                    ' An 'r' in a part is drawn as Rt plus a RtBar per radicand character, so the
                    ' bar steps over it by Pitch(Rt) + Pitch(RtBar) − Pitch("1") rather than by
                    ' the pitch of the letter 'r'.
                    If fOnePtch = "r" Then
                        xL += Pitch(Rt) + Pitch(RtBar) - Pitch("1")
                    Else
                        xL += Pitch(fOnePtch)
                    End If
                    fCnt += 1
                Next
                xLz = xL
                xL = xLx + XShft(1)
                If LOKAZ.Contains("r") Then
                    Part_L = Part_L & InsertDataInLineContainingRoot(LOKAZ, Col, xL, YL + LFH)
                Else
                    Part_L = Part_L & InsertBasicData(LOKAZ, Col, xL, YL + LFH)
                End If
                xL = xLz
                Line = DwPartP1
                If Line.Contains("/") = False Then
                    Exit While
                End If
            End If
        End While
        ' Text after the last construct, or the whole line when it has no slash.
        If Line.Contains("r") Then
            Part_L = Part_L & InsertDataInLineContainingRoot(Line, Col, xL, YL)
        Else
            Part_L = Part_L & InsertBasicData(Line, Col, xL, YL)
        End If
        ' Records are separated, not terminated, by '#', so the trailing one is dropped.
        Part_L = Part_L.Substring(0, Part_L.Length - 1)
        ' EqLX takes the x of the first record containing '=', for the next '&' or '$' line; a
        ' line without '=' leaves it unchanged.
        If Part_L.Contains("=") Then
            Dim SMj As String() = Part_L.Split("#")
            Dim IndX As Integer = Array.FindIndex(SMj, Function(s) s.Contains("="))
            Dim DrArr As String() = SMj(IndX).Split("@")
            EqLX = DrArr(3)
        End If
        Return Part_L
    End Function
    ''' <summary>
    ''' Emits one record per character on the given row, advancing xL by each Pitch. Col and xL are
    ''' ByRef, so colour changes and the end position carry back to the caller and into the next
    ''' segment. Example: the Red code followed by '2' at xL = 0 sets Col to Red and emits one '2'
    ''' record at x 0, leaving xL at Pitch("2").
    ''' </summary>
    Private Function InsertBasicData(Line As String, ByRef Col As String, ByRef xL As Single, YL As Single) As String
        Dim OneData As String = ""
        Dim VarForm As String = ""
        For Each Ltr As String In Line
            Dim Selected As String = SelectColor(Ltr)
            If {Blk, Gry, Blu, Red, Grn, Yel}.Any(Function(t) t = Selected) Then
                Col = Selected
            Else
                ' '&' and '$' are written as blanks; their pitch is zero, so they take no room.
                If Ltr = EqSp Then
                    OneData &= " @"
                ElseIf Ltr = EqAlign Then
                    OneData &= " @"
                Else
                    OneData &= Ltr & "@"
                End If
                If AscW(Ltr) > 255 Then VarForm = MeF Else VarForm = MyF
                OneData &= VarForm & "@"
                OneData &= Col & "@"
                OneData &= xL.ToString & "@"
                OneData &= YL.ToString & "#"
                xL += Pitch(Ltr)
            End If
        Next
        Return OneData
    End Function
    ''' <summary>
    ''' Lays out text containing r{...} roots: for each root it emits the text before it, then Rt,
    ''' then one RtBar per radicand character along the baseline, then the radicand itself starting
    ''' just after Rt. Expects every lowercase 'r' to begin an r{...} token, as ArrangeRoot
    ''' produces.
    ''' </summary>
    Private Function InsertDataInLineContainingRoot(Line As String, ByRef Col As String, ByRef xL As Single, YL As Single) As String
        Dim ABtn As Integer
        Dim Index1 As Integer
        Dim Part_L As String = ""
        ABtn = 0
        While (Line.IndexOf("r", ABtn) <> -1)
            ABtn = Line.IndexOf("r", ABtn)
            Dim leftUp As String = ""
            Dim midUp As String = ""
            Dim rightUp As String = ""
            If Line.Substring(ABtn + 1, 1) = "{" Then
                Index1 = Line.IndexOf("}", ABtn)
                If ABtn = 0 Then leftUp = "" Else leftUp = Line.Substring(0, ABtn)
                Dim RootToken As String = Line.Substring(ABtn, Index1 - ABtn + 1)
                midUp = RootToken.Substring(2, RootToken.Length - 3)
                If Index1 = Line.Length - 1 Then rightUp = "" Else rightUp = Line.Substring(Index1 + 1)
            End If
            Part_L = Part_L & InsertBasicData(leftUp, Col, xL, YL)
            Part_L = Part_L & Rt & "@" & MyF & "@" & Col & "@" & xL.ToString & "@" & YL.ToString & "#"
            xL += Pitch(Rt)
            Dim xRt As Single = xL
            For i = 0 To midUp.Length - 1
                Dim Letter As String = midUp.Substring(i, 1)
                Part_L = Part_L & RtBar & "@" & MyF & "@" & Col & "@" & xL.ToString & "@" & YL.ToString & "#"
                xL += Pitch(Letter)
            Next
            ' Layout resumes where the last RtBar ends: the radicand's end with its last
            ' character's pitch replaced by RtBar's. Example: radicand '12' at xRt = 20, pitches 8
            ' and 8, RtBar pitch 10 gives 20 + 16 + 2 = 38.
            Dim xRtR As Single = xL + (Pitch(RtBar) - Pitch(midUp.Substring(midUp.Length - 1, 1)))
            xL = xRt
            Part_L = Part_L & InsertBasicData(midUp, Col, xL, YL)
            xL = xRtR
            Line = rightUp
            ' When no further 'r' follows, the remainder is emitted once after the loop.
            If Not rightUp.Contains("r") Then
                Exit While
            End If
            ' The line now holds only the text after this root, so the search restarts at 0.
            ABtn = 0
        End While
        If Not Line = "" Then
            Part_L = Part_L & InsertBasicData(Line, Col, xL, YL)
        End If
        Return Part_L
    End Function
    ''' <summary>
    ''' Returns a glyph's advance width in layout units. Colour codes, vbCr, '&amp;' and '$' take
    ''' none, a space is fixed at 10 and RBar at 9.2. Anything else is measured with GDI+ on a
    ''' scratch bitmap, using a named system font at size 10 for characters above code 256 and the
    ''' BaseFontName file at 12.5 otherwise.
    ''' </summary>
    Private Function Pitch(Ltr As String) As Single
        Dim Peech As Single
        Select Case Ltr
            Case Blk, Gry, Blu, Red, Grn, Yel, vbCr
                Peech = 0
            Case EqSp, EqAlign
                Peech = 0
            Case " "
                Peech = 10
            Case RBar
                Peech = 9.2
            Case Else
                ' Each call creates and disposes its own bitmap, graphics, font, font collection
                ' and string format, so nothing is kept between calls and the font file is loaded
                ' again every time.
                Dim bmp As New Bitmap(100, 100)
                Dim g As Graphics = Graphics.FromImage(bmp)
                Dim wFont As Font
                Dim fcoll As New PrivateFontCollection()
                'Microsoft YaHei,Meiryo(メイリオ）,Yu Gothic(游ゴシック),Kozuka Gothic Pr6N,Hiragino Kaku Gothic Pro,
                If AscW(Ltr) > 256 Then
                    wFont = New Font("メイリオ", 10)
                Else
                    fcoll.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
                    wFont = New Font(fcoll.Families(0), 12.5)
                End If
                ' Character code 12288 is measured as 'あ'.
                If AscW(Ltr) = 12288 Then Ltr = "あ"
                Dim sf As StringFormat = _
                       New StringFormat(StringFormat.GenericTypographic)
                Dim swidth As Integer = 1000
                Dim sise As SizeF = g.MeasureString(Ltr, wFont, swidth, sf)
                Peech = sise.Width
                wFont.Dispose()
                fcoll.Dispose()
                sf.Dispose()
                g.Dispose()
                bmp.Dispose()
                ' Rounds to one decimal and adds 1. Example: 7.36 becomes 73.6, rounds to 74,
                ' giving 7.4 + 1 = 8.4.
                Peech = Peech * 10
                Dim numb = CType(Peech, Integer)
                Peech = (numb / 10.0F) + 1
        End Select
        Return Peech
    End Function
    ''' <summary>
    ''' Given '[num/den]' with the '[' at index 0, returns the left offsets that centre each part
    ''' within the wider part's width plus 20, which equals the bar's two padding spaces of pitch
    ''' 10. An 'r' counts as Pitch(Rt) and braces count nothing. Example: widths 10 and 30 give a
    ''' span of 50 and offsets 20 and 10.
    ''' </summary>
    Private Function FractionXLocation(Fraction As String) As Single()
        Dim SlIndex As Integer = Fraction.IndexOf("/")
        Dim UpKAZ As String = Fraction.Substring(1, SlIndex - 1)
        Dim BrIndex As Integer = Fraction.IndexOf("]", SlIndex)
        Dim LOKAZ As String = Fraction.Substring(SlIndex + 1, BrIndex - SlIndex - 1)
        Dim Upwidth As Single = 0
        For Each Mojiretu As String In UpKAZ
            Select Case Mojiretu
                Case "r"
                    Upwidth += Pitch(Rt)
                Case "{", "}"
                    Upwidth += 0
                Case Else
                    Upwidth += Pitch(Mojiretu)
            End Select
        Next
        Dim LoWidth As Single = 0
        For Each Mojiretu As String In LOKAZ
            Select Case Mojiretu
                Case "r"
                    LoWidth += Pitch(Rt)
                Case "{", "}"
                    LoWidth += 0
                Case Else
                    LoWidth += Pitch(Mojiretu)
            End Select
        Next
        Dim TOWidth As Single = Math.Max(Upwidth, LoWidth) + 20
        Dim UpShift As Single = (TOWidth - Upwidth) / 2
        Dim LoShift As Single = (TOWidth - LoWidth) / 2
        Return {UpShift, LoShift}
    End Function
    ''' <summary>
    ''' Every case returns its input unchanged; Yel and all other characters come back through Case
    ''' Else. Callers decide whether a character is a colour code by comparing the result with the
    ''' six constants.
    ''' </summary>
    Private Function SelectColor(ByVal aString As String) As String
        Dim ColorCode As String
        Select Case aString
            Case Blk
                ColorCode = Blk
            Case Gry
                ColorCode = Gry
            Case Blu
                ColorCode = Blu
            Case Red
                ColorCode = Red
            Case Grn
                ColorCode = Grn
            Case Else
                ColorCode = aString
        End Select
        Return ColorCode
    End Function
End Class
