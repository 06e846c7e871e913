<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.LblDmy = New System.Windows.Forms.Label()
        Me.LblRemain = New System.Windows.Forms.Label()
        Me.BtnThrough = New System.Windows.Forms.Button()
        Me.TxtMyAns = New System.Windows.Forms.TextBox()
        Me.TxtEq = New System.Windows.Forms.TextBox()
        Me.LblAns = New System.Windows.Forms.Label()
        Me.LblAdv = New System.Windows.Forms.Label()
        Me.LblProcess = New System.Windows.Forms.Label()
        Me.LblExpression = New System.Windows.Forms.Label()
        Me.BtnJudge = New System.Windows.Forms.Button()
        Me.BtnNext = New System.Windows.Forms.Button()
        Me.バージョン情報AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.操作説明MToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ヘルプHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.閉じるCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.もう一度AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnStart = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ソフトウェアキーボードKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.問題シートPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PicProcess = New System.Windows.Forms.PictureBox()
        Me.VSBProcess = New System.Windows.Forms.VScrollBar()
        Me.PicAdvice = New System.Windows.Forms.PictureBox()
        Me.VSBAdvice = New System.Windows.Forms.VScrollBar()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PicProcess, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicAdvice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblDmy
        '
        Me.LblDmy.AutoSize = True
        Me.LblDmy.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblDmy.Location = New System.Drawing.Point(524, 266)
        Me.LblDmy.Name = "LblDmy"
        Me.LblDmy.Size = New System.Drawing.Size(56, 20)
        Me.LblDmy.TabIndex = 340
        Me.LblDmy.Text = "LblDmy"
        '
        'LblRemain
        '
        Me.LblRemain.AutoSize = True
        Me.LblRemain.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblRemain.Location = New System.Drawing.Point(476, 299)
        Me.LblRemain.Name = "LblRemain"
        Me.LblRemain.Size = New System.Drawing.Size(69, 18)
        Me.LblRemain.TabIndex = 339
        Me.LblRemain.Text = "LblRemain"
        '
        'BtnThrough
        '
        Me.BtnThrough.Font = New System.Drawing.Font("メイリオ", 9.0!)
        Me.BtnThrough.Location = New System.Drawing.Point(510, 353)
        Me.BtnThrough.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnThrough.Name = "BtnThrough"
        Me.BtnThrough.Size = New System.Drawing.Size(80, 25)
        Me.BtnThrough.TabIndex = 338
        Me.BtnThrough.Text = "スルー"
        Me.BtnThrough.UseVisualStyleBackColor = True
        '
        'TxtMyAns
        '
        Me.TxtMyAns.Location = New System.Drawing.Point(426, 320)
        Me.TxtMyAns.Name = "TxtMyAns"
        Me.TxtMyAns.Size = New System.Drawing.Size(222, 25)
        Me.TxtMyAns.TabIndex = 337
        '
        'TxtEq
        '
        Me.TxtEq.Location = New System.Drawing.Point(12, 59)
        Me.TxtEq.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TxtEq.Name = "TxtEq"
        Me.TxtEq.Size = New System.Drawing.Size(222, 25)
        Me.TxtEq.TabIndex = 326
        '
        'LblAns
        '
        Me.LblAns.AutoSize = True
        Me.LblAns.Location = New System.Drawing.Point(426, 299)
        Me.LblAns.Name = "LblAns"
        Me.LblAns.Size = New System.Drawing.Size(44, 18)
        Me.LblAns.TabIndex = 334
        Me.LblAns.Text = "解答欄"
        '
        'LblAdv
        '
        Me.LblAdv.AutoSize = True
        Me.LblAdv.Location = New System.Drawing.Point(416, 97)
        Me.LblAdv.Name = "LblAdv"
        Me.LblAdv.Size = New System.Drawing.Size(68, 18)
        Me.LblAdv.TabIndex = 333
        Me.LblAdv.Text = "アドバイス"
        '
        'LblProcess
        '
        Me.LblProcess.AutoSize = True
        Me.LblProcess.Location = New System.Drawing.Point(12, 97)
        Me.LblProcess.Name = "LblProcess"
        Me.LblProcess.Size = New System.Drawing.Size(44, 18)
        Me.LblProcess.TabIndex = 332
        Me.LblProcess.Text = "解き方"
        '
        'LblExpression
        '
        Me.LblExpression.AutoSize = True
        Me.LblExpression.Location = New System.Drawing.Point(12, 37)
        Me.LblExpression.Name = "LblExpression"
        Me.LblExpression.Size = New System.Drawing.Size(20, 18)
        Me.LblExpression.TabIndex = 331
        Me.LblExpression.Text = "式"
        '
        'BtnJudge
        '
        Me.BtnJudge.Location = New System.Drawing.Point(426, 352)
        Me.BtnJudge.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnJudge.Name = "BtnJudge"
        Me.BtnJudge.Size = New System.Drawing.Size(70, 25)
        Me.BtnJudge.TabIndex = 329
        Me.BtnJudge.Text = "解　答"
        Me.BtnJudge.UseVisualStyleBackColor = True
        '
        'BtnNext
        '
        Me.BtnNext.Location = New System.Drawing.Point(426, 261)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.Size = New System.Drawing.Size(70, 25)
        Me.BtnNext.TabIndex = 328
        Me.BtnNext.Text = "次　へ"
        Me.BtnNext.UseVisualStyleBackColor = True
        '
        'バージョン情報AToolStripMenuItem
        '
        Me.バージョン情報AToolStripMenuItem.Name = "バージョン情報AToolStripMenuItem"
        Me.バージョン情報AToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.バージョン情報AToolStripMenuItem.Text = "バージョン情報(&A)"
        '
        '操作説明MToolStripMenuItem
        '
        Me.操作説明MToolStripMenuItem.Name = "操作説明MToolStripMenuItem"
        Me.操作説明MToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.操作説明MToolStripMenuItem.Text = "操作説明(&M)"
        '
        'ヘルプHToolStripMenuItem
        '
        Me.ヘルプHToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.操作説明MToolStripMenuItem, Me.バージョン情報AToolStripMenuItem})
        Me.ヘルプHToolStripMenuItem.Name = "ヘルプHToolStripMenuItem"
        Me.ヘルプHToolStripMenuItem.Size = New System.Drawing.Size(65, 19)
        Me.ヘルプHToolStripMenuItem.Text = "ヘルプ(&H)"
        '
        '閉じるCToolStripMenuItem
        '
        Me.閉じるCToolStripMenuItem.Name = "閉じるCToolStripMenuItem"
        Me.閉じるCToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.閉じるCToolStripMenuItem.Text = "閉じる(&C)"
        '
        'もう一度AToolStripMenuItem
        '
        Me.もう一度AToolStripMenuItem.Name = "もう一度AToolStripMenuItem"
        Me.もう一度AToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.もう一度AToolStripMenuItem.Text = "もう一度(&A)"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.もう一度AToolStripMenuItem, Me.閉じるCToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(67, 19)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        'BtnStart
        '
        Me.BtnStart.Location = New System.Drawing.Point(426, 225)
        Me.BtnStart.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(70, 25)
        Me.BtnStart.TabIndex = 330
        Me.BtnStart.Text = "開　始"
        Me.BtnStart.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.ToolStripMenuItem1, Me.ヘルプHToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(7, 3, 0, 3)
        Me.MenuStrip1.Size = New System.Drawing.Size(712, 25)
        Me.MenuStrip1.TabIndex = 327
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ソフトウェアキーボードKToolStripMenuItem, Me.問題シートPToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(60, 19)
        Me.ToolStripMenuItem1.Text = "ツール(&T)"
        '
        'ソフトウェアキーボードKToolStripMenuItem
        '
        Me.ソフトウェアキーボードKToolStripMenuItem.Name = "ソフトウェアキーボードKToolStripMenuItem"
        Me.ソフトウェアキーボードKToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ソフトウェアキーボードKToolStripMenuItem.Text = "ソフトウェアキーボード(&K)"
        '
        '問題シートPToolStripMenuItem
        '
        Me.問題シートPToolStripMenuItem.Name = "問題シートPToolStripMenuItem"
        Me.問題シートPToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.問題シートPToolStripMenuItem.Text = "問題シート(&P)"
        '
        'PicProcess
        '
        Me.PicProcess.BackColor = System.Drawing.SystemColors.Window
        Me.PicProcess.Location = New System.Drawing.Point(15, 118)
        Me.PicProcess.Name = "PicProcess"
        Me.PicProcess.Size = New System.Drawing.Size(382, 320)
        Me.PicProcess.TabIndex = 341
        Me.PicProcess.TabStop = False
        '
        'VSBProcess
        '
        Me.VSBProcess.Location = New System.Drawing.Point(380, 137)
        Me.VSBProcess.Name = "VSBProcess"
        Me.VSBProcess.Size = New System.Drawing.Size(17, 80)
        Me.VSBProcess.TabIndex = 342
        '
        'PicAdvice
        '
        Me.PicAdvice.BackColor = System.Drawing.SystemColors.Window
        Me.PicAdvice.Location = New System.Drawing.Point(419, 118)
        Me.PicAdvice.Name = "PicAdvice"
        Me.PicAdvice.Size = New System.Drawing.Size(269, 99)
        Me.PicAdvice.TabIndex = 343
        Me.PicAdvice.TabStop = False
        '
        'VSBAdvice
        '
        Me.VSBAdvice.Location = New System.Drawing.Point(671, 137)
        Me.VSBAdvice.Name = "VSBAdvice"
        Me.VSBAdvice.Size = New System.Drawing.Size(17, 80)
        Me.VSBAdvice.TabIndex = 344
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(712, 466)
        Me.Controls.Add(Me.VSBAdvice)
        Me.Controls.Add(Me.PicAdvice)
        Me.Controls.Add(Me.VSBProcess)
        Me.Controls.Add(Me.PicProcess)
        Me.Controls.Add(Me.LblDmy)
        Me.Controls.Add(Me.LblRemain)
        Me.Controls.Add(Me.BtnThrough)
        Me.Controls.Add(Me.TxtMyAns)
        Me.Controls.Add(Me.TxtEq)
        Me.Controls.Add(Me.LblAns)
        Me.Controls.Add(Me.LblAdv)
        Me.Controls.Add(Me.LblProcess)
        Me.Controls.Add(Me.LblExpression)
        Me.Controls.Add(Me.BtnJudge)
        Me.Controls.Add(Me.BtnNext)
        Me.Controls.Add(Me.BtnStart)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FormMain"
        Me.Text = "因数分解指南"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PicProcess, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicAdvice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblDmy As Label
    Friend WithEvents LblRemain As Label
    Friend WithEvents BtnThrough As Button
    Friend WithEvents TxtMyAns As TextBox
    Friend WithEvents TxtEq As TextBox
    Friend WithEvents LblAns As Label
    Friend WithEvents LblAdv As Label
    Friend WithEvents LblProcess As Label
    Friend WithEvents LblExpression As Label
    Friend WithEvents BtnJudge As Button
    Friend WithEvents BtnNext As Button
    Friend WithEvents バージョン情報AToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 操作説明MToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ヘルプHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 閉じるCToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents もう一度AToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ファイルFToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BtnStart As Button
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ソフトウェアキーボードKToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 問題シートPToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PicProcess As PictureBox
    Friend WithEvents VSBProcess As VScrollBar
    Friend WithEvents PicAdvice As PictureBox
    Friend WithEvents VSBAdvice As VScrollBar
End Class
