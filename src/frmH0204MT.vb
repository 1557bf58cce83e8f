' Drives a batch fax-ordering job. This form never shows itself: on load it prepares the shared
' database object and settings and builds the frmTemplate form that holds the range inputs and
' function keys. When shown, it opens that template modally and closes itself once the template
' returns. Key presses on the template arrive through the Frmプリント範囲_Out event, and F12 runs the
' order flow: MakeSQL and GetToDataTable read unsent HACYU rows, Execute splits them into
' store/supplier pairs, and SendFax renders a report per pair to a TIFF, converts it with
' AxSfwDoc1 and queues it on AxSTARFAX1. After a successful hand-off, UpDate_SendDate stamps
' SENDDATE on the pair's slips and AddListView records the outcome. MakeSQL and AddParam share
' mlstParams, and the current pair's rows live in the global gdtbTable, which Execute, SendFax and
' AddListView all read.
Imports System.Data
Imports Oracle.DataAccess.Client
Imports System.Threading
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports Cm = clsCommDB.mclsCommDB
Imports System.IO

Public Class frmH0204MT

#Region " 宣言 "

    '-----------------------------
    'ユーザー構造体
    '-----------------------------
    Private Structure MailInfo
        ''' <summary>
        ''' Carries one store/supplier pair's data from Execute to UpDate_SendDate and AddListView;
        ''' Execute overwrites every field for each pair.
        ''' </summary>
        Public strFileName As String
        Public strMailAddr As String
        Public strSiireNM As String
        Public strTenpoNM As String
        Public intTenpo As Integer
        Public intSiire As Integer
        ''' <summary>
        ''' Concatenated 16-character keys, each an 8-digit S_DATE plus an 8-digit DENP, both
        ''' zero-padded, each followed by '/'; S_DATE 7 with slip 123 gives "0000000700000123/". The
        ''' trailing slash leaves an empty last element after Split, which is why both readers loop
        ''' only to Length - 2.
        ''' </summary>
        Public strSdateDenp As String

        Public Sub Clear()
            strFileName = ""
            strMailAddr = ""
            strSiireNM = ""
            strTenpoNM = ""
            intTenpo = 0
            intSiire = 0
            strSdateDenp = ""
        End Sub
    End Structure

    '-----------------------------
    'フォーム間制御（明細フォーム）
    '-----------------------------
    Private WithEvents mFrmプリント範囲 As frmTemplate

    '-----------------------------
    'デリゲートによる明細フォーム制御（明細フォーム）
    '-----------------------------
    Public Delegate Sub DispResultDelegate()
    ''' <summary>
    ''' Assigned on F6 just before the external program starts; Proc_Exit invokes it on the UI
    ''' thread when that program ends.
    ''' </summary>
    Private mdgtDispResult As DispResultDelegate

    '-----------------------------
    '抽出条件のバインド変数
    '-----------------------------
    Private mlstParams As New System.Collections.Generic.List(Of OracleParameter)
#End Region

#Region " フォームロード "
    ''' <summary>
    ''' Runs before Shown. gobjCommDB is created only if no earlier form made it, and a failed
    ''' pfc共通開始 ends the whole process with End rather than just closing the form.
    ''' </summary>
    Private Sub frmH0204MT_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'INIファイルを読込み、必要な情報をグローバル変数に格納
        'オラクル情報収得クラスの作成、プロセス情報の登録

        Dim strMSG As String = ""

        ' XML path handed to the frmTemplate constructor below.
        Dim conf As String = System.Windows.Forms.Application.StartupPath() + "\INI\H0204MT_FAX発注.xml"
        '◆オブジェクトの生成
        '-------------------------------------------------------------------------------
        If gobjCommDB Is Nothing Then
            gobjCommDB = New clsCommDB.mclsCommDB
            gobjCommDB.mstrPATH = System.Windows.Forms.Application.StartupPath
            gobjCommDB.mstrPGMID = gstrPGMID
            If gobjCommDB.pfc共通開始(Nothing) = False Then
                strMSG = "プログラム開始できませんでした。強制終了いたします。"
                MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If
        Else
            ' When the object already exists, only path and program id are refreshed; pfc共通開始 is
            ' not called again.
            gobjCommDB.mstrPATH = System.Windows.Forms.Application.StartupPath
            gobjCommDB.mstrPGMID = gstrPGMID
        End If

        '◆初期設定取得
        '-------------------------------------------------------------------------------
        With gobjCommDB
            ' Copied once into globals; gintIni会社 is then used by every query and UPDATE in this
            ' class.
            gintIni会社 = .Xml初期設定.Xml会社
            gintIni店舗 = .Xml初期設定.Xml店舗
            gstrIni名称 = .Xml初期設定.Xml名称
            gintIni端末 = .Xml初期設定.Xml端末
            gstrIni端末名称 = .Xml初期設定.Xml端末名称
            glngIni担当者 = .Xml初期設定.Xml担当者
            gintIni複数起動 = .Xml初期設定.Xml複数起動
            gstrIniオラクル = .Xml初期設定.Xmlオラクル
            gstrIniCSV_READ_PATH = .Xml初期設定.XmlCSV_READ_PATH
            gstrIniCSV_READ_PATHLast = .Xml初期設定.XmlCSV_READ_PATHLast
            gintIniCSV_READ_Last = .Xml初期設定.XmlCSV_READ_Last
            gstrIniCSV_WRITE_PATH = .Xml初期設定.XmlCSV_WRITE_PATH
            gstrIniCSV_WRITE_PATHLast = .Xml初期設定.XmlCSV_WRITE_PATHLast
            gintIniCSV_WRITE_Last = .Xml初期設定.XmlCSV_WRITE_Last
            gstrIniEXCEL_PATH = .Xml初期設定.XmlEXCEL_PATH
            gstrIniPDF_PATH = .Xml初期設定.XmlPDF_PATH
            gstrIniLOG_PATH = .Xml初期設定.XmlLOG_PATH
            gstrIniLOG = .Xml初期設定.XmlLOG
            gintIni端末Level = .Xml初期設定.Xml端末Level
            gintIni担当Level = .Xml初期設定.Xml担当Level
            gintIniメンテMode = .Xml初期設定.XmlメンテMode
            gblnIni実行chk = .Xml初期設定.Xml実行チェック
            gintIniSuperPassWord = .Xml初期設定.XmlSuperPassWord
            gintIniPrintNo = .Xml初期設定.XmlPrintNo
            gintIni検索 = .Xml初期設定.Xml検索
            gintIni処理店舗 = .Xml初期設定.Xml処理店舗
            gintIni週開始曜日 = .Xml初期設定.Xml週開始曜日
            gstrIniプリンター = .Xml初期設定.Xmlプリンター
            gintIni合計検証 = .Xml初期設定.Xml合計検証
            gintIni複数実行 = .Xml初期設定.Xml複数実行
            gintIni履歴実行 = .Xml初期設定.Xml履歴実行
            gintIniMATE = .Xml初期設定.XmlMATE
            gintIni発仕分配 = .Xml初期設定.Xml発仕分配
            gintIni伝票変更Pass = .Xml初期設定.Xml伝票変更Pass
            gintIni伝票削除Pass = .Xml初期設定.Xml伝票削除Pass
            gintIni下代表示 = .Xml初期設定.Xml下代表示
        End With


        ' The same instance is stored both globally and in the WithEvents field, so this class's
        ' Load, Shown and Frmプリント範囲_Out handlers fire for the global template.
        gFrmプリント範囲 = New frmTemplate(gobjCommDB, conf)
        mFrmプリント範囲 = gFrmプリント範囲
        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            ' Shows this assembly's ProductVersion in the template's header area.
            .CntHP.mcntHP_NAME(2) = "Ver " & Me.ProductVersion
            .Text = " "
        End With

    End Sub
