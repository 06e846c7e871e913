' Stand-in for the software keyboard SKFct.exe, another program that can't be had here: a plain
' window titled SoftwareKeyboard, placed at the "x,y" that 因数分解指南 starts it with.
Module SKFct
    Sub Main(Args As String())
        Dim XY As String() = Args(0).Split(","c)
        Application.Run(New Form With {.Text = "SoftwareKeyboard", .StartPosition = FormStartPosition.Manual,
                                       .Location = New Point(CInt(XY(0)), CInt(XY(1)))})
    End Sub
End Module
