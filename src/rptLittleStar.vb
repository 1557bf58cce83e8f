'発注書（rptHacyu）を見出し「発　注　書（ﾘﾄﾙｽﾀｰ）」で
Public Class rptLittleStar
    Inherits rptHacyu

    Public Sub New()
        MyBase.New("発　注　書（ﾘﾄﾙｽﾀｰ）")
    End Sub

End Class