#End Region

#Region " フォームペイント（フォーム表示完了時）"
    '------------------------------------------------------------------------------
    'フォーム表示（表示後）
    '------------------------------------------------------------------------------
    Private Sub frmH0204MT_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' ShowDialog blocks until the template closes; this form then closes too.
        gFrmプリント範囲.ShowDialog()
        Me.Close()
    End Sub
#End Region

#Region " 発注処理 実行 "

    ''' <summary>
    ''' Called only from F12, after GetPrintData has filled dtbTable with every selectable row,
    ''' sorted by TENPO, SIIRE, S_DATE, DENP, GYO. Returns -1 when the fax side cannot be prepared,
    ''' otherwise 0.
    ''' </summary>
    Private Function Execute(dtbTable As DataTable) As Integer
        Dim strMSG As String = ""
        Dim intRet As Integer = 0
        Dim strFilePath As String

        ' A 261-character buffer of null characters, passed by reference so GetStarFaxSendFolder
        ' can replace it with the send folder path.
        strFilePath = New String(CChar(vbNullChar), 261)
        strMSG = CheckStarFax(strFilePath)
        If strMSG <> "" Then
            MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return -1
        End If

        With mFrmプリント範囲.CntFP
            .mcntFPstrMsg = "ＦＡＸデータの作成中です　・・・　"
            .cntsubFP_Disp(5)
            .Refresh()
        End With

        ' Clears earlier results and removes any sorter, so rows stay in the order the pairs are
        ' processed.
        With mFrmプリント範囲.ListView1 '----------------------------------------------------- ListView1
            .Items.Clear()
            .ListViewItemSorter = Nothing
        End With    'With mFrmプリント範囲.ListView1 '--------------------------------------- ListView1

        '------------------------------------------------------------------------------
        '印刷データをリストに落とし込む（作りやすいように）
        '------------------------------------------------------------------------------
        Dim dtrRow As DataRow = Nothing

        Dim strSdateDenp As String = ""
        Dim strWorkSdateDenp As String = ""
        Dim strKeySdateDenp As String = ""

        Dim udtMailInfo As New MailInfo()
        Dim intRetUpDate As Integer = 0

        ' The pair list must be complete before the main loop. From F12, dtbTable and gdtbTable
        ' are the same DataTable, and each GetPrintData below clears and reloads it.
        Dim lstTenpoSiire As New System.Collections.Generic.List(Of String)
        Dim strCurTenpoSiire As String = ""
        Dim strKeyTS As String = ""
        ' Key is TENPO padded to 5 digits plus SIIRE padded to 6; store 12 and supplier 345 give
        ' "00012000345". Because rows arrive sorted by TENPO then SIIRE, comparing with the
        ' previous key is enough to keep each pair once.
        For Each dtrRow In dtbTable.Rows
            strCurTenpoSiire = dtrRow("TENPO").ToString.PadLeft(5, "0"c) &
                               dtrRow("SIIRE").ToString.PadLeft(6, "0"c)
            If strKeyTS <> strCurTenpoSiire Then
                lstTenpoSiire.Add(strCurTenpoSiire)
            End If
            strKeyTS = strCurTenpoSiire
        Next


        '---------------------
        'メイン処理
        '---------------------

        strWorkSdateDenp = ""
        strKeySdateDenp = ""

        intRetUpDate = 0
        '店舗・仕入毎のループ
        For Each strCurTenpoSiire In lstTenpoSiire

            '印刷データ取得
            If GetPrintData(gdtbTable, strCurTenpoSiire) <= 0 Then
                ' GetPrintData with a pair key re-queries only this store and supplier into
                ' gdtbTable. A pair that returns no rows or errors is skipped, with no fax and no
                ' ListView row.
                Continue For
            End If
            ' Reset for each pair so slips and update results do not carry over from the previous
            ' pair.
            strWorkSdateDenp = ""
            strKeySdateDenp = ""
            strSdateDenp = ""
            intRetUpDate = 0

            '納期日・伝票毎の文字列を連結
            For Each dtrRow In gdtbTable.Rows
                ' Same previous-key technique at slip level: two detail lines of slip 123 on
                ' S_DATE 7 add only one "0000000700000123/", because rows are sorted by S_DATE
                ' then DENP.
                strWorkSdateDenp = dtrRow("S_DATE").ToString.PadLeft(8, "0"c) & dtrRow("DENP").ToString.PadLeft(8, "0"c)
                If strKeySdateDenp <> strWorkSdateDenp Then
                    strSdateDenp &= strWorkSdateDenp & "/"
                End If


                strKeySdateDenp = strWorkSdateDenp

            Next

            '----------------------------------------------------------------------------
            'FAX送信処理
            '----------------------------------------------------------------------------
            udtMailInfo.strFileName = ""
            udtMailInfo.strMailAddr = ""
            ' Names are taken from the first row; every row in gdtbTable now belongs to this pair.
            udtMailInfo.strSiireNM = gdtbTable.Rows(0)("SIIRE_NM").ToString
            udtMailInfo.strTenpoNM = gdtbTable.Rows(0)("TENPO_NM").ToString
            ' Recovers the numbers from the fixed-width key: the first 5 characters are the store,
            ' the next 6 the supplier, so "00012000345" gives 12 and 345.
            udtMailInfo.intTenpo = CInt(strCurTenpoSiire.Substring(0, 5))
            udtMailInfo.intSiire = CInt(strCurTenpoSiire.Substring(5, 6))
            udtMailInfo.strSdateDenp = strSdateDenp

            ' SendFax reads gdtbTable and gintRptType, which MakeSQL set, for the current pair; 0
            ' means conversion and queueing both succeeded.
            intRet = SendFax(strFilePath)    '◆FAX送信
            If intRet = 0 Then
                ' SENDDATE is stamped only after a successful hand-off, so a failed pair stays
                ' selectable in the next run.
                intRetUpDate = UpDate_SendDate(udtMailInfo)   '◆SENDDATEに出力
                If intRetUpDate < 0 Then
                    ' Only one message is kept however many pairs fail; it is shown once after the
                    ' loop.
                    strMSG = "発注完了の処理（SENDDATEの更新）に失敗したデータがあります。"
                End If
            Else
                ' On a send failure the pair is logged and its slips keep SENDDATE 0.
                gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "FAXﾌｧｲﾙ 店舗/仕入先 : " & strCurTenpoSiire & "  の作成に失敗しました", Nothing)
            End If

            ' A row is added for both success and failure, using the send and update codes of this
            ' pair.
            AddListView(intRet, udtMailInfo, intRetUpDate)  '◆ListView作成
        Next

        '------------------------
        With mFrmプリント範囲.CntFP
            ' Final progress text; on success F12 replaces it with its own message.
            .mcntFPstrMsg = "ＦＡＸデータを作成しました。スターＦＡＸで確認出来ます。"
            .cntsubFP_Disp(5)
            .Refresh()
        End With
        If strMSG <> "" Then
            MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' The return is 0 even when some pairs failed. The result for each pair appears in the
        ' ListView, and a failed SENDDATE update is also shown in the message above.
        Return 0
    End Function

    '--------------------------------------------------------------------------------------------
    'プリント前の処理チェック
    '   印刷開始前にスターFAXのチェックを行う
    '   スターFAXの起動を確認し、送信フォルダーのパスを取得
    '--------------------------------------------------------------------------------------------
    Private Function CheckStarFax(ByRef strFilePath As String) As String
        Dim strMSG As String = ""
        With mFrmプリント範囲
            ' Fills strFilePath with the send work folder, which SendFax uses as the directory for
            ' the .SFD file.
            Call .AxSfwDoc1.GetStarFaxSendFolder(strFilePath)
            If strFilePath = "" Then
                strMSG = "送信作業フォルダを取得出来ませんでした。" & vbCrLf &
                         "　　    処理を中止します。"
                Return strMSG
            End If

            ' A MonStatus of 0 leads to a MonExec(5) start attempt, and any nonzero return aborts.
            ' DoEvents then lets pending window messages run before the job continues.
            If .AxSTARFAX1.MonStatus = 0 Then
                If .AxSTARFAX1.MonExec(5) <> 0 Then
                    strMSG = "スターＦＡＸの起動に失敗しました。" & vbCrLf &
                             "　　     処理を中止します。"

                    Return strMSG
                End If
                Application.DoEvents()
            End If
        End With
        Return strMSG
    End Function
    ''' <summary>
    ''' Renders gdtbTable with the layout chosen by gintRptType, exports it to a TIFF under
    ''' StartupPath\FAX, converts that into an .SFD file in the send folder and queues it. Returns
    ''' -1 if the TIFF is missing, otherwise the code from ConvertStarFaxFile or FaxSendEx.
    ''' </summary>
    Private Function SendFax(strFilePath As String) As Integer
        Dim rptReport As SectionReport = Nothing
        Dim strFileName As String
        Dim intRet As Integer = -1

        Dim intPage As Short = 0, intNumPage As Short = 0, intCurrentPage As Short = 0
        Dim intReduction As Short = 1

        ' Named by the current second, so an existing file of the same name is deleted first and
        ' the export writes a fresh one.
        strFileName = System.Windows.Forms.Application.StartupPath & "\FAX\" & Now.ToString("yyyyMMddHHmmss") & ".Tiff"
        If My.Computer.FileSystem.FileExists(strFileName) Then
            My.Computer.FileSystem.DeleteFile(strFileName)
        End If

        ' Types 1, 3, 4 and 5 pick dedicated layouts and any other value picks rptHacyu; type 5
        ' first replaces gdtbTable with ReMakeDataTable's result. The F5 preview repeats the same
        ' mapping.
        If gintRptType = 1 Then
            rptReport = New rptHacyuFish()
        ElseIf gintRptType = 3 Then
            rptReport = New rptHacyu1()
        ElseIf gintRptType = 4 Then
            rptReport = New rptHacyuFish1()
        ElseIf gintRptType = 5 Then         'ﾘﾄﾙｽﾀｰ
            gdtbTable = ReMakeDataTable(gdtbTable)
            rptReport = New rptLittleStar()
        Else
            rptReport = New rptHacyu()
        End If
        rptReport.Run()

        'Tiff形式に変換
        TiffExport1.Export(rptReport.Document, strFileName)
        '変換された時間を待つ
        System.Threading.Thread.Sleep(1000)

        ' The one-second pause before this check gives the export time to finish writing. Without
        ' the file, nothing is sent and the method returns -1.
        If My.Computer.FileSystem.FileExists(strFileName) Then
            Dim strToFaxNo As String
            Dim strDestName As String
            ' Fax number and destination come from the pair's supplier columns; NVL in MakeSQL
            ' turns a missing FAX into "0".
            strToFaxNo = gdtbTable.Rows(0)("FAX").ToString          'FAX送信
            strDestName = gdtbTable.Rows(0)("SIIRE_NM").ToString    '相手先名

            Dim strSFD As String
            ' SFD name is the current second plus the supplier code, written into the folder
            ' CheckStarFax obtained.
            strSFD = strFilePath & "\" & Now.ToString("yyyyMMddHHmmss") & "_" & gdtbTable.Rows(0)("SIIRE").ToString & ".SFD"

            With mFrmプリント範囲
                ' Page values go in as 0 and reduction as 1; only a 0 result from the conversion
                ' leads to FaxSendEx.
                intRet = .AxSfwDoc1.ConvertStarFaxFile(strFileName, strSFD, intPage, intNumPage, intCurrentPage, intReduction)
                If intRet = 0 Then
                    intRet = mFrmプリント範囲.AxSTARFAX1.FaxSendEx(strDestName, strSFD, strToFaxNo, "")
                End If
            End With   'With mFrmプリント範囲
        End If

        Return intRet
    End Function

    'ListView形成（帳票印刷時）-----------------------
    Private Sub AddListView(ByVal intRet As Integer, udtMailInfo As MailInfo,
                            ByVal intRetUpDate As Integer)
        Dim objLVItem As ListViewItem
        Dim strStatus As String = "  ○ 成功"
        Dim strDenp As String = ""
        Dim strDate As String = ""
        Dim strSuccess As String = "  ○ 成功"

        ' Split leaves an empty last element, so the loop stops at Length - 2. Two slips give two
        ' entries joined with ", ".
        Dim strSdateDenp() As String = udtMailInfo.strSdateDenp.Split("/"c)

        For intCol As Integer = 0 To strSdateDenp.Length - 2
            If intCol > 0 Then
                strDate &= ", "
                strDenp &= ", "
            End If
            ' The 8-digit S_DATE is formatted with literal slashes, so 12345678 gives 1234/56/78.
            ' CInt strips the slip's padding, so 00000123 gives 123.
            strDate &= CInt(strSdateDenp(intCol).Substring(0, 8)).ToString("0000/00/00")
            strDenp &= CInt(strSdateDenp(intCol).Substring(8, 8)).ToString
        Next

        objLVItem = mFrmプリント範囲.ListView1.Items.Add(udtMailInfo.strSiireNM)    '仕入先
        With objLVItem.SubItems
            .Add(udtMailInfo.strTenpoNM)                                            '店名
            .Add(strDate)                                                           '納期日
            .Add(strDenp)                                                           '発注伝票
            ' TANTO is read from gdtbTable's first row, which still holds the current pair when
            ' Execute calls this.
            .Add(gdtbTable.Rows(0)("TANTO").ToString)                               '担当者名
            ' The send column fails on any nonzero send code, and the update column fails on any
            ' nonzero update code.
            If intRet <> 0 Then
                strStatus = "  × 失敗"
            End If
            If intRetUpDate <> 0 Then
                strSuccess = "  × 失敗"
            End If
            ' 未送信がある時
            If intRet = -99 Then
                strStatus = "未送信"
                strSuccess = " "
            End If
            .Add(strStatus)
            .Add(strSuccess)
        End With    'With objLVItem.SubItems
    End Sub

    ''' <summary>
    ''' Builds an UPDATE that stamps today on the HACYU rows matching one DataRow's S_DATE, TENPO,
    ''' SIIRE and DENP, limited to HAHOU 2 and DELDATE 0. Returns ExecuteNonQuery's result.
    ''' </summary>
    Private Function UpDateFaxFied(row As DataRow) As Integer
        Dim strSQL As String = ""

        strSQL &= " update HACYU set "
        ' HENDATE, KOSDATE and SENDDATE get today as a yyyyMMdd number and KOSTIME gets HHmmss,
        ' each read from Now separately.
        strSQL &= "  HENDATE = " & Now.ToString("yyyyMMdd")
        strSQL &= " ,KOSDATE = " & Now.ToString("yyyyMMdd")
        strSQL &= " ,KOSTIME = " & Now.ToString("HHmmss")
        strSQL &= " ,PGMID   = '" & gstrPGMID & "'"
        strSQL &= " ,SENDDATE= " & Now.ToString("yyyyMMdd")

        strSQL &= " where "
        strSQL &= "       KAISYA = " & gintIni会社
        strSQL &= "   and S_DATE = " & row("S_DATE").ToString
        strSQL &= "   and TENPO  = " & row("TENPO").ToString
        strSQL &= "   and SIIRE  = " & row("SIIRE").ToString
        strSQL &= "   and DENP   = " & row("DENP").ToString
        strSQL &= "   and HAHOU    = 2 "
        strSQL &= "   and DELDATE  = 0 "

        Return mFrmプリント範囲.ExecuteNonQuery(strSQL)
    End Function

