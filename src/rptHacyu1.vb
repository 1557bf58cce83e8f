'発注書（rptHacyu）を見出し「発　注　書（１）」で
Public Class rptHacyu1
    Inherits rptHacyu

    Public Sub New()
        MyBase.New("発　注　書（１）")
    End Sub

End Class
