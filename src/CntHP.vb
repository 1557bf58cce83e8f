'------------------------------------------------------------------------------
'ヘッダー　mcntHP_NAME()（プログラムID・バージョン）を表示
'------------------------------------------------------------------------------
Public Class CntHP
    Inherits UserControl

    Public mcntHP_NAME(2) As String

    Public Sub New()
        Height = 36
        BackColor = Color.Navy
        ForeColor = Color.White
        Font = New Font(Font.FontFamily, 12)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Blank entries only add spaces, which Trim removes at the ends: {"H0204MT", "", ""} shows
        ' "H0204MT". The text is drawn only on paint, so a later change needs Invalidate.
        TextRenderer.DrawText(e.Graphics, Trim(Join(mcntHP_NAME, "   ")), Font, New Point(8, 8), ForeColor)
    End Sub

End Class
