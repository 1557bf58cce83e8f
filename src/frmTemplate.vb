Imports Oracle.DataAccess.Client

''' <summary>
''' Built from a conf file, the form lays out a From/To box pair for each range item. F keys and
''' CntFP button clicks become Frmプリント範囲_Out events for the caller to handle.
''' </summary>
Public Class frmTemplate

#Region " 宣言 "
    '項目（conf ファイルの 項目 No=0～20）
    Public Structure udt項目Data
        Public mintNoteFlag As Integer      '帳票種別（No=0）
        Public mstrMemo2 As String          'F6 確認で起動するプログラム（No=0）
        Public mstrCaption As String        '見出し
        Public mblnFrom As Boolean          'From 表示
        Public mblnTo As Boolean            'To 表示
        Public mlngInitFrom As Long         '初期値
        Public mlngInitTo As Long
        Public mstrFormat As String         '表示書式（日付：0000/00/00）
    End Structure

    ''' <summary>
    ''' Raised with 1–12 from the keyboard or 1–13 from the buttons, and only for a key that is both
    ''' shown and enabled.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)

    ''' <summary>
    ''' Indexed by the conf item No; a No outside 0–20 throws in the constructor.
    ''' </summary>
    Public gudt項目Data(20) As udt項目Data
    Public gudtSystmInfo As clsSYSTM.mclsSYSTM.udtSYSTM     '発注元（SYSTM）
    Public gintSyohnTenpoLock As Integer
    ''' <summary>
    ''' Index matches the key number and index 0 is unused; each flag stays False until the caller
    ''' sets it, so a shown key stays disabled.
    ''' </summary>
    Public Fkey(13) As Boolean

    Private mobjCommDB As clsCommDB.mclsCommDB
#End Region

#Region " 生成 "
    Public Sub New(ByVal objCommDB As clsCommDB.mclsCommDB, ByVal strConfPath As String)
        InitializeComponent()
        mobjCommDB = objCommDB

        'conf ファイル読込
        Dim xmlDoc As New Xml.XmlDocument
        Using stmConf As IO.Stream = IO.File.OpenRead(strConfPath)
            xmlDoc.Load(stmConf)
        End Using
        ' Val gives 0 for a missing attribute, because GetAttribute then returns "".
        gintSyohnTenpoLock = CInt(Val(xmlDoc.DocumentElement.GetAttribute("SyohnTenpoLock")))
        For Each xmlItem As Xml.XmlElement In xmlDoc.DocumentElement.SelectNodes("項目")
            ' Each 項目 needs a No of 0–20, because CInt of a missing one throws. With works on the
            ' array element in place, so the assignments stick.
            With gudt項目Data(CInt(xmlItem.GetAttribute("No")))
                .mintNoteFlag = CInt(Val(xmlItem.GetAttribute("NoteFlag")))
                .mstrMemo2 = xmlItem.GetAttribute("Memo2")
                .mstrCaption = xmlItem.GetAttribute("Caption")
                ' Only the exact text "1" shows the box; a missing or other value hides it.
                .mblnFrom = xmlItem.GetAttribute("From") = "1"
                .mblnTo = xmlItem.GetAttribute("To") = "1"
                .mlngInitFrom = CLng(Val(xmlItem.GetAttribute("InitFrom")))
                .mlngInitTo = CLng(Val(xmlItem.GetAttribute("InitTo")))
                .mstrFormat = xmlItem.GetAttribute("Format")
            End With
        Next

        '範囲指定：見出し、From/To の表示と初期値（日付の 0 は "0"）
        Dim objPairs(,) As Object = {{1, txt店舗From, txt店舗To}, {3, txt日付From, txt日付To}, {7, txt仕入先From, txt仕入先To},
                                     {13, txt委託From, txt委託To}, {11, txt担当者From, txt担当者To},
                                     {14, txtレポートFrom, txtレポートTo}, {20, txt年月日From, txt年月日To}}
        ' Column 0 is the item No and columns 1–2 are the From and To boxes; the row order sets
        ' the height, e.g. row 2 (item 7) gets its boxes at y 8 + 2 × 28 = 64.
        For intRow As Integer = 0 To objPairs.GetUpperBound(0)
            Dim udtItem As udt項目Data = gudt項目Data(objPairs(intRow, 0))
            pnl範囲.Controls.Add(New Label With {.Text = udtItem.mstrCaption, .AutoSize = True,
                                                 .Location = New Point(16, 12 + intRow * 28), .Visible = udtItem.mblnFrom})
            For intCol As Integer = 1 To 2
                Dim lngInit As Long = If(intCol = 1, udtItem.mlngInitFrom, udtItem.mlngInitTo)
                ' x = intCol × 140 − 20 puts the From box at 120 and the To box at 260, each 110
                ' wide.
                objPairs(intRow, intCol).Bounds = New Rectangle(intCol * 140 - 20, 8 + intRow * 28, 110, 20)
                objPairs(intRow, intCol).Visible = If(intCol = 1, udtItem.mblnFrom, udtItem.mblnTo)
                ' Zero is written as "0", because a format such as 0000/00/00 would show 0 as
                ' 0000/00/00.
                objPairs(intRow, intCol).Text = If(lngInit = 0, "0", lngInit.ToString(udtItem.mstrFormat))
            Next
        Next
    End Sub
#End Region

#Region " Fキー制御 "
    'Load（呼出し元の Load を含む）の後でキーを表示する
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Flags that the caller changes later take effect only when subFkey_Function is called
        ' again.
        MyBase.OnLoad(e)
        subFkey_Function()
    End Sub

    'キーの有無（CntFP.mcntFPintF_FUNC）と使用可否（Fkey）をボタンに反映
    Public Sub subFkey_Function()
        For intKey As Integer = 1 To 13
            ' Visible and Enabled are set separately, so a key can be shown greyed out.
            CntFP.btnFunc(intKey).Visible = CntFP.mcntFPintF_FUNC(intKey)
            CntFP.btnFunc(intKey).Enabled = Fkey(intKey)
        Next
    End Sub

    Private Sub frmTemplate_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' The key's offset from F1 gives its number, e.g. F6 gives 6; Handled stops the key
            ' from going on to the focused control.
            subFkey_Out(e.KeyCode - Keys.F1 + 1)
        End If
    End Sub

    Private Sub CntFP_FuncClick(ByVal intKey As Integer) Handles CntFP.FuncClick
        subFkey_Out(intKey)
    End Sub

    Private Sub subFkey_Out(ByVal intKey As Integer)
        ' Same test as the button state, so a press of a hidden or disabled F key does nothing.
        If CntFP.mcntFPintF_FUNC(intKey) AndAlso Fkey(intKey) Then
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
    End Sub
#End Region

#Region " 更新 "
    '戻り値：更新件数　エラーの時は -1
    Public Function ExecuteNonQuery(ByVal strSQL As String) As Integer
        ' The shared connection opened by pfc共通開始 is used, and no parameters are bound, so the SQL
        ' must be complete text.
        Using oraCMD As New OracleCommand With {.CommandText = strSQL, .Connection = mobjCommDB.mcnnMate}
            Try
                Return oraCMD.ExecuteNonQuery()
            Catch ex As Exception
                mobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, ex)
                ' −1 lets the caller tell an error apart from an update that matched 0 rows.
                Return -1
            End Try
        End Using
    End Function
#End Region

End Class
