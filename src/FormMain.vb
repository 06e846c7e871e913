' Takes a polynomial typed by the user, checks it, and walks the user through factoring it one
' step at a time. Main validates the text with IsOKAsFormula and InputControl, then builds a
' Factorize object and keeps its advice strings (Adv), its expected answer per step (RightAns,
' ended by an "end" entry) and its skip allowance. BtnNext, BtnJudge and BtnThrough move the index
' Odr through those arrays and append text lines to Process and Advice. After each change,
' BuildPaintData turns a list into paint records that the two Paint handlers draw. Pressing F1 in
' the expression box shows every step and the final answer at once. The shared offsets OY and
' OYAdvice scroll each drawing when it is taller than its picture box.
Imports System.IO
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Public Class FormMain
    ''' <summary>
    ''' Index of the current step in RightAns and Adv; BtnNext_Click advances it past blank answers
    ''' and CorrectAnswerHandling advances it after each accepted answer.
    ''' </summary>
    Dim Odr As Integer
    ''' <summary>
    ''' Expected answer for each step as returned by Factorize; a blank entry is a step with nothing
    ''' to type, and the "end" entry marks where the steps stop.
    ''' </summary>
    Dim RightAns As String()
    Dim Adv As String()
    ''' <summary>
    ''' Number of skips used so far; it is compared against HelpTimes, the allowance Factorize
    ''' reports.
    ''' </summary>
    Dim Help As Integer
    Dim HelpTimes As Integer
    ''' <summary>
    ''' Set by Main whenever it has shown an error and reset the form, so callers that continue
    ''' after Main can stop.
    ''' </summary>
    Dim Err As Boolean
    Dim Warning As Boolean = False
    Dim WarningMsg As String
    ''' <summary>
    ''' Set when a ^ keystroke is swallowed, so that a following 2 is replaced by the superscript
    ''' character in Exp2; it is cleared only when that 2 arrives.
    ''' </summary>
    Dim IsPushedHat As Boolean
    Dim Exp2 As String = "²"
    ''' <summary>
    ''' Circled-number prefixes for advice lines, indexed by step number, which gives room for
    ''' twelve steps.
    ''' </summary>
    Dim Nmbr As String() = {"①", "②", "③", "④", "⑤", "⑥", "⑦", "⑧", "⑨", "⑩", "⑪", "⑫"}
    ''' <summary>
    ''' Gate for PicProcess_Paint: while False the box is only cleared, even though ProcessData
    ''' still holds the previous records.
    ''' </summary>
    Dim Permit As Boolean
    ''' <summary>
    ''' Vertical offset applied to the process drawing; it is zero or negative, and negative values
    ''' shift the content up.
    ''' </summary>
    Dim OY As Single
    Dim OYAdvice As Single
    ''' <summary>
    ''' Marker looked for in the first paint record; when present, the painters start drawing 20
    ''' units down instead of 10.
    ''' </summary>
    Const Bar As String = "¥" '水平線

    '方程式を説明する連続文字列
    Dim Process As New List(Of String)
    ''' <summary>
    ''' Paint records produced by BuildPaintData from Process: one string per line, pieces joined by
    ''' '#', each piece holding five '@'-separated fields.
    ''' </summary>
    Dim ProcessData As New List(Of String)
    'アドバイスを説明する連続文字列
    Dim Advice As New List(Of String)
    ''' <summary>
    ''' Paint records for the advice box, in the same format as ProcessData; an empty list makes
    ''' PicAdvice_Paint just clear the box.
    ''' </summary>
    Dim AdviceData As New List(Of String)

    'MyFont
    Dim MyFont As Drawing.Font
    Dim BaseFont As New PrivateFontCollection
    ''' <summary>
    ''' Font tags stored in the second field of each paint record; MyF selects the private font and
    ''' any other tag selects the system font.
    ''' </summary>
    Const MyF As String = "MyF"
    Const MeF As String = "MeF"
    'BrushColor
    Const Blk As String = "ð"
    Const Gry As String = "ñ"
    Const Blu As String = "ò"
    Const Red As String = "ó"
    Const Grn As String = "ô"
    Const Yel As String = "õ"

    ''' <summary>
    ''' Picture height minus content height; a negative value is the farthest the content can be
    ''' shifted up.
    ''' </summary>
    Dim MaxOY, MaxOYAdvice As Single
    Const LFU As Integer = 22 'フォントサイズ 11 で間隔の大きさ 22
    Const LFH As Integer = 11 'フォントサイズ 20 でも間隔の大きさ  22 にしたい
    ''' <summary>
    ''' Scratch value for the wheel handler, clamped to the scroll bar's range before it is written
    ''' back.
    ''' </summary>
    Dim MouseValue As Integer
    Const BaseFontName As String = "MathAppli.ttf"

    ''' <summary>
    ''' Width and baseline of the line under the final answer; FinalAnswer measures them and
    ''' PicProcess_Paint draws the line with them.
    ''' </summary>
    Dim KotaeLineMeasure, KotaeLineYL As Single

    ''' <summary>
    ''' Places every control in a chain, each one relative to the one before it with the same gap
    ''' Gp1, so moving or resizing one control shifts all that follow.
    ''' </summary>
    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        '決め値
        Dim Gp1 As Integer = 12 '端から空ける量は同じ

        Dim TxtEqWidth As Integer = 230
        Dim TxtEqHeight As Integer = 27
        Dim PicProcessWidth As Integer = 370
        Dim PicProcessHeight As Integer = 300

        Dim PicAdviceWidth As Integer = 370
        Dim PicAdviceHeight As Integer = 100
        Dim BtnWidth As Integer = 80
        Dim BtnHeight As Integer = 30

        'Fonts
        BaseFont.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
        ' LFH + 1.5 = 12.5 pt. The font needs the collection, which is disposed when the form closes.
        Dim BFont As New Drawing.Font(BaseFont.Families(0), LFH + 1.5) '12.5

        With LblExpression
            .Location = New Drawing.Point(Gp1, MenuStrip1.Location.Y + MenuStrip1.Height + Gp1)
        End With

        With TxtEq
            .Location = New Drawing.Point(LblExpression.Location.X, LblExpression.Location.Y + LblExpression.Height)
            .Size = New Drawing.Size(TxtEqWidth, TxtEqHeight)
            .Font = BFont
        End With

        With LblProcess
            .Location = New Drawing.Point(TxtEq.Location.X, TxtEq.Location.Y + TxtEq.Height + Gp1)
        End With

        With PicProcess
            .Location = New Drawing.Point(LblProcess.Location.X, LblProcess.Location.Y + LblProcess.Height)
            .Width = PicProcessWidth
            .Height = PicProcessHeight
            .BackColor = Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.FixedSingle
        End With

        With VSBProcess
            ' Making the scroll bar a child of the picture box is what lets PictureBox_MouseWheel
            ' find it through pb.Controls.
            .Parent = PicProcess
            .Location = New Drawing.Point(PicProcess.Width - .Width, 0)
            .Height = PicProcess.Height
            .Enabled = False
        End With

        With LblAdv
            .Location = New Drawing.Point(PicProcess.Location.X + PicProcess.Width + Gp1, LblProcess.Location.Y)
        End With

        With PicAdvice
            .Location = New Drawing.Point(PicProcess.Location.X + PicProcess.Width + Gp1, PicProcess.Location.Y)
            .Size = New Drawing.Size(PicAdviceWidth, PicAdviceHeight)
            .BackColor = Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.FixedSingle
        End With

        With VSBAdvice
            .Parent = PicAdvice
            .Location = New Drawing.Point(PicAdvice.Width - .Width, 0)
            .Height = PicAdvice.Height
            .Enabled = False
        End With

        With BtnStart
            .Location = New Drawing.Point(PicAdvice.Location.X, PicAdvice.Location.Y + PicAdvice.Height + Gp1)
            .Size = New Size(BtnWidth, BtnHeight)
        End With

        With BtnNext
            .Location = New Drawing.Point(BtnStart.Location.X, BtnStart.Location.Y + BtnStart.Height + Gp1)
            .Size = New Size(BtnWidth, BtnHeight)
        End With

        With LblDmy
            .Location = New Drawing.Point(BtnNext.Location.X + Gp1, BtnNext.Location.Y)
            .Visible = False
        End With

        With LblAns
            .Location = New Drawing.Point(BtnNext.Location.X, BtnNext.Location.Y + BtnNext.Height + Gp1)
        End With

        With LblRemain
            .Location = New Drawing.Point(LblAns.Location.X + LblAns.Width, LblAns.Location.Y)
        End With

        With TxtMyAns
            .Location = New Drawing.Point(LblAns.Location.X, LblAns.Location.Y + LblAns.Height)
            .Size = New Drawing.Size(TxtEqWidth, TxtEqHeight)
            .Font = BFont
        End With

        With BtnJudge
            .Location = New Drawing.Point(TxtMyAns.Location.X, TxtMyAns.Location.Y + TxtMyAns.Height + Gp1)
            .Size = New Size(BtnWidth, BtnHeight)
        End With

        With BtnThrough
            .Location = New Drawing.Point(BtnJudge.Location.X + BtnJudge.Width + Gp1, BtnJudge.Location.Y)
            .Size = New Size(BtnWidth, BtnHeight)
        End With

        ' Stretches the process box so its bottom lines up with BtnJudge; its scroll bar must be
        ' resized to match, or it would stop short.
        PicProcess.Height = BtnJudge.Location.Y + BtnJudge.Height - PicProcess.Location.Y
        VSBProcess.Height = PicProcess.Height

        ' Restores the position saved in FormMain_Closed.
        Left = My.Settings.Left
        Top = My.Settings.Top

        ' Client size is the right edge of the advice box and the bottom of BtnJudge, each plus
        ' one gap.
        ClientSize = New Drawing.Size(PicAdvice.Location.X + PicAdvice.Width + Gp1, BtnJudge.Location.Y + BtnJudge.Height + Gp1)

        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False

        ' Puts the controls in their starting state before the form is first shown.
        Reset()
    End Sub

    ''' <summary>
    ''' Runs both checks on the typed expression and, if both pass, loads the solution data from
    ''' Factorize, draws the opening line and zeroes the step and skip counters.
    ''' </summary>
    Private Sub Main()
        Dim MyEq As String
        Dim IsCorrect As IsOKAsFormula
        Dim MyMsgList As List(Of String)
        Dim MyMsg As String
        Dim InCntrl As InputControl
        Dim Mst As Factorize
        Dim InputErrorMsg As String
        Dim MsgResult As Boolean
        Dim Builder As BuildPaintData

        ' Cleared on every run so a failure from an earlier expression does not block this one.
        Err = False

        ' Any runtime error from here on goes to ErrorHandler. It resets the form and sets Err,
        ' which TxtEq_PreviewKeyDown and BtnNext_Click check.
        On Error GoTo ErrorHandler

        MyEq = Trim(TxtEq.Text)

        '正しい数式かを判断する
        IsCorrect = New IsOKAsFormula(MyEq)

        If Not IsCorrect.ResultIsCorrect Then
            '正しくない場合はエラーメッセージを出し、終える
            BtnNext.Enabled = False

            MyMsgList = IsCorrect.ResultErrorMessage

            MyMsg = ""

            For Each ShowMsg As String In MyMsgList
                MyMsg = MyMsg & ShowMsg & vbCrLf
            Next

            MyMsg = MyMsg & "もう一度式を入れ直してください。"
            ' The form is reset and Err set only when the dialog returns OK; any other result lets
            ' execution fall through to the next check.
            MsgResult = MessageBoxShowResult(MyMsg)
            If MsgResult Then
                Reset()
                Err = True
                Exit Sub
            End If
        End If

        '入力規制に合うかを判断する、合う時は ResultPermit が true を返す
        InCntrl = New InputControl(MyEq)

        If Not InCntrl.ResultPermit Then
            '正しくない場合はエラーメッセージを出し、終える
            InputErrorMsg = ""

            For Each ShowMsg As String In InCntrl.ResultMessage
                InputErrorMsg = InputErrorMsg & ShowMsg & vbCrLf
            Next

            InputErrorMsg = InputErrorMsg & "もう一度式を入れ直してください。"
            MsgResult = MessageBoxShowResult(InputErrorMsg)

            If MsgResult Then
                Reset()
                Err = True
                Exit Sub
            End If
        End If

        Mst = New Factorize(MyEq)

        ' First process line: the expression followed by the announcement text; BuildPaintData
        ' needs the picture box to lay out the records.
        Process.Add(MyEq & " を因数分解します。")
        Builder = New BuildPaintData(Process, PicProcess)
        ProcessData = Builder.Result
        Permit = True
        PicProcess.Invalidate()

        '今、出来上がった ProcessData をもとに、VSBar のパラメータを調整する
        SetVSBProcess()

        ' Adv and RightAns are read in step with each other through Odr, so entry n of each
        ' belongs to the same step.
        Adv = Mst.ResultAdv
        RightAns = Mst.ResultRightAns

        HelpTimes = Mst.ResultHelpTimes

        '今のヒント回数を書く
        BtnThrough.Text = "スルー(" & HelpTimes & ")"

        Odr = 0
        Help = 0

        ' The restated expression is skipped when Factorize reports that factoring is impossible.
        ' It is added after ProcessData was built, so it appears only when a later step rebuilds
        ' the records.
        If Adv(0) <> "因数分解はできません！" Then
            Process.Add(Space(2) & MyEq)
        End If

        Exit Sub

