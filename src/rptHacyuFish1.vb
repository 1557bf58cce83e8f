'発注書（rptHacyu）を見出し「発　注　書（鮮魚１）」で
Public Class rptHacyuFish1
    Inherits rptHacyu

    Public Sub New()
        MyBase.New("発　注　書（鮮魚１）")
    End Sub

End Class
