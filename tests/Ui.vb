Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own default instance of FormMain as a user would, and reads what it shows.
''' </summary>
Module Ui
    Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>The main window, shown and cleared with ファイル > もう一度.</summary>
    Function Main() As FormMain
        Dim F As FormMain = My.MyProject.Forms.FormMain
        F.Show()
        F.もう一度AToolStripMenuItem.PerformClick()
        Return F
    End Function

    ''' <summary>Raises a control's key, wheel or scroll event, as the user's input would.</summary>
    Sub Raise(Target As Control, Method As String, Args As EventArgs)
        Target.GetType.GetMethod(Method, Hidden).Invoke(Target, {Args})
    End Sub

    Function Field(Of T)(Target As Object, Name As String) As T
        Return CType(Target.GetType.GetField(Name, Hidden).GetValue(Target), T)
    End Function

    ''' <summary>The lines of 解き方 and of アドバイス.</summary>
    Function Lines(F As FormMain, Pane As String) As List(Of String)
        Return Field(Of List(Of String))(F, Pane)
    End Function

    ''' <summary>The text of the tooltip that is showing.</summary>
    Function Tip(F As FormMain) As String
        Dim W As Control = Field(Of Control)(F.ToolTip1, "tooltip_window")
        Return If(W.Visible, W.Text, "")
    End Function

    ''' <summary>Runs Act and answers OK to the first modal window it opens, so that no test leaves one open.</summary>
    Function Modal(Act As Action) As Form
        Dim Seen As Form = Nothing
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               Seen = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(W) W.Modal)
                               If Seen IsNot Nothing Then T.Stop() : Seen.DialogResult = DialogResult.OK
                           End Sub
        T.Start()
        Act()
        T.Dispose()
        Return Seen
    End Function
End Module