#End Region

#Region " TEMPLATEフォーム制御 "
    ''' <summary>
    ''' Runs when the template loads, before it is shown. Debug mode depends on a /DEBUG switch
    ''' anywhere in the command line, matched case-insensitively.
    ''' </summary>
    Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles mFrmプリント範囲.Load
        gblnDebug = False
        If Command().ToUpper().IndexOf("/DEBUG") > -1 Then '  デバッグモードチェック
            gblnDebug = True
        End If

        ' Each key is enabled both in CntFP's flags and in Fkey. F5 layout and F8 data view exist
        ' only in debug mode, and F7 is always off.
        With mFrmプリント範囲.CntFP
            .mcntFPintF_FUNC(1) = True         '終了
            .mcntFPintF_FUNC(3) = True        'メニュー
            .mcntFPintF_FUNC(5) = gblnDebug            'レイアウト
            .mcntFPintF_FUNC(6) = True           '確認
            .mcntFPintF_FUNC(7) = False         '順番指定なし
            .mcntFPintF_FUNC(8) = gblnDebug           '画面データ
            .mcntFPintF_FUNC(12) = True        '発注
            .mcntFPintF_FUNC(13) = True        '範囲指定
        End With

        With mFrmプリント範囲
            .Fkey(1) = True         '終了
            .Fkey(3) = True         'メニュー
            .Fkey(5) = gblnDebug         'レイアウト
            .Fkey(6) = True         '確認
            .Fkey(7) = False         '順番指定なし
            .Fkey(8) = gblnDebug         '画面データ
            .Fkey(12) = True         '発注
            .Fkey(13) = True         '範囲指定

        End With
        '作業フォルダ内のファイル読込、削除
        If Not My.Computer.FileSystem.DirectoryExists(System.Windows.Forms.Application.StartupPath & "\FAX") Then
            ' SendFax writes its TIFFs into StartupPath\FAX, so the folder is created here if
            ' missing.
            My.Computer.FileSystem.CreateDirectory(System.Windows.Forms.Application.StartupPath & "\FAX")
        End If
        ' Empties the TIFF work folder on every start, so files from earlier runs do not
        ' accumulate.
        For Each strFile As String In My.Computer.FileSystem.GetFiles(System.Windows.Forms.Application.StartupPath & "\FAX\")
            My.Computer.FileSystem.DeleteFile(strFile)
        Next

    End Sub

    ''' <summary>
    ''' Loads the company record from SYSTM for gintIni会社 into gudtSystmInfo, then reads three SNAME
    ''' values under main 999 (subs 20, 69 and 86) into globals.
    ''' </summary>
    Private Sub mFrmプリント範囲_Shown(sender As Object, e As EventArgs) Handles mFrmプリント範囲.Shown
        Dim oraDB As clsSYSTM.mclsSYSTM
        Dim Ora名称 As clsSNAME.mclsSNAME

        oraDB = New clsSYSTM.mclsSYSTM
        oraDB.mcnnMate = gobjCommDB.mcnnMate
        oraDB.mobjcommDB = gobjCommDB
        oraDB.subシステム_Clear_All()
        oraDB.mudtSYSTM(0).mintKAISYA = gintIni会社

        ' "SYSTM"
        oraDB.fncシステム_get()
        mFrmプリント範囲.gudtSystmInfo.mstrNM = oraDB.mudtSYSTM(0).mstrNM
        mFrmプリント範囲.gudtSystmInfo.mstrZIPCD = oraDB.mudtSYSTM(0).mstrZIPCD
        mFrmプリント範囲.gudtSystmInfo.mstrADDR1 = oraDB.mudtSYSTM(0).mstrADDR1
        mFrmプリント範囲.gudtSystmInfo.mstrADDR2 = oraDB.mudtSYSTM(0).mstrADDR2
        mFrmプリント範囲.gudtSystmInfo.mstrTEL = oraDB.mudtSYSTM(0).mstrTEL
        mFrmプリント範囲.gudtSystmInfo.mstrFAX = oraDB.mudtSYSTM(0).mstrFAX
        mFrmプリント範囲.gudtSystmInfo.mintHADENGYO = oraDB.mudtSYSTM(0).mintHADENGYO

        'Oracle 名称マスタ情報アクセス
        Ora名称 = New clsSNAME.mclsSNAME
        Ora名称.mcnnMate = gobjCommDB.mcnnMate
        Ora名称.mobjcommDB = gobjCommDB
        With Ora名称
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 20
            If .fncその他名_get() = True Then
                ' gintNotUse keeps its prior value when the lookup fails or VALUE1 is not
                ' positive. gintAddrType and gintAddrSiire are reset to 0 first and then take
                ' VALUE1 as it comes.
                If 0 < .mudtSNAME(0).mdecVALUE1 Then
                    gintNotUse = .mudtSNAME(0).mdecVALUE1 '未使用時不可：0＝不可 1＝可
                End If
            End If
            gintAddrType = 0 'アドレス種別
            With Ora名称
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = 999
                .mudtSNAME(0).mlngSUB = 69
                If .fncその他名_get() = True Then
                    gintAddrType = .mudtSNAME(0).mdecVALUE1 'アドレス種別
                End If
            End With
            gintAddrSiire = 0 'アドレス仕入判別  0:特定の仕入先のみ 1:全ての仕入先
            With Ora名称
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = 999
                .mudtSNAME(0).mlngSUB = 86
                If .fncその他名_get() = True Then
                    gintAddrSiire = .mudtSNAME(0).mdecVALUE1 'アドレス仕入判別
                End If
            End With
        End With

    End Sub

#End Region

#Region " Fキー制御 "
    'キーイベントは、明細フォームで発生するため、イベント経由で通知する

    '----------------------------------------------------------------------
    'フォーム間制御（イベントプロシージャ）
    '----------------------------------------------------------------------
    Public Sub mFrmプリント範囲_Out(ByVal e As Integer) Handles mFrmプリント範囲.Frmプリント範囲_Out
        Dim strMSG As String = ""
        Dim intRet As Integer = 0
        Dim rptReport As SectionReport = Nothing

        ' e is the function-key number raised by the template; after the Select the cursor and F3
        ' are restored. F1 returns early while the fax monitor is running.
        Select Case e
            Case 1  'F1:終了
                With mFrmプリント範囲
                    ' Closing is refused while MonStatus is nonzero; the user is told to end the
                    ' monitor first.
                    If .AxSTARFAX1.MonStatus <> 0 Then
                        strMSG = "スターＦＡＸが起動しています。" & vbCrLf &
                                 "ＦＡＸの送信完了を確認して、スターＦＡＸを終了して下さい。" & vbCrLf &
                                 "タスクバーにある STARFAX をクリックすると表示されます。"
                        MessageBox.Show(strMSG, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    .Close()
                End With
                Me.Close()
            Case 3    'F3:メニュー
                '小売では使用しない
            Case 5  'F5:レイアウト
                ' gblnDebug stays True after the preview. F12 resets it to False before sending,
                ' so UpDate_SendDate still filters on HAHOU.
                gblnDebug = True
                '印刷データ取得
                If GetPrintData(gdtbTable, "") > 0 Then
                    With mFrmプリント範囲.CntFP
                        .mcntFPstrMsg = "印刷レイアウト作成中　・・・　"
                        .cntsubFP_Disp(5)
                        .mcntFPintPbar(0) = 100
                        .mcntFPintPbar(1) = 30
                        .cntsubFP_Disp(6)
                        .Refresh()
                    End With

                    'ユーザー帳票作成後、プレビュー表示
                    rptReport = Nothing
                    ' Same layout mapping as SendFax; type 5 also reshapes gdtbTable before the
                    ' report is built.
                    If gintRptType = 1 Then
                        rptReport = New rptHacyuFish()
                    ElseIf gintRptType = 3 Then
                        rptReport = New rptHacyu1()
                    ElseIf gintRptType = 4 Then
                        rptReport = New rptHacyuFish1()
                    ElseIf gintRptType = 5 Then         'ﾘﾄﾙｽﾀｰ
                        gdtbTable = ReMakeDataTable(gdtbTable)
                        rptReport = New rptLittleStar()
                    Else
                        rptReport = New rptHacyu()
                    End If

                    ' The viewer gets the report's Document before Run fills it, and ShowDialog
                    ' blocks until the preview closes.
                    frmView.Viewer1.Document = rptReport.Document
                    rptReport.Run()
                    frmView.ShowDialog()

                    With mFrmプリント範囲.CntFP
                        .mcntFPstrMsg = ""
                        .cntsubFP_Disp(5)
                        .mcntFPintPbar(1) = 0
                        .cntsubFP_Disp(6)
                        .Refresh()
                    End With
                End If

            Case 6  'F6:確認
                ' Path of a program taken from item 0's mstrMemo2; nothing happens when that file
                ' does not exist.
                Dim strFilePath As String = Trim(mFrmプリント範囲.gudt項目Data(0).mstrMemo2)
                If My.Computer.FileSystem.FileExists(strFilePath) Then
                    ' The delegate is created before the process starts, because Proc_Exit invokes
                    ' it from another thread.
                    mdgtDispResult = New DispResultDelegate(AddressOf DispResult)

                    Dim proc As Process
                    proc = New Process
                    proc.StartInfo.FileName = strFilePath
                    ' Exited is watched before the start, so a program that ends at once still
                    ' re-enables the template.
                    proc.EnableRaisingEvents = True
                    AddHandler proc.Exited, AddressOf Proc_Exit
                    ' Proc_Exit's Invoke waits for this UI thread, so even a quick exit runs
                    ' DispResult only after this handler has disabled the template.
                    proc.Start()

                    '  印刷ファイル呼出
                    mFrmプリント範囲.Enabled = False
                End If


            Case 7  'F7:順番指定なし
                '小売は無し

            Case 8  'F8:画面データ
                '印刷データ取得
                If GetPrintData(gdtbTable, "") > 0 Then
                    ' Shows the raw query result in a grid; available only when F8 is enabled in
                    ' debug mode.
                    With frmDebug
                        .DataGridView1.DataSource = gdtbTable
                        .ShowDialog()
                    End With
                End If
            Case 12 'F12:発注
                ' Clears any debug flag left by F5, so the SENDDATE update keeps its HAHOU filter.
                gblnDebug = False
                '印刷データ取得
                If GetPrintData(gdtbTable, "") > 0 Then
                    ' Execute receives the global table itself, so it and GetPrintData work on the
                    ' same DataTable.
                    intRet = Execute(gdtbTable)
                    If intRet = 0 Then
                        With mFrmプリント範囲.CntFP
                            .mcntFPstrMsg = "ＦＡＸデータを作成しました。 F6.確認で送信完了を確認して下さい。"
                            .cntsubFP_Disp(5)
                            .Refresh()
                        End With
                    End If
                End If
            Case 13 'F13:範囲指定

            Case Else

        End Select

        'フォーム共通処理
        With mFrmプリント範囲
            ' Undoes GetPrintData's wait cursor and F3 disable; this runs after each key in the
            ' Select.
            .Cursor = Cursors.Default
            .Fkey(3) = True         'メニュー
            .subFkey_Function()
        End With

    End Sub

    ''' <summary>
    ''' Builds the SQL, which also rebuilds mlstParams and sets gintRptType, shows progress,
    ''' disables F3, then loads dtbTable. An empty strTenpoSiire uses the form's ranges and an
    ''' 11-character pair key fixes store and supplier. Returns the row count, 0 or -1; on those
    ''' two, FncGET_MSG(15, 15)'s text is shown and the cursor is restored.
    ''' </summary>
    Private Function GetPrintData(ByRef dtbTable As DataTable, strTenpoSiire As String) As Integer
        Dim strSQL As String = MakeSQL(strTenpoSiire)
        gintRow = 0

        With mFrmプリント範囲.CntFP
            .mcntFPstrMsg = "データの抽出中です　・・・　"
            .cntsubFP_Disp(5)
            .mcntFPintPbar(0) = 100
            .mcntFPintPbar(1) = 10
            .Refresh()
        End With

        With mFrmプリント範囲
            .Cursor = Cursors.WaitCursor
            .Fkey(3) = False           'メニュー
            .subFkey_Function()
        End With

        ' The function name is the return value; it is assigned here and tested below.
        GetPrintData = GetToDataTable(strSQL, dtbTable)
        If GetPrintData <= 0 Then
            With gobjCommDB
                If .FncGET_MSG(15, 15) = True Then
                    mFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            mFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            mFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
            mFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            mFrmプリント範囲.Cursor = Cursors.Default
        End If
    End Function

    ''' <summary>
    ''' Runs strSQL on the shared connection with the current mlstParams and loads the rows into the
    ''' caller's table. The table is cleared first, so old rows are never kept. On an exception the
    ''' SQL is logged and -1 is returned.
    ''' </summary>
    Public Function GetToDataTable(ByVal strSQL As String, ByRef dtbTable As DataTable) As Integer
        Dim oraCMD As OracleCommand
        Dim oraDTR As OracleDataReader = Nothing
        GetToDataTable = 0
        oraCMD = New OracleCommand
        dtbTable.Clear()

        Try
            With oraCMD
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
                ' BindByName matches :P0, :P1 and so on by name; without it, Oracle.DataAccess
                ' binds parameters by position.
                .BindByName = True
                For Each oraPRM As OracleParameter In mlstParams
                    ' The parameter objects come from the list MakeSQL rebuilt just before this
                    ' call.
                    .Parameters.Add(oraPRM)
                Next
            End With

            oraDTR = oraCMD.ExecuteReader
            dtbTable.Load(oraDTR, LoadOption.OverwriteChanges)
            GetToDataTable = dtbTable.Rows.Count

        Catch ex As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            GetToDataTable = -1
        End Try

        ' The reader is closed and the command disposed on both the success and the failure path.
        If oraDTR IsNot Nothing AndAlso Not oraDTR.IsClosed Then
            oraDTR.Close()
        End If
        oraCMD.Dispose()

    End Function

    '抽出条件の値をバインド変数として登録し、SQL上の名前を返す
    Private Function AddParam(ByVal strValue As String) As String
        ' Names follow the list size, so the first call gives :P0 and the second :P1. The value is
        ' the text as typed in the form.
        Dim strName As String = "P" & mlstParams.Count.ToString
        mlstParams.Add(New OracleParameter(strName, strValue))
        Return ":" & strName
    End Function

    ''' <summary>
    ''' Returns the SELECT for unsent fax orders, outer-joined to product, store, supplier, maker
    ''' and staff names, and rebuilds mlstParams to match. Also sets gintRptType from item 0's
    ''' mintNoteFlag, so every query also selects the report layout.
    ''' </summary>
    Private Function MakeSQL(strTenpoSiire As String) As String
        Dim strSQL As String = ""
        mlstParams.Clear()
        gintRptType = mFrmプリント範囲.gudt項目Data(0).mintNoteFlag
        '◆取得条件の設定
        With mFrmプリント範囲

            strSQL &= " SELECT "
            strSQL &= "   NVL(A.TENPO ,0 ) AS TENPO "
            strSQL &= "  ,NVL(A.SIIRE ,0 ) AS SIIRE "
            strSQL &= "  ,NVL(A.S_DATE,0 ) AS S_DATE "
            strSQL &= "  ,NVL(A.KOSU  ,0 ) AS KOSU  "
            ' When TAXKUBN is 1, UKINS and DKINS are taken; otherwise UKIN and DKIN are taken
            ' under the same alias.
            strSQL &= "  ,DECODE(A.TAXKUBN, 1, A.UKINS, A.UKIN) AS UKINS "
            strSQL &= "  ,DECODE(A.TAXKUBN, 1, A.DKINS, A.DKIN) AS DKINS "
            strSQL &= "  ,NVL(A.DENP  ,0 ) AS DENP  "
            strSQL &= "  ,NVL(A.TANTO ,0 ) AS TANTO "
            strSQL &= "  ,NVL(A.NDATE ,0 ) AS NDATE "
            strSQL &= "  ,NVL(A.GYO   ,0 ) AS GYO "
            strSQL &= "  ,NVL(A.MEMO1 ,' ' ) AS MEMO1 "

            strSQL &= "  ,NVL(A.JAN ,0 ) AS JAN "
            strSQL &= "  ,NVL(B.NM  ,' ' ) AS JAN_NM "
            strSQL &= "  ,NVL(B.KIKAKU ,' ' ) AS KIKAKU "
            strSQL &= "  ,NVL(B.MEMO   ,' ' ) AS MEMO "
            strSQL &= "  ,NVL(A.UKIN ,0 ) AS UKIN "
            strSQL &= "  ,NVL(A.DKIN ,0 ) AS DKIN "

            strSQL &= "  ,NVL(C.NM  , ' ') AS TENPO_NM "
            strSQL &= "  ,NVL(D.NM  , ' ') AS SIIRE_NM "
            strSQL &= "  ,NVL(D.DAIHY, ' ') AS SIIRE_DAIHY "
            strSQL &= "  ,NVL(F.NM  , ' ') AS MAKER_NM "
            strSQL &= "  ,NVL(D.FAX , '0') AS FAX "
            strSQL &= "  ,NVL(G.NM  , ' ') AS TANTO_NM "

            ' Joins are written with Oracle's (+) markers further down, so an order whose master
            ' rows are missing still appears, with the NVL defaults above.
            strSQL &= " FROM HACYU A, SYOHN B, TENPO C, SIIRE D, MAKER F, TANTO G "


            '-------------------------------------------------------------------------------
            '◆パラメータ指定  Where句
            '-------------------------------------------------------------------------------
            strSQL &= " WHERE "
            strSQL &= "       A.KAISYA = " & gintIni会社.ToString
            strSQL &= "   and A.KUBN = 1 "
            strSQL &= "   and A.HAHOU = 2 "
            ' Without /DEBUG, only rows with SENDDATE 0 are selected, which is why
            ' UpDate_SendDate's stamp removes a slip from later runs.
            If Command().ToUpper().IndexOf("/DEBUG") = -1 Then  '  デバッグモードチェック
                strSQL &= "   and A.SENDDATE = 0 "
            End If
            strSQL &= "   and A.DELDATE = 0 "

            ' 指定された項目ごとにパラメータに追加
            Dim strFr As String
            Dim strTo As String
            ' With a pair key, store and supplier are inlined from the key as numbers, and the
            ' form's store and supplier ranges are ignored.
            If strTenpoSiire = "" Then
                '単項目
                strFr = mFrmプリント範囲.gudt項目Data(1).mlngInitFrom.ToString
                strTo = mFrmプリント範囲.gudt項目Data(1).mlngInitTo.ToString
                ' Pattern shared by each range field: one equality when only From is visible or
                ' the item's initial From and To are equal. A BETWEEN is added only when both are
                ' visible and a box differs from its initial value, so an untouched range adds
                ' nothing.
                If ((.txt店舗From.Visible = True) And (.txt店舗To.Visible = False)) Or
           ((.txt店舗From.Visible = True) And (.txt店舗To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                    strSQL &= "  and A.TENPO = " & AddParam(.txt店舗From.Text)
                ElseIf ((.txt店舗From.Visible = True) And (.txt店舗To.Visible = True) And _
            ((.txt店舗From.Text <> strFr) Or (.txt店舗To.Text <> strTo))) Then
                    strSQL &= " and A.TENPO BETWEEN " & AddParam(.txt店舗From.Text) & " and " & AddParam(.txt店舗To.Text)
                End If
            Else
                strSQL &= "  and A.TENPO = " & CInt(strTenpoSiire.Substring(0, 5)).ToString
            End If

            ' 指定された項目ごとにパラメータに追加
            strFr = mFrmプリント範囲.gudt項目Data(3).mlngInitFrom.ToString
            strTo = mFrmプリント範囲.gudt項目Data(3).mlngInitTo.ToString
            ' Date fields test against the fixed texts "0" and "9999/99/99" rather than the item's
            ' initial values. Slashes are removed, so 1234/56/78 binds as 12345678.
            If ((.txt日付From.Visible = True) And (.txt日付To.Visible = False)) Or
           ((.txt日付From.Visible = True) And (.txt日付To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                strSQL &= "  and A.S_DATE = " & AddParam(Replace(.txt日付From.Text, "/", ""))
            ElseIf ((.txt日付From.Visible = True) And (.txt日付To.Visible = True) And _
            ((.txt日付From.Text <> "0") Or (.txt日付To.Text <> "9999/99/99"))) Then
                strSQL &= " and A.S_DATE BETWEEN " & AddParam(Replace(.txt日付From.Text, "/", "")) & " and " & AddParam(Replace(.txt日付To.Text, "/", ""))
            End If

            ' 指定された項目ごとにパラメータに追加
            If strTenpoSiire = "" Then
                '単項目
                strFr = mFrmプリント範囲.gudt項目Data(7).mlngInitFrom.ToString
                strTo = mFrmプリント範囲.gudt項目Data(7).mlngInitTo.ToString
                If ((.txt仕入先From.Visible = True) And (.txt仕入先To.Visible = False)) Or
           ((.txt仕入先From.Visible = True) And (.txt仕入先To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                    strSQL &= "  and A.SIIRE = " & AddParam(.txt仕入先From.Text)
                ElseIf ((.txt仕入先From.Visible = True) And (.txt仕入先To.Visible = True) And _
            ((.txt仕入先From.Text <> strFr) Or (.txt仕入先To.Text <> strTo))) Then
                    strSQL &= " and A.SIIRE BETWEEN " & AddParam(.txt仕入先From.Text) & " and " & AddParam(.txt仕入先To.Text)
                End If
            Else
                strSQL &= "  and A.SIIRE = " & CInt(strTenpoSiire.Substring(5, 6)).ToString
            End If

            ' 指定された項目ごとにパラメータに追加
            strFr = mFrmプリント範囲.gudt項目Data(13).mlngInitFrom.ToString
            strTo = mFrmプリント範囲.gudt項目Data(13).mlngInitTo.ToString
            If ((.txt委託From.Visible = True) And (.txt委託To.Visible = False)) Or
           ((.txt委託From.Visible = True) And (.txt委託To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                ' The 委託 range filters TOKUBAI.
                strSQL &= "  and A.TOKUBAI = " & AddParam(.txt委託From.Text)
            ElseIf ((.txt委託From.Visible = True) And (.txt委託To.Visible = True) And _
            ((.txt委託From.Text <> strFr) Or (.txt委託To.Text <> strTo))) Then
                strSQL &= " and A.TOKUBAI BETWEEN " & AddParam(.txt委託From.Text) & " and " & AddParam(.txt委託To.Text)
            End If

            ' 指定された項目ごとにパラメータに追加
            strFr = mFrmプリント範囲.gudt項目Data(11).mlngInitFrom.ToString
            strTo = mFrmプリント範囲.gudt項目Data(11).mlngInitTo.ToString
            If ((.txt担当者From.Visible = True) And (.txt担当者To.Visible = False)) Or
           ((.txt担当者From.Visible = True) And (.txt担当者To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                strSQL &= "  and A.TANTO = " & AddParam(.txt担当者From.Text)
            ElseIf ((.txt担当者From.Visible = True) And (.txt担当者To.Visible = True) And _
            ((.txt担当者From.Text <> strFr) Or (.txt担当者To.Text <> strTo))) Then
                strSQL &= " and A.TANTO BETWEEN " & AddParam(.txt担当者From.Text) & " and " & AddParam(.txt担当者To.Text)
            End If

            ' 指定された項目ごとにパラメータに追加
            strFr = mFrmプリント範囲.gudt項目Data(14).mlngInitFrom.ToString
            strTo = mFrmプリント範囲.gudt項目Data(14).mlngInitTo.ToString
            If ((.txtレポートFrom.Visible = True) And (.txtレポートTo.Visible = False)) Or
           ((.txtレポートFrom.Visible = True) And (.txtレポートTo.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                ' The レポート range filters the slip number DENP.
                strSQL &= "  and A.DENP = " & AddParam(.txtレポートFrom.Text)
            ElseIf ((.txtレポートFrom.Visible = True) And (.txtレポートTo.Visible = True) And _
            ((.txtレポートFrom.Text <> strFr) Or (.txtレポートTo.Text <> strTo))) Then
                strSQL &= " and A.DENP BETWEEN " & AddParam(.txtレポートFrom.Text) & " and " & AddParam(.txtレポートTo.Text)
            End If

            ' 指定された項目ごとにパラメータに追加
            strFr = mFrmプリント範囲.gudt項目Data(20).mlngInitFrom.ToString
            strTo = mFrmプリント範囲.gudt項目Data(20).mlngInitTo.ToString
            If ((.txt年月日From.Visible = True) And (.txt年月日To.Visible = False)) Or
           ((.txt年月日From.Visible = True) And (.txt年月日To.Visible = True) And _
            (strFr = strTo)) Then   ' 単項目条件付加
                ' The 年月日 range filters NDATE, with the same slash removal as S_DATE.
                strSQL &= "  and A.NDATE = " & AddParam(Replace(.txt年月日From.Text, "/", ""))
            ElseIf ((.txt年月日From.Visible = True) And (.txt年月日To.Visible = True) And _
            ((.txt年月日From.Text <> "0") Or (.txt年月日To.Text <> "9999/99/99"))) Then
                strSQL &= " and A.NDATE BETWEEN " & AddParam(Replace(.txt年月日From.Text, "/", "")) & " and " & AddParam(Replace(.txt年月日To.Text, "/", ""))
            End If
            strSQL &= "  and A.KAISYA = B.KAISYA(+)"
            ' With gintSyohnTenpoLock 1, products are joined on TENPO 0 for every store; otherwise
            ' on the order's own store.
            If mFrmプリント範囲.gintSyohnTenpoLock = 1 Then
                strSQL &= "  and 0 = B.TENPO(+)"
            Else
                strSQL &= "  and A.TENPO  = B.TENPO(+)"
            End If
            strSQL &= "  and A.JAN    = B.CD(+)"
            strSQL &= "  and A.KAISYA = C.KAISYA(+)"
            strSQL &= "  and A.TENPO = C.CD(+)"
            strSQL &= "  and A.KAISYA = D.KAISYA(+)"
            strSQL &= "  and A.SIIRE = D.CD(+)"
            strSQL &= "  and A.KAISYA = F.KAISYA(+)"
            strSQL &= "  and A.MAKER  = F.CD(+)"
            strSQL &= "  and A.KAISYA = G.KAISYA(+)"
            strSQL &= "  and A.TANTO  = G.CD(+)"
        End With
        'ソート順

        strSQL &= " ORDER BY TENPO, SIIRE, S_DATE, DENP, GYO "

        Return strSQL
    End Function
#End Region

#Region " デリゲートによるフォーム制御（イベントプロシージャ） "
    ''' <summary>
    ''' Runs on the UI thread through Invoke from Proc_Exit, and re-enables and activates the
    ''' template disabled on F6.
    ''' </summary>
    Private Sub DispResult()
        mFrmプリント範囲.Enabled = True
        mFrmプリント範囲.Activate()
    End Sub

    ''' <summary>
    ''' Process.Exited is raised on a thread-pool thread. Invoke moves the call to this form's
    ''' thread and waits until it finishes.
    ''' </summary>
    Private Sub Proc_Exit(ByVal sender As Object, ByVal e As EventArgs)
        Me.Invoke(mdgtDispResult)
    End Sub
#End Region

#Region " 発注日付　更新 "

    ''' <summary>
    ''' Stamps SENDDATE and the change fields on the HACYU rows of each slip in strSdateDenp for the
    ''' pair's store and supplier. Returns 0 when every UPDATE affected rows and -2 when any did
    ''' not; the remaining slips are still processed.
    ''' </summary>
    Private Function UpDate_SendDate(udtMailInfo As MailInfo) As Integer
        Dim strSQL As String = ""
        Dim strSdateDenp() As String = udtMailInfo.strSdateDenp.Split("/"c)
        ' Fixed at 2, so the HAHOU filter applies whenever gblnDebug is False.
        Dim intHacyu As Integer = 2
        Dim intRet As Integer = 0
        Dim strDenp As String = ""
        Dim strSdate As String = ""

        For intCol As Integer = 0 To strSdateDenp.Length - 2
            ' CInt strips the padding, so "00000123" becomes 123 and can be inlined as a number.
            strSdate = CInt(strSdateDenp(intCol).Substring(0, 8)).ToString
            strDenp = CInt(strSdateDenp(intCol).Substring(8, 8)).ToString

            strSQL = " update HACYU set "
            strSQL &= "  HENDATE = " & Now.ToString("yyyyMMdd")
            strSQL &= " ,KOSDATE = " & Now.ToString("yyyyMMdd")
            strSQL &= " ,KOSTIME = " & Now.ToString("HHmmss")
            strSQL &= " ,PGMID   = '" & gstrPGMID & "'"
            strSQL &= " ,SENDDATE= " & Now.ToString("yyyyMMdd")

            strSQL &= " where "
            strSQL &= "       KAISYA = " & gintIni会社
            strSQL &= "   and S_DATE = " & strSdate
            strSQL &= "   and TENPO  = " & udtMailInfo.intTenpo.ToString
            strSQL &= "   and SIIRE  = " & udtMailInfo.intSiire.ToString
            strSQL &= "   and DENP   = " & strDenp
            ' The HAHOU condition is left out while gblnDebug is True; F12 clears that flag before
            ' Execute runs.
            If intHacyu > 0 And gblnDebug = False Then
                strSQL &= "   and HAHOU    = " & intHacyu.ToString
            End If
            strSQL &= "   and DELDATE  = 0 "

            ' Zero affected rows counts as failure and is logged, but the loop continues with the
            ' next slip.
            If mFrmプリント範囲.ExecuteNonQuery(strSQL) > 0 Then
                gobjCommDB.psbログ出力("伝票番号:" & strDenp & " のSENDDATEを更新しました")
            Else
                gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "伝票番号:" & strDenp & "  のSENDDATEの更新に失敗しました", Nothing)
                intRet = -2
            End If

        Next
        Return intRet
    End Function
#End Region

End Class
