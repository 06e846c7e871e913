' Batch-checks the factoring cases listed in a CSV file in the startup folder, where each line
' holds a formula and its expected answer under a header line. Button1 sends every formula through
' three gates in order: IsOKAsFormula, then InputControl, then the Factorize constructor. It fills
' a grid with ○/✕ marks and compares the computed answer with the expected one. Button2 re-reads
' the same file and shows, for the row number typed in TxtFmN, either the messages of the first
' failing gate or the advice and answer steps. Pressing Enter in TxtFmN runs Button2.
Imports System.IO
Imports System.Text

Public Class Form2
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim reader As New StreamReader(Application.StartupPath + "\因数分解指南一括検証.csv", Encoding.UTF8)

        Dim Lst As New List(Of String)

        Do Until reader.EndOfStream
            Lst.Add(reader.ReadLine())
        Loop


        reader.Close()

        Dim Lst_Fm As New List(Of String)
        Dim Lst_Ans As New List(Of String)
        For Each Str As String In Lst
            ' Each line needs at least two comma-separated fields, or Lst_Spl(1) throws; a comma
            ' inside a formula would shift the fields.
            Dim Lst_Spl As String() = Str.Split(",")
            Lst_Fm.Add(Lst_Spl(0))
            Lst_Ans.Add(Lst_Spl(1))
        Next

        ' Drops the header line from both lists together, so index i in Lst_Ans stays aligned with
        ' the formula in Lst_Fm.
        Lst_Fm.RemoveAt(0)
        Lst_Ans.RemoveAt(0)

        Dim DataTable = New DataTable

        DataTable.Columns.Add("式")
        DataTable.Columns.Add("数式判定")
        DataTable.Columns.Add("入力規制")
        DataTable.Columns.Add("エラー無し")
        DataTable.Columns.Add("計算結果")
        DataTable.Columns.Add("正答")
        DataTable.Columns.Add("正誤")

        Dim i As Integer = 0
        For Each Fm As String In Lst_Fm
            Dim row = DataTable.NewRow
            row(0) = Fm

            '数式検証
            Dim FmObj As New IsOKAsFormula(Fm)

            ' The gates are nested, so the columns after a failed gate are left blank.
            If FmObj.ResultIsCorrect Then
                row(1) = "○"
                Dim Obj As New InputControl(Fm)
                If Obj.ResultPermit Then
                    row(2) = "○"
                    Try
                        ' The constructor does the factoring; any exception marks column 3 ✕, and
                        ' columns 5 and 6 stay unset.
                        Dim Fmo As New Factorize(Fm)
                        row(3) = "○"
                        Dim ans As String() = Fmo.ResultRightAns
                        ' The second-to-last entry of ResultRightAns is taken as the final result,
                        ' which needs at least two entries; with four entries it is ans(2).
                        row(4) = ans(ans.Length - 2)
                        row(5) = Lst_Ans(i)
                        ' This is a plain string comparison, so an equal factorization written in
                        ' another order or spacing counts as ✕.
                        If ans(ans.Length - 2) = Lst_Ans(i) Then
                            row(6) = "○"
                        Else
                            row(6) = "✕"
                        End If
                    Catch ex As Exception
                        row(3) = "✕"
                        row(4) = ""
                    End Try
                Else
                    row(2) = "✕"
                    row(3) = ""
                    row(4) = ""
                    row(5) = ""
                    row(6) = ""
                End If
            Else
                row(1) = "✕"
                row(2) = ""
                row(3) = ""
                row(4) = ""
                row(5) = ""
                row(6) = ""
            End If

            DataTable.Rows.Add(row)
            i += 1

        Next

        DataGridView1.DataSource = DataTable

        ' Row headers are numbered from 1, and these are the numbers Button2 expects in TxtFmN.
        For n = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Rows(n).HeaderCell.Value = (n + 1).ToString
        Next
        DataGridView1.AutoResizeRowHeadersWidth(
   DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Clearing both boxes puts the caret at the start, so the later SelectedText assignments
        ' append in order.
        TxtAdv.Text = ""
        TxtRightAns.Text = ""
        Dim reader As New StreamReader(Application.StartupPath + "\因数分解指南一括検証.csv", Encoding.UTF8)

        Dim Lst As New List(Of String)

        Do Until reader.EndOfStream
            Lst.Add(reader.ReadLine())
        Loop


        reader.Close()

        Dim Lst_Fm As New List(Of String)
        Dim Lst_Ans As New List(Of String)
        For Each Str As String In Lst
            Dim Lst_Spl As String() = Str.Split(",")
            Lst_Fm.Add(Lst_Spl(0))
            Lst_Ans.Add(Lst_Spl(1))
        Next

        Lst_Fm.RemoveAt(0)
        Lst_Ans.RemoveAt(0)

        ' The typed number is the 1-based row header shown by Button1; any other text is ignored.
        Dim Num As Integer
        If Not Integer.TryParse(TxtFmN.Text, Num) OrElse Num < 1 OrElse Num > Lst_Fm.Count Then Exit Sub
        ' The number becomes a zero-based index into the list without the header; typing 3 picks
        ' Lst_Fm(2), which is the fourth line of the file.
        Num -= 1

        Dim Fm As String = Lst_Fm(Num)

        ' The row meets the gates of Button1 first; a failed gate lists its messages instead.
        Dim FmObj As New IsOKAsFormula(Fm)
        If Not FmObj.ResultIsCorrect Then
            TxtAdv.Text = String.Join(vbCrLf, FmObj.ResultErrorMessage)
            Exit Sub
        End If
        Dim Obj As New InputControl(Fm)
        If Not Obj.ResultPermit Then
            TxtAdv.Text = String.Join(vbCrLf, Obj.ResultMessage)
            Exit Sub
        End If
        Dim Fmo As Factorize
        Try
            Fmo = New Factorize(Fm)
        Catch ex As Exception
            ' Only the exception message is shown when factoring fails.
            TxtAdv.Text = ex.Message
            Exit Sub
        End Try

        Dim Advs As String() = Fmo.ResultAdv
        Dim Anss As String() = Fmo.ResultRightAns

        Dim n As Integer = 0
        For Each Adv As String In Advs
            ' Each assignment inserts at the caret and moves it past the inserted text, so the
            ' steps come out as "[0]…", "[1]…" on separate lines.
            TxtAdv.SelectedText = "[" + n.ToString + "]"
            TxtAdv.SelectedText = Adv + vbCrLf
            n = n + 1
        Next

        ' The answer box starts with the formula and a blank line, then the numbered answer steps.
        TxtRightAns.SelectedText = Fm + vbCrLf + vbCrLf
        n = 0
        For Each Ans As String In Anss
            TxtRightAns.SelectedText = "[" + n.ToString + "]"
            TxtRightAns.SelectedText = Ans + vbCrLf
            n = n + 1
        Next
    End Sub

    Private Sub TxtFmN_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles TxtFmN.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter behaves like clicking Button2.
            Button2.PerformClick()
        End If
    End Sub

    Private Sub TxtFmN_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtFmN.KeyPress
        ' Marking the Enter character handled keeps the text box itself from processing it.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
        End If
    End Sub
End Class