' Reached on any runtime error after the On Error statement; the same reset-and-flag path as the
' validation failures.
ErrorHandler:
        BtnNext.Enabled = False

        Dim ErrMsg As String
        ErrMsg = "申し訳ありません。エラーです。" & vbCrLf & "問題を替えてください。"
        MsgResult = MessageBoxShowResult(ErrMsg)
        Reset()
        Err = True

    End Sub

    ''' <summary>
    ''' Returns True only for DialogResult.OK; callers use that result to decide whether to reset.
    ''' </summary>
    Private Function MessageBoxShowResult(msg As String) As Boolean
        Dim result As DialogResult
        result = MessageBox.Show(Me, msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        If result = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the form to the input state: empty expression, step controls disabled, both text
    ''' lists emptied and both scroll offsets zeroed.
    ''' </summary>
    Private Sub Reset()
        TxtEq.Text = ""
        TxtEq.Enabled = True
        TxtEq.Focus()

        ' Must come after the text is cleared, because clearing TxtEq raises TxtEq_TextChanged,
        ' which enables BtnStart.
        BtnStart.Enabled = False
        BtnNext.Enabled = False
        BtnJudge.Enabled = False
        BtnThrough.Text = "スルー"
        BtnThrough.Enabled = False

        TxtMyAns.Text = ""
        TxtMyAns.Enabled = False

        LblRemain.Text = ""

        '式変形のイメージのエリアをクリアする
        Process.Clear()
        ' ProcessData is left as it is; setting Permit to False is what hides it.
        Permit = False
        PicProcess.Invalidate()

        'アドバイスのエリアをクリアする
        Advice.Clear()
        AdviceData.Clear()
        PicAdvice.Invalidate()
        VSBAdvice.Enabled = False
        OYAdvice = 0

        VSBProcess.Enabled = False
        OY = 0

    End Sub

    ''' <summary>
    ''' Draws every piece of every record at its stored x and y, offset by LeftMargin and LF. For
    ''' example, with LF 10, a piece with x 30 and y 22 is drawn at (40, 32). Lines that mention the
    ''' answer get an underline.
    ''' </summary>
    Private Sub PicProcess_Paint(sender As Object, e As PaintEventArgs) Handles PicProcess.Paint
        If Not Permit Then
            e.Graphics.Clear(Drawing.SystemColors.Window)
            Exit Sub
        End If

        ' Applied only when scrolled, so the top of the content rises by the absolute value of OY.
        If OY < 0 Then
            e.Graphics.TranslateTransform(0, OY)
        End If

        Dim LeftMargin, LF As Single

        LeftMargin = 10

        ' Only the first record decides the top gap, and the same gap applies to every line.
        If ProcessData(0).Contains(Bar) Then
            LF = 20 '線を書く場合は行間を広める。
        Else
            LF = LeftMargin
        End If

        Dim FontSize As Single = 10
        ' Scale is 10 / 10 = 1, so the stored coordinates are used unchanged.
        Dim Scale As Single = FontSize / 10 '== 1

        'MyFont
        Dim FontCollection As New PrivateFontCollection
        FontCollection.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
        Me.MyFont = New Drawing.Font(FontCollection.Families(0), LFH + 1.5) '12.5

        '他のフォント
        Dim MeiriaFont As New Drawing.Font("メイリオ", FontSize)

        For Each MyPaintData As String In ProcessData
            Dim OneLine As String() = MyPaintData.Split("#"c)
            For Each PaintStruc As String In OneLine
                Dim PaintData As String() = PaintStruc.Split("@"c)

                Dim Str As String = PaintData(0)
                Dim Fnt As String = PaintData(1)
                Dim Fnt2 As Drawing.Font
                If Fnt = MyF Then
                    Fnt2 = MyFont
                Else
                    Fnt2 = MeiriaFont
                End If
                Dim Bsh As String = PaintData(2)

                Dim Bsh2 As Brush = Brushes.Black
                Select Case Bsh
                    Case Blk
                        Bsh2 = Brushes.Black
                    Case Gry
                        Bsh2 = Brushes.Gray
                    Case Blu
                        Bsh2 = Brushes.Blue
                    Case Red
                        Bsh2 = Brushes.Crimson
                    Case Grn
                        Bsh2 = Brushes.LimeGreen
                    Case Yel
                        Bsh2 = Brushes.Yellow
                End Select
                Dim PointX, PointY As Single
                ' Field 3 is x and field 4 is y; field 0 is the text and fields 1 and 2 are the
                ' font and brush tags.
                PointX = LeftMargin + CSng(PaintData(3)) * Scale
                PointY = LF + CSng(PaintData(4)) * Scale
                e.Graphics.SmoothingMode = SmoothingMode.HighQuality
                e.Graphics.DrawString(Str, Fnt2, Bsh2, PointX, PointY)
            Next

            ' A line containing 答 gets a black underline and any other matching line a crimson
            ' one, drawn at the position FinalAnswer measured.
            If MyPaintData.Contains("答") OrElse MyPaintData.Contains("正") Then
                '答がある場合には、答の下に水平線を引く
                Dim Margin As Integer = 5
                ' The line runs from LeftMargin + 45 to LeftMargin + KotaeLineMeasure + 55. With
                ' KotaeLineMeasure 100, that is x 55 to x 165.
                Dim Start As Point = New Point(-Margin + CInt(LeftMargin) + 50, CInt(KotaeLineYL + LF))
                Dim Fin As Point = New Point(CInt(LeftMargin + KotaeLineMeasure) + 50 + Margin, CInt(KotaeLineYL + LF))
                Dim Pn As Pen
                If MyPaintData.Contains("答") Then
                    Pn = New Pen(Color.Black)
                Else
                    Pn = New Pen(Color.Crimson)
                End If
                e.Graphics.DrawLine(Pn, Start, Fin)
                Pn.Dispose()
            End If
        Next
        FontCollection.Dispose()
        MyFont.Dispose()
        MeiriaFont.Dispose()
    End Sub

    ''' <summary>
    ''' Same record format and drawing loop as PicProcess_Paint, with two differences: an unknown
    ''' brush tag falls to yellow instead of black, and no underline is drawn.
    ''' </summary>
    Private Sub PicAdvice_Paint(sender As Object, e As PaintEventArgs) Handles PicAdvice.Paint
        If AdviceData.Count = 0 Then
            e.Graphics.Clear(Drawing.SystemColors.Window)
            Exit Sub
        End If

        ' As in the process box, the offset is only applied when negative.
        If OYAdvice < 0 Then
            e.Graphics.TranslateTransform(0, OYAdvice)
        End If

        Dim LeftMargin, LF As Single

        LeftMargin = 10
        LF = LeftMargin

        If AdviceData(0).Contains(Bar) Then
            LF = 20 '線を書く場合は行間を広める。
        End If

        Dim FontSize As Single = 10
        Dim Scale As Single = FontSize / 10 '== 1

        'MyFont
        Dim FontCollection As New PrivateFontCollection
        FontCollection.AddFontFile(Application.StartupPath & "\Parts\" & BaseFontName)
        Me.MyFont = New Drawing.Font(FontCollection.Families(0), LFH + 1.5) '12.5

        '他のフォント
        Dim MeiriaFont As New Drawing.Font("メイリオ", FontSize)

        For Each MyPaintData As String In AdviceData
            Dim OneLine As String() = MyPaintData.Split("#"c)
            For Each PaintStruc As String In OneLine
                Dim PaintData As String() = PaintStruc.Split("@"c)
                Dim Str As String = PaintData(0)
                Dim Fnt As String = PaintData(1)
                'My Or Me
                Dim Fnt2 As Drawing.Font
                If Fnt = MyF Then
                    Fnt2 = MyFont
                Else
                    Fnt2 = MeiriaFont
                End If

                Dim Bsh As String = PaintData(2)
                Dim Bsh2 As Brush = Brushes.Black
                Select Case Bsh
                    Case Blk
                        Bsh2 = Brushes.Black
                    Case Gry
                        Bsh2 = Brushes.Gray
                    Case Blu
                        Bsh2 = Brushes.Blue
                    Case Red
                        Bsh2 = Brushes.Crimson
                    Case Grn
                        Bsh2 = Brushes.LimeGreen
                    Case Else
                        Bsh2 = Brushes.Yellow
                End Select
                Dim PointX, PointY As Single
                PointX = LeftMargin + CSng(PaintData(3)) * Scale
                PointY = LF + CSng(PaintData(4)) * Scale
                e.Graphics.SmoothingMode = SmoothingMode.HighQuality
                e.Graphics.DrawString(Str, Fnt2, Bsh2, PointX, PointY)
            Next

        Next
        FontCollection.Dispose()
        MyFont.Dispose()
        MeiriaFont.Dispose()
    End Sub

    'PicxxxxData を用いて、 Picture 世界の高さを決める
    Private Function GetWorldHeight(Data As List(Of String)) As Single
        Dim WorldHeight As Single
        '一番下にある文字列の高さ・・・Picture に表示できる最大值であるので
        Dim LastLinePaintData As String() = Data.Last.Split("#"c) '行末は#で終わっている
        Dim LastLineLastString As String() = LastLinePaintData.Last.Split("@"c) 'ある行の最後の文字列
        WorldHeight = CSng(LastLineLastString(4)) + LFH + LFU + LFU
        Return WorldHeight
    End Function

    Private Sub SetVSBProcess()
        ' Example: a box 300 high and content 355 high give MaxOY -55. OY is then set to -55 with
        ' the bar at its Maximum, so the newest lines show at the bottom.
        MaxOY = PicProcess.Height - GetWorldHeight(ProcessData)
        If MaxOY < 0 Then
            OY = MaxOY
            VSBProcess.Enabled = True
            VSBProcess.Value = VSBProcess.Maximum
        Else
            VSBProcess.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same rule as SetVSBProcess, applied to the advice box.
    ''' </summary>
    Private Sub SetVSBAdvice()
        MaxOYAdvice = PicAdvice.Height - GetWorldHeight(AdviceData)
        If MaxOYAdvice < 0 Then
            OYAdvice = MaxOYAdvice
            VSBAdvice.Enabled = True
            VSBAdvice.Value = VSBAdvice.Maximum
        Else
            VSBAdvice.Enabled = False
        End If
    End Sub

    Private Sub VSBProcess_Scroll(sender As Object, e As ScrollEventArgs) Handles VSBProcess.Scroll
        ' Maps the bar position linearly onto 0..MaxOY. With Maximum 100, Value 50 and MaxOY -55,
        ' OY is -27.5.
        OY = VSBProcess.Value * MaxOY / VSBProcess.Maximum
        PicProcess.Invalidate()
    End Sub

    Private Sub VSBAdvice_Scroll(sender As Object, e As ScrollEventArgs) Handles VSBAdvice.Scroll
        OYAdvice = VSBAdvice.Value * MaxOYAdvice / VSBAdvice.Maximum
        PicAdvice.Invalidate()
    End Sub

    ''' <summary>
    ''' Moves whichever box's scroll bar is under the wheel by 5 per notch, upward for a positive
    ''' delta, keeps the value within Minimum..Maximum, and recomputes that box's offset with the
    ''' same mapping as the Scroll handlers.
    ''' </summary>
    Private Sub PictureBox_MouseWheel(sender As Object, e As MouseEventArgs) Handles PicProcess.MouseWheel, PicAdvice.MouseWheel
        Dim pb As PictureBox = CType(sender, PictureBox)
        Dim MyVSB As New VScrollBar

        '該当するマウスホイールを持つオブジェクトの該当するVSBarを識別する
        For Each ctl As Control In pb.Controls
            If TypeOf ctl Is VScrollBar Then
                MyVSB = CType(ctl, VScrollBar)

            End If
        Next

        'VSBar が隠れていればスクロールできないようにする
        If MyVSB.Enabled = False Then
            Exit Sub
        End If

        '座標を変える
        MouseValue = MyVSB.Value '座標値を記憶し
        If e.Delta > 0 Then '記憶値を変える
            MouseValue -= 5
        Else
            MouseValue += 5
        End If
        If MouseValue >= MyVSB.Maximum Then
            MouseValue = MyVSB.Maximum
        End If
        If MouseValue <= MyVSB.Minimum Then
            MouseValue = MyVSB.Minimum
        End If
        MyVSB.Value = MouseValue
        'VSBar の座標を変える
        If MyVSB Is VSBProcess Then
            OY = VSBProcess.Value * MaxOY / VSBProcess.Maximum
        Else
            OYAdvice = VSBAdvice.Value * MaxOYAdvice / VSBAdvice.Maximum
        End If
        '再表示
        pb.Invalidate()
    End Sub

    Private Sub もう一度AToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles もう一度AToolStripMenuItem.Click
        Reset()
    End Sub

    Private Sub 閉じるCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 閉じるCToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub 操作説明MToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 操作説明MToolStripMenuItem.Click
        ' Opens the PDF with the shell's default handler for that file type.
        System.Diagnostics.Process.Start(Application.StartupPath & "\Parts\因数分解指南操作説明書.pdf")
    End Sub

    Private Sub バージョン情報AToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles バージョン情報AToolStripMenuItem.Click
        ' Shown modally, then disposed before the handler returns.
        With AboutBox1
            .ShowDialog(Me)
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' An empty expression only re-enables input. Otherwise input is locked and Main runs; BtnNext
    ''' is enabled first so that Main's error paths can disable it again.
    ''' </summary>
    Private Sub BtnStart_Click(sender As Object, e As EventArgs) Handles BtnStart.Click
        If TxtEq.Text = "" Then
            '式が入っていないので、入力可の状態にし、入力が可能な状態にする
            TxtEq.Enabled = True
            TxtEq.Select()
        Else
            '式が入っている状態
            BtnNext.Enabled = True '１度だけ使用可能とする
            TxtEq.Enabled = False
            BtnStart.Enabled = False
            Main()
        End If
    End Sub

    ''' <summary>
    ''' F1 shows the whole solution at once: every advice line, every non-blank step answer, and the
    ''' final answer.
    ''' </summary>
    Private Sub TxtEq_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TxtEq.PreviewKeyDown
        If e.KeyCode = Keys.F1 Then
            Main()

            If Err Then
                Exit Sub
            End If

            If Warning Then
                Exit Sub
            End If

            Dim i As Integer
            Dim Builder As BuildPaintData
            'アドバイスの文字列を作る
            For i = 0 To Adv.Length - 1
                Advice.Add(Nmbr(i) & Adv(i))
            Next

            'ProcessData を作る
            i = 0
            ' Stops at the "end" entry, leaving i on its index. For example, with RightAns {"a",
            ' "", "b", "end"}, i ends at 3 and only "a" and "b" are added.
            While RightAns(i) <> "end"
                If RightAns(i) <> "" Then
                    Process.Add(Space(1) & "=" & RightAns(i))
                End If
                i += 1
            End While

            Builder = New BuildPaintData(Process, PicProcess)
            ProcessData = Builder.Result
            Permit = True
            PicProcess.Invalidate()
            SetVSBProcess()

            Builder = New BuildPaintData(Advice, PicAdvice)
            AdviceData = Builder.Result
            PicAdvice.Invalidate()
            SetVSBAdvice()

            ' Adv has an entry at the "end" index as well; when it is the impossible-to-factor
            ' message, that text is the answer, and otherwise the answer is the entry just before
            ' "end".
            If Adv(i) = "因数分解はできません！" Then
                FinalAnswer("因数分解不可能")
            Else
                FinalAnswer(RightAns(i - 1))
            End If

            BtnStart.Enabled = False
            TxtEq.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the next advice line and, for a step that expects input, a masked placeholder of the
    ''' answer. It then switches the buttons so the user must judge or skip before the next click.
    ''' </summary>
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        'TxtBoxMyAns に入っている値を評価する
        TxtMyAns.Enabled = True
        TxtMyAns.Select()
        ' Makes Enter in the answer box trigger BtnJudge.
        AcceptButton = BtnJudge

        If Err Then
            Exit Sub
        End If
        'ProcessSpace に今の設問とする説明文をアップデートする
        'AdviceSpace に今の設問の解説をアップデートする
        Dim Builder As BuildPaintData

        'アドバイススペース
        Advice.Add(Nmbr(Odr) & Adv(Odr))
        Builder = New BuildPaintData(Advice, PicAdvice)
        AdviceData = Builder.Result
        PicAdvice.Invalidate()
        SetVSBAdvice()

        '計算スペース
        If RightAns(Odr) <> "" Then '今回の解答が空白でない場合

            ' Reaching "end" here ends the exercise as not factorable.
            If RightAns(Odr) = "end" Then '最後の解答を得て終わる場合

                FinalAnswer("因数分解不可能")
                BtnNext.Enabled = False
                TxtMyAns.Enabled = False

                Exit Sub

            End If

            ' Asterisk masks the expected answer so only its length is visible;
            ' CorrectAnswerHandling later replaces this last line.
            Process.Add(Space(1) & "=" & Asterisk(RightAns(Odr)))
            Builder = New BuildPaintData(Process, PicProcess)
            ProcessData = Builder.Result
            Permit = True
            PicProcess.Invalidate()
            SetVSBProcess()

            BtnNext.Enabled = False
            BtnJudge.Enabled = True
            ' Skipping stays available only while the number of skips used is below the allowance.
            If Help < HelpTimes Then
                BtnThrough.Enabled = True
            Else
                BtnThrough.Enabled = False
            End If

        Else

            Odr += 1

        End If

    End Sub

    ''' <summary>
    ''' An empty entry only shows the prompt tooltip; otherwise IsEquivalent decides between
    ''' accepting the answer and showing it as wrong.
    ''' </summary>
    Private Sub BtnJudge_Click(sender As Object, e As EventArgs) Handles BtnJudge.Click
        Dim MyAns As String
        MyAns = TxtMyAns.Text

        If MyAns = "" Then
            TxtMyAns.Select()
            WrongAnswerShow(MyAns)
            Exit Sub
        End If

        If IsEquivalent(MyAns, RightAns(Odr)) Then
            CorrectAnswerHandling(MyAns)
        Else
            '間違いの表示
            TxtMyAns.SelectAll()
            TxtMyAns.Select()
            WrongAnswerShow(MyAns)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Replaces the masked placeholder, which is the last Process line, with the accepted text. It
    ''' then advances Odr and, if the next entry is "end", writes the final answer and the last
    ''' advice line.
    ''' </summary>
    Private Sub CorrectAnswerHandling(MyAns As String)

        Dim Builder As BuildPaintData

        ' Remove deletes the first element equal to the last one; the placeholder is expected to
        ' be that element.
        Process.Remove(Process.Last)
        Process.Add(Space(1) & "=" & MyAns)
        Builder = New BuildPaintData(Process, PicProcess)
        ProcessData = Builder.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()

        BtnJudge.Enabled = False
        BtnNext.Enabled = True
        BtnNext.Select()
        BtnThrough.Enabled = False
        TxtMyAns.Text = ""
        TxtMyAns.Enabled = False

        Odr += 1

        ' Adv is read at the "end" index here, so it must hold one more entry than the steps that
        ' come before "end".
        If RightAns(Odr) = "end" Then

            FinalAnswer(MyAns)

            Advice.Add(Nmbr(Odr) & Adv(Odr))
            Builder = New BuildPaintData(Advice, PicAdvice)
            AdviceData = Builder.Result
            PicAdvice.Invalidate()
            SetVSBAdvice()

            BtnNext.Enabled = False
            BtnJudge.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the message just below the answer box; ToolTip1_Draw paints it because OwnerDraw is
    ''' set.
    ''' </summary>
    Private Sub WrongAnswerShow(Message As String)

        Dim ShowPlace As Point = New Point(0, 0 + TxtMyAns.Height)

        Dim WA As String

        If Message = "" Then
            WA = "式を入れてください。"
        Else
            WA = Message & "　は、まちがいです。"
        End If

        ToolTip1.OwnerDraw = True
        ToolTip1.Show(WA, TxtMyAns, ShowPlace)

    End Sub

    ''' <summary>
    ''' Uses one skip and treats the expected answer as if the user had typed it. Help is
    ''' incremented before the check, so the label shows what remains; for example, with an
    ''' allowance of 2, the first skip shows 1.
    ''' </summary>
    Private Sub BtnThrough_Click(sender As Object, e As EventArgs) Handles BtnThrough.Click
        '回数制限有りで、本当にスルーしたいその設問の解答にセットする
        Help += 1

        If Help <= HelpTimes Then
            BtnThrough.Enabled = False
            BtnThrough.Text = "スルー(" & (HelpTimes - Help).ToString & ")"
            CorrectAnswerHandling(RightAns(Odr))
        End If

        ToolTip1.Hide(TxtMyAns)

    End Sub

    ''' <summary>
    ''' Accepts an exact match or one of three structural matches: two brace groups in either order,
    ''' one parenthesised group, or two adjacent parenthesised groups in either order. Inner parts
    ''' go through MathFunction.DescendingOrder before they are compared. Three or more parentheses
    ''' never match unless the strings are identical.
    ''' </summary>
    Private Function IsEquivalent(MyAns As String, RA As String) As Boolean
        Dim Mch As Boolean = False

        If RA = MyAns Then
            Mch = True
        Else
            '不正解ならば答を区切ってみる

            If RA.Contains("}{") And MyAns.Contains("}{") Then
                '区切り文字でわけた
                Dim Ar As String() = FmIntoBracket(RA, "{")
                '    Ar(0) = 答数式（複雑）の頭の数式部分
                '    Ar(1) = 答数式（複雑）の真ん中の分母部分
                '    Ar(2) = 答数式（複雑）の終わりの分子部分

                '分子と分母を入れ替えた時も可とする
                Dim MAr As String() = FmIntoBracket(MyAns, "{")
                '    MAr(0) = 答数式（複雑）の頭の数式部分
                '    MAr(1) = 答数式（複雑）の真ん中の分母部分
                '    MAr(2) = 答数式（複雑）の終わりの分子部分

                If MAr.Length = Ar.Length AndAlso (Ar(0) = MAr(0) And Ar(1) = MAr(2) And Ar(2) = MAr(1) And MAr(3) = "") Then
                    Mch = True
                Else
                    Mch = False
                End If

            Else
                Dim Open1 As Integer
                For Each S As Char In RA
                    If S = "(" Then
                        Open1 += 1
                    End If
                Next
                Dim Open2 As Integer
                For Each S As Char In MyAns
                    If S = "(" Then
                        Open2 += 1
                    End If
                Next
                ' Different numbers of "(" are rejected before any splitting.
                If Open1 <> Open2 Then
                    Mch = False
                Else
                    Select Case Open1
                        Case 0
                            If RA = MyAns Then
                                Mch = True
                            Else
                                Mch = False
                            End If
                        Case 1
                            ' Example: "2(x+1)" splits into {"2", "x+1", ""}; the head, the
                            ' normalized group and the tail must each match.
                            Dim Ar As String() = FmIntoBracket(RA, "(")
                            Dim MAr As String() = FmIntoBracket(MyAns, "(")
                            Ar(1) = MathFunction.DescendingOrder(Ar(1))
                            MAr(1) = MathFunction.DescendingOrder(MAr(1))
                            If MAr.Length = Ar.Length AndAlso (Ar(0) = MAr(0) And
                            Ar(1) = MAr(1) And
                            Ar(2) = MAr(2)) Then
                                Mch = True
                            Else
                                Mch = False
                            End If
                        Case 2
                            ' Two groups must be adjacent; two separated groups leave Mch False.
                            If RA.Contains(")(") And MyAns.Contains(")(") Then
                                '＝Ａ（Ｂ）（Ｃ）のみ有効にする
                                Dim Ar As String() = FmIntoBracket(RA, "(")
                                Ar(1) = MathFunction.DescendingOrder(Ar(1))
                                Ar(2) = MathFunction.DescendingOrder(Ar(2))
                                Dim MAr As String() = FmIntoBracket(MyAns, "(")
                                MAr(1) = MathFunction.DescendingOrder(MAr(1))
                                MAr(2) = MathFunction.DescendingOrder(MAr(2))
                                ' VB gives And priority over Or, so the inner test is (same order)
                                ' Or (swapped order). Example: "3(x+1)(x-2)" and "3(x-2)(x+1)"
                                ' both split into four pieces and match through the swapped pair.
                                If MAr.Length = Ar.Length AndAlso (Ar(0) = MAr(0) And
                                (Ar(1) = MAr(1) And Ar(2) = MAr(2) Or Ar(1) = MAr(2) And Ar(2) = MAr(1)) And Ar(3) = MAr(3)) Then
                                    Mch = True
                                Else
                                    Mch = False
                                End If
                            End If
                    End Select

                End If
            End If
        End If

        Return Mch

    End Function

    ''' <summary>
    ''' Turns every bracket into a comma and splits on commas. The closing-then-opening pair is
    ''' replaced first so that adjacent groups leave one separator and not an empty piece. Example:
    ''' "(a)(b)" gives {"", "a", "b", ""}.
    ''' </summary>
    Private Function FmIntoBracket(Fm As String, SplitSign As String) As String()
        Dim Open, Close As String


        If SplitSign = "(" Then
            Open = "("
            Close = ")"
        Else
            Open = "{"
            Close = "}"

        End If

        Fm = Fm.Replace(Close & Open, ",")
        Fm = Fm.Replace(Open, ",")
        Fm = Fm.Replace(Close, ",")

        Return Fm.Split(","c)
    End Function

    Private Sub TxtMyAns_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TxtMyAns.PreviewKeyDown
        ' Ctrl+T is a shortcut for the skip button; PerformClick has no effect while that button
        ' is disabled.
        If (e.Modifiers And Keys.Control) = Keys.Control And e.KeyCode = Keys.T Then
            BtnThrough.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Filters keys in the answer box: ^ is swallowed and the next 2 becomes the superscript two.
    ''' Opening brackets insert their closing partner, and characters outside the listed set are
    ''' dropped.
    ''' </summary>
    Private Sub TxtMyAns_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtMyAns.KeyPress

        If e.KeyChar = "^"c Then
            e.Handled = True
            IsPushedHat = True
        Else

            If IsPushedHat And e.KeyChar = "2"c Then
                e.KeyChar = CChar(Exp2)
                IsPushedHat = False
            Else

                Select Case e.KeyChar
                    Case "0"c To "9"c, "a"c To "z"c, "A"c, "X"c, "+"c, "-"c, ")"c, "}"c, "²"c, ControlChars.Back
                        '抜けて、どんなことでも処理する
                    Case "("c, "{"c
                        ' The closing bracket is inserted first and the caret moved back one
                        ' place, so the typed opening bracket lands before it. Typing ( gives "()"
                        ' with the caret between the two.
                        If e.KeyChar = "("c Then
                            TxtMyAns.SelectedText = ")"
                        ElseIf e.KeyChar = "{"c Then
                            TxtMyAns.SelectedText = "}"
                        End If
                        TxtMyAns.SelectionStart -= 1
                    Case Else
                        e.Handled = True
                End Select

            End If

        End If
    End Sub

    ''' <summary>
    ''' Remaining is the expected answer length minus the typed length and can go negative. For
    ''' example, a 10-character answer with 4 characters typed shows 6.
    ''' </summary>
    Private Sub RemainNmbr()
        Dim Remaining As Integer
        Dim RemainNmbrString As String
        Remaining = RightAns(Odr).Length - TxtMyAns.Text.Length
        RemainNmbrString = "(残り " & Remaining & " 文字)"
        LblRemain.ForeColor = Color.DarkGray
        LblRemain.Text = RemainNmbrString
    End Sub

    Private Sub TxtMyAns_LostFocus(sender As Object, e As EventArgs) Handles TxtMyAns.LostFocus
        LblRemain.Text = ""
    End Sub

    Private Sub TxtMyAns_GotFocus(sender As Object, e As EventArgs) Handles TxtMyAns.GotFocus
        RemainNmbr()
    End Sub

    Private Sub TxtMyAns_KeyUp(sender As Object, e As KeyEventArgs) Handles TxtMyAns.KeyUp
        RemainNmbr()
    End Sub


    ''' <summary>
    ''' Lays out the answer line twice. The first build, with no indent, is used to measure the
    ''' underline: the largest x field of the last record plus 14.3 gives the width, and the largest
    ''' y field plus LFU gives the height. The second build stores the line indented by five spaces;
    ''' PicProcess_Paint adds 50 to x when drawing the underline.
    ''' </summary>
    Private Sub FinalAnswer(MyAns As String)
        Dim Ans As String = "答　" & MyAns
        Dim Builder As BuildPaintData
        ' A blank line separates the steps from the answer.
        Process.Add(" ")
        Process.Add(Ans)
        Builder = New BuildPaintData(Process, PicProcess)
        ProcessData = Builder.Result

        'KotaeLineMeasure
        '最後の行の位置から長さを決める
        Dim LastLine As String = ProcessData.Last
        Dim LastStrings As String() = LastLine.Split("#"c)

        Dim KotaeLineWidth, KotaeLineYP As Single
        KotaeLineWidth = 0
        KotaeLineYP = 0

        For Each OneString As String In LastStrings
            Dim OneStrings As String() = OneString.Split("@"c)
            ' Despite its name, this variable holds the x field of each piece.
            Dim MaxY = CSng(OneStrings(3))
            If MaxY > KotaeLineWidth Then
                KotaeLineWidth = MaxY
            End If
            Dim OneHeight = CSng(OneStrings(4))
            If OneHeight > KotaeLineYP Then
                KotaeLineYP = OneHeight
            End If
        Next
        KotaeLineMeasure = KotaeLineWidth + 14.3
        KotaeLineYL = KotaeLineYP + LFU

        Process.Remove(Process.Last)
        Process.Add(Space(5) & Ans)
        Builder = New BuildPaintData(Process, PicProcess)
        ProcessData = Builder.Result
        Permit = True
        PicProcess.Invalidate()
        SetVSBProcess()

    End Sub

    ''' <summary>
    ''' Same filtering as TxtMyAns_KeyPress, but with a narrower set: no capital letters and no
    ''' braces.
    ''' </summary>
    Private Sub TxtEq_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtEq.KeyPress
        If e.KeyChar = "^"c Then
            e.Handled = True
            IsPushedHat = True
        Else

            If IsPushedHat And e.KeyChar = "2"c Then
                e.KeyChar = CChar(Exp2)
                IsPushedHat = False
            Else
                Select Case e.KeyChar
                    Case "0"c To "9"c, "a"c To "z"c, "+"c, "-"c, ")"c, "²"c, ControlChars.Back
                    Case "("c
                        TxtEq.SelectedText = ")"
                        TxtEq.SelectionStart -= 1
                    Case Else
                        e.Handled = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Masks a string with one square per character, or, for more than 10 characters, a square, an
    ''' ellipsis and the count. For example, five characters give five squares and twelve give the
    ''' count 12.
    ''' </summary>
    Private Function Asterisk(Ltrs As String) As String
        Dim Stars As String
        Dim LtrsLength As Integer

        LtrsLength = Ltrs.Length
        Stars = ""

        If LtrsLength > 10 Then
            Stars = "□…" & LtrsLength.ToString & "文字"
        Else
            For i As Integer = 1 To LtrsLength
                Stars = Stars & "□"
            Next
        End If

        Asterisk = Stars

    End Function

    ''' <summary>
    ''' Measures the text with the hidden label LblDmy, then adds overline characters until that run
    ''' is wider than the text, plus one more.
    ''' </summary>
    Private Function UnderLine(Ltrs As String) As String
        'Ltrs の長さの文字列の下線を作る
        Dim BarLtrs As String
        Dim CurrentWidth, LtrsWidth As Integer

        LblDmy.Text = Ltrs
        LtrsWidth = LblDmy.Width
        BarLtrs = ""


        Do While CurrentWidth <= LtrsWidth
            BarLtrs = BarLtrs & "‾"
            LblDmy.Text = BarLtrs
            CurrentWidth = LblDmy.Width
        Loop

        BarLtrs = BarLtrs & "‾"

        UnderLine = BarLtrs

    End Function

    ''' <summary>
    ''' Saves the window position for the next FormMain_Load and releases the private font
    ''' collection. It then asks the first process with a window titled SoftwareKeyboard to close,
    ''' killing it if CloseMainWindow returns False.
    ''' </summary>
    Private Sub FormMain_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        My.Settings.Left = Left
        My.Settings.Top = Top
        BaseFont.Dispose()

        Dim MyPrc As System.Diagnostics.Process = Nothing
        Dim Prcs As System.Diagnostics.Process()
        Prcs = System.Diagnostics.Process.GetProcesses()
        For Each Prc As System.Diagnostics.Process In Prcs
            If Prc.MainWindowTitle = "SoftwareKeyboard" Then
                MyPrc = Prc
                Exit For
            End If
        Next

        If MyPrc IsNot Nothing Then
            If MyPrc.CloseMainWindow = False Then
                MyPrc.Kill()
            End If
        End If

    End Sub

    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'ToolTip の表示
        ToolTip1.Show("ここに因数分解したい式を入力します。", LblExpression, 0, 0)
    End Sub


    Private Sub FormMain_Move(sender As Object, e As EventArgs) Handles Me.Move
        '動いた場合には ToolTip の表示を消す
        ToolTip1.Hide(LblExpression)
    End Sub

    Private Sub TxtEq_TextChanged(sender As Object, e As EventArgs) Handles TxtEq.TextChanged
        '式を入力した後、改めて修正した場合には、注意文を消す
        ToolTip1.Hide(TxtEq)
        ' Any edit makes Start available and lets Enter press it.
        BtnStart.Enabled = True
        AcceptButton = BtnStart
    End Sub

    ''' <summary>
    ''' Owner draw for every ToolTip1 message: background first, then text.
    ''' </summary>
    Private Sub ToolTip1_Draw(sender As Object, e As DrawToolTipEventArgs) Handles ToolTip1.Draw
        e.DrawBackground()
        ToolTip1.BackColor = Color.AliceBlue
        ToolTip1.ForeColor = Color.Red
        e.DrawText()
    End Sub

    Private Sub TxtMyAns_TextChanged(sender As Object, e As EventArgs) Handles TxtMyAns.TextChanged
        ToolTip1.Hide(TxtMyAns)
    End Sub

    Private Sub ソフトウェアキーボードKToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ソフトウェアキーボードKToolStripMenuItem.Click
        Dim MeX, MeY As Integer
        MeX = Me.Left
        MeY = Me.Top + Me.Height
        ' Passes the form's left edge and bottom edge as a single "x,y" argument.
        Dim Para As String = MeX & "," & MeY
        System.Diagnostics.Process.Start(Application.StartupPath & "\Parts\SKFct.exe", Para)
    End Sub

    ''' <summary>
    ''' Loads problems from the sheet file one line per entry, drops empty lines, and refuses more
    ''' than 20 before handing the list to FactorizeSheet and showing it without blocking this form.
    ''' </summary>
    Private Sub 問題シートPToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 問題シートPToolStripMenuItem.Click
        Dim Nums As New List(Of String)
        Dim Path As String = Application.StartupPath & "\Parts\FactorizeSheet.txt"

        If File.Exists(Path) Then

            Dim SR As New StreamReader(Path)

            Do While Not SR.EndOfStream

                Nums.Add(SR.ReadLine)

            Loop
            SR.Close()

            ' Blank lines are removed before counting, so they do not count toward the limit of
            ' 20.
            Nums.RemoveAll(Function(s) s = "")

            If Nums.Count > 20 Then
                Dim msg As String = "問題数が20問を超えています。"
                MessageBox.Show(Me, msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            With FactorizeSheet

                .Factors = Nums

                .Show()

            End With

        Else
            Dim msg As String = "問題シートが見つかりません。"
            MessageBox.Show(Me, msg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

End Class
