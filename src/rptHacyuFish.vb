'発注書（rptHacyu）を見出し「発　注　書（鮮魚）」で
Public Class rptHacyuFish
    Inherits rptHacyu

    Public Sub New()
        MyBase.New("発　注　書（鮮魚）")
    End Sub

End Class
