Namespace My
    Partial Friend Class MyApplication
        ' Started with /verify, the program opens the batch checker Form2 instead of FormMain.
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            If e.CommandLine.Contains("/verify") Then Me.MainForm = Global.因数分解指南.Form2
        End Sub
    End Class
End Namespace
