'------------------------------------------------------------------------------
'ファンクションキー パネル
'   mcntFPintF_FUNC(1～13)：キーの有無　mcntFPstrMsg：メッセージ
'   mcntFPintPbar(0)：プログレスバー最大値　(1)：値
'------------------------------------------------------------------------------
Public Class CntFP
    Inherits UserControl

    Public Event FuncClick(ByVal intKey As Integer)

    ''' <summary>
    ''' Indexes 1–13 stand for F1–F13 and index 0 is unused; frmTemplate.subFkey_Function copies
    ''' each flag into its button's Visible.
    ''' </summary>
    Public mcntFPintF_FUNC(13) As Boolean
    Public mcntFPstrMsg As String = ""
    Public mcntFPintPbar(1) As Integer
    Friend btnFunc(13) As Button

    ''' <summary>
    ''' Indexed by key number, so an empty entry gives a button labelled only with its key, e.g.
    ''' "F2".
    ''' </summary>
    Private ReadOnly mstrCaption() As String = {"", "終了", "", "メニュー", "", "レイアウト", "確認", "順番指定なし",
                                                "画面データ", "", "", "", "発注", "範囲指定"}
    Private ReadOnly lblMsg As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly pbrBar As New ProgressBar With {.Dock = DockStyle.Right, .Width = 200}

    Public Sub New()
        Dim pnlKeys As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 42}
        For intKey As Integer = 1 To 13
            btnFunc(intKey) = New Button With {.Text = "F" & intKey & vbLf & mstrCaption(intKey), .Size = New Size(80, 36),
                                               .Tag = intKey, .Visible = False}
            ' The handler reads the key number back from the button's Tag, so one lambda serves
            ' all thirteen buttons.
            AddHandler btnFunc(intKey).Click, Sub(sender As Object, e As EventArgs) RaiseEvent FuncClick(CInt(sender.Tag))
            pnlKeys.Controls.Add(btnFunc(intKey))
        Next
        ' Docking runs from the last control added to the first, so the Fill label, added first,
        ' gets only the space the bar and the key panel leave.
        Controls.AddRange({lblMsg, pbrBar, pnlKeys})
        Height = 70
    End Sub

    '5：メッセージ表示　6：プログレスバー表示
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Select Case intMode
            Case 5
                lblMsg.Text = mcntFPstrMsg
            Case 6
                pbrBar.Maximum = mcntFPintPbar(0)
                ' Maximum is set first and Value is capped to it, because a value above Maximum
                ' throws; e.g. a maximum of 50 and a count of 60 show a full bar.
                pbrBar.Value = Math.Min(mcntFPintPbar(1), pbrBar.Maximum)
        End Select
    End Sub

End Class
