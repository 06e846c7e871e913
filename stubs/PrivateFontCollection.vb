' Stand-in for System.Drawing.Text.PrivateFontCollection. Under libgdiplus 6.1 a font made from a
' private collection fails, so this one reads the family name of the added file and hands back
' the installed family of that name. The file must therefore be an installed font.
Public Class PrivateFontCollection
    Implements IDisposable

    Public Families As FontFamily()

    Public Sub AddFontFile(filename As String)
        Using Real As New Drawing.Text.PrivateFontCollection
            Real.AddFontFile(filename)
            Families = {New FontFamily(Real.Families(0).Name)}
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
