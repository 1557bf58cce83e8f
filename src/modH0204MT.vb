''' <summary>
''' Holds the program-wide state that the forms and reports share: the common DB object, the range
''' form, the settings values and the print data. rptHacyu reads gdtbTable and gFrmプリント範囲 in its
''' constructor, so both must be set before a report is built; replacing gdtbTable afterwards, e.g.
''' with ReMakeDataTable's result, does not reach a report already built. ReMakeDataTable turns a
''' detail table into a new table keyed by store, supplier, delivery date and JAN.
''' </summary>
Module modH0204MT

#Region " グローバル変数 "
    Public gobjCommDB As clsCommDB.mclsCommDB
    ''' <summary>
    ''' Passed as the program ID in frmTemplate's error log lines.
    ''' </summary>
    Public gstrPGMID As String = "H0204MT"
    ''' <summary>
    ''' Must be assigned before a rptHacyu is built, because its constructor reads gudtSystmInfo
    ''' from it.
    ''' </summary>
    Public gFrmプリント範囲 As frmTemplate

    '初期設定（Xml初期設定）
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gintIni週開始曜日 As Integer
    Public gstrIniプリンター As String
    Public gintIni合計検証 As Integer
    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer
    Public gintIni発仕分配 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer

    '印刷データ
    Public gdtbTable As New DataTable
    Public gintRptType As Integer
    Public gblnDebug As Boolean
    Public gintRow As Integer

    '名称マスタ（999/20, 999/69, 999/86）
    Public gintNotUse As Integer
    Public gintAddrType As Integer
    Public gintAddrSiire As Integer
#End Region

#Region " 印刷データ再作成 "
    '------------------------------------------------------------------------------
    '店舗・仕入先・納期日・商品ごとに１行にまとめ、数量（KOSU）を合計する
    '   行の順は最初に出た順、他の項目はその商品の最初の行の値
    '   渡された表はそのまま
    '------------------------------------------------------------------------------
    Public Function ReMakeDataTable(ByVal dtbTable As DataTable) As DataTable
        ' Clone copies the columns and constraints but no rows.
        Dim dtbNew As DataTable = dtbTable.Clone()
        Dim dicRow As New Dictionary(Of String, DataRow)
        Dim strKey As String

        For Each dtrRow As DataRow In dtbTable.Rows
            ' Each value is turned into text for the key, e.g. TENPO 1, SIIRE 20, S_DATE 3 and JAN
            ' 45 give "1/20/3/45"; a NULL becomes "", so NULL and an empty value share a key.
            strKey = String.Join("/", dtrRow("TENPO"), dtrRow("SIIRE"), dtrRow("S_DATE"), dtrRow("JAN"))
            If dicRow.ContainsKey(strKey) Then
                ' The sum goes into the copied row in dtbNew, so the source table stays unchanged;
                ' e.g. KOSU 3 and then 5 under one key give a row of 8.
                dicRow(strKey)("KOSU") += dtrRow("KOSU")
            Else
                ' Rows.Add copies the values into a new row and returns it; the dictionary keeps
                ' that row so that later duplicates add to it.
                dicRow.Add(strKey, dtbNew.Rows.Add(dtrRow.ItemArray))
            End If
        Next
        Return dtbNew
    End Function
#End Region

End Module
