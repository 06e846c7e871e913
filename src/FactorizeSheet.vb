''' <summary>
''' Shows the Factors strings as clickable labels in a tool window placed just right of FormMain and
''' aligned with its top. The Factors list must be assigned before the form is shown, because the
''' labels are built from it in the Shown handler. Clicking a label copies its text into
''' FormMain.TxtEq.
''' </summary>
Public Class FactorizeSheet
    Public Factors As List(Of String)
    Private Sub EqSheet_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Left = FormMain.Left + FormMain.Width
        Me.Top = FormMain.Top
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Text = "問題シート"
    End Sub
    ''' <summary>
    ''' Acts only while TxtEq is enabled; otherwise the click just reselects FormMain.
    ''' </summary>
    Private Sub lbl_Click(sender As Object, e As EventArgs)
        With FormMain
            .Select()
            If .TxtEq.Enabled Then
                Dim lbl As Windows.Forms.Label = CType(sender, Windows.Forms.Label)
                Dim s As String = lbl.Text
                ' Undoes the full-width minus swap made for display, so TxtEq receives the ASCII
                ' hyphen form.
                s = s.Replace("－", "-")
                .TxtEq.Text = Trim(s)
                .Select()
                ' Puts the caret after the inserted text.
                .TxtEq.SelectionStart = .TxtEq.Text.Length
            End If
        End With

    End Sub
    Private Sub EqSheet_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim lbls(Factors.Count - 1) As Windows.Forms.Label
        Dim i As Integer
        For i = 0 To lbls.Length - 1
            lbls(i) = New Windows.Forms.Label
            Me.Controls.Add(lbls(i))
            lbls(i).Font = New System.Drawing.Font("メイリオ", Me.Font.Size)
            lbls(i).AutoSize = True
        Next
        Dim Lft As Integer = 15                     '左上座標
        Dim Top As Integer = 15
        Dim MaxY As Integer = 0           '表示的範囲
        Dim MaxX As Integer = 0
        Dim StartX As Integer = Lft
        Dim StartY As Integer = Top
        Dim MaxW As Integer = 0

        For Each s As String In Factors
            i = Factors.IndexOf(s)
            lbls(i).Text = s.Replace("-", "－")
            lbls(i).Location = New Point(StartX, StartY)
            If lbls(i).Width > MaxW Then MaxW = lbls(i).Width
            If lbls(i).Location.X + lbls(i).Width > MaxX Then
                MaxX = lbls(i).Location.X + lbls(i).Width
            End If
            If lbls(i).Location.Y + lbls(i).Height > MaxY Then
                MaxY = lbls(i).Location.Y + lbls(i).Height
            End If
            ' Only one column break exists. Indices 0 to 9 stack 30 pixels apart (y 15 to 285);
            ' index 10 restarts at y 15. The new x is MaxW + 70, for example 150 when the widest
            ' label so far is 80 pixels wide.
            If i = 9 Then
                StartY = Top
                StartX = MaxW + 70
            Else
                StartY += 30
            End If
        Next

        ' MaxX and MaxY hold the right and bottom edges, which already include the left and top
        ' margin of 15; the same margin is added on the right and at the bottom.
        Me.ClientSize = New Size(Lft + MaxX, Top + MaxY)
        ' Click handlers are attached only after every label has its text and position.
        For Each lbl As Windows.Forms.Label In lbls
            AddHandler lbl.Click, AddressOf lbl_Click
        Next
    End Sub
End Class
