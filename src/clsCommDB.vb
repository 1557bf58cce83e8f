Imports Oracle.DataAccess.Client
Imports System.IO

Namespace Global.clsCommDB

    '------------------------------------------------------------------------------
    '初期設定ファイル（INI\Setting.xml）の内容　要素名＝メンバー名
    '------------------------------------------------------------------------------
    Public Class clsXml初期設定
        ''' <summary>
        ''' pfc共通開始 fills each public field from the Setting.xml element of the same name; a field
        ''' with no element keeps the default shown here.
        ''' </summary>
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml名称 As String = ""
        Public Xml端末 As Integer
        Public Xml端末名称 As String = ""
        Public Xml担当者 As Long
        Public Xml複数起動 As Integer
        Public Xmlオラクル As String = ""
        Public XmlCSV_READ_PATH As String = ""
        Public XmlCSV_READ_PATHLast As String = ""
        Public XmlCSV_READ_Last As Integer
        Public XmlCSV_WRITE_PATH As String = ""
        Public XmlCSV_WRITE_PATHLast As String = ""
        Public XmlCSV_WRITE_Last As Integer
        Public XmlEXCEL_PATH As String = ""
        Public XmlPDF_PATH As String = ""
        Public XmlLOG_PATH As String = ""
        Public XmlLOG As String = ""
        Public Xml端末Level As Integer
        Public Xml担当Level As Integer
        Public XmlメンテMode As Integer
        Public Xml実行チェック As Boolean
        Public XmlSuperPassWord As Integer
        Public XmlPrintNo As Integer
        Public Xml検索 As Integer
        Public Xml処理店舗 As Integer
        Public Xml週開始曜日 As Integer
        Public Xmlプリンター As String = ""
        Public Xml合計検証 As Integer
        Public Xml複数実行 As Integer
        Public Xml履歴実行 As Integer
        Public XmlMATE As Integer
        Public Xml発仕分配 As Integer
        Public Xml伝票変更Pass As Integer
        Public Xml伝票削除Pass As Integer
        Public Xml下代表示 As Integer
    End Class

    ''' <summary>
    ''' The caller sets mstrPATH and mstrPGMID before pfc共通開始, which reads them for the settings
    ''' path and the log file name; FncGET_MSG then needs the connection that pfc共通開始 opened.
    ''' </summary>
    Public Class mclsCommDB

#Region " 宣言 "
        ''' <summary>
        ''' Base folder for Setting.xml, the database file named by Xmlオラクル, and the log folder;
        ''' Path.Combine ignores it when a setting holds an absolute path.
        ''' </summary>
        Public mstrPATH As String = ""
        Public mstrPGMID As String = ""
        Public mcnnMate As OracleConnection
        Public Xml初期設定 As New clsXml初期設定
        Public mstrMsg_1 As String = ""
#End Region

#Region " 共通開始 "
        '------------------------------------------------------------------------------
        '初期設定ファイルを読込み、オラクル（Xmlオラクル のデータソース）に接続する
        '   どちらかが出来ない時は False
        '------------------------------------------------------------------------------
        Public Function pfc共通開始(ByVal objOwner As Object) As Boolean
            Try
                Dim xmlDoc As New Xml.XmlDocument
                xmlDoc.Load(Path.Combine(mstrPATH, "INI", "Setting.xml"))
                For Each fldItem As Reflection.FieldInfo In GetType(clsXml初期設定).GetFields()
                    ' The XmlNode default property returns the first child element of the root
                    ' with that name, or Nothing, so only direct children of the root are read.
                    Dim xmlNode As Xml.XmlElement = xmlDoc.DocumentElement(fldItem.Name)
                    If xmlNode IsNot Nothing Then
                        ' CTypeDynamic converts the text to the field's type; text that cannot be
                        ' converted, e.g. "abc" for an Integer, throws, so the start fails, and
                        ' the fields set before it keep their new values.
                        fldItem.SetValue(Xml初期設定, CTypeDynamic(xmlNode.InnerText, fldItem.FieldType))
                    End If
                Next

                ' The data source is the Xmlオラクル setting under mstrPATH; with an empty setting it
                ' is mstrPATH itself.
                mcnnMate = New OracleConnection("Data Source=" & Path.Combine(mstrPATH, Xml初期設定.Xmlオラクル))
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                ' When the failure comes before XmlLOG_PATH has been read, that path is still "",
                ' so the log goes to mstrPATH itself.
                psbログ出力ERR_LOG(mstrPGMID, "共通開始に失敗しました", ex)
                Return False
            End Try
        End Function
#End Region

#Region " ログ出力 "
        Public Sub psbログ出力(ByVal strMsg As String)
            Try
                ' An empty XmlLOG_PATH gives mstrPATH itself; CreateDirectory does nothing when
                ' the folder exists.
                Dim strDir As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
                Directory.CreateDirectory(strDir)
                ' One file per program ID, e.g. H0204MT.log; each message is one line, prefixed
                ' with the time.
                File.AppendAllText(Path.Combine(strDir, mstrPGMID & ".log"), Now.ToString("yyyy/MM/dd HH:mm:ss ") & strMsg & vbLf)
            Catch
                'ログが書けなくても処理は続ける
            End Try
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            ' The SQL text goes into the log line, and the exception message is added only when ex
            ' is given.
            psbログ出力("ERR " & strPGMID & " SQL:" & strSQL & If(ex Is Nothing, "", " " & ex.Message))
        End Sub

        Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strMsg As String, ByVal ex As Exception)
            psbログ出力("ERR " & strPGMID & " " & strMsg & If(ex Is Nothing, "", " " & ex.Message))
        End Sub
#End Region

#Region " メッセージ取得 "
        '------------------------------------------------------------------------------
        'メッセージマスタ（MSGMST）から mstrMsg_1 へ　無い時は False
        '------------------------------------------------------------------------------
        Public Function FncGET_MSG(ByVal intNo1 As Integer, ByVal intNo2 As Integer) As Boolean
            ' Returns False both when no row matches and when the query failed, because fncGetRow
            ' logs errors and returns Nothing for both; mstrMsg_1 then keeps its previous text.
            Dim dtrRow As DataRow = fncGetRow(mcnnMate, "SELECT MSG FROM MSGMST WHERE NO1 = :P0 AND NO2 = :P1", intNo1, intNo2)
            If dtrRow Is Nothing Then Return False
            ' A NULL MSG gives "", because DBNull.ToString returns an empty string.
            mstrMsg_1 = dtrRow("MSG").ToString
            Return True
        End Function

        '１行目を返す　無い時・エラーの時は Nothing
        Friend Function fncGetRow(ByVal cnnMate As OracleConnection, ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataRow
            ' The nth extra argument is bound as :Pn, so the SQL must name its placeholders :P0,
            ' :P1, … in argument order.
            Dim oraCMD As New OracleCommand With {.CommandText = strSQL, .Connection = cnnMate, .BindByName = True}
            Dim dtbRow As New DataTable
            For intPrm As Integer = 0 To objValues.Length - 1
                oraCMD.Parameters.Add(New OracleParameter("P" & intPrm, objValues(intPrm)))
            Next
            Try
                ' An error leaves the table empty, so the caller gets Nothing, just as for no
                ' rows.
                dtbRow.Load(oraCMD.ExecuteReader)
            Catch ex As Exception
                psbログ出力ERR(mstrPGMID, strSQL, ex)
            End Try
            ' It is reached even after an error, because the Try above catches every exception.
            oraCMD.Dispose()
            ' Only the first row is returned; any further rows are dropped.
            Return If(dtbRow.Rows.Count = 0, Nothing, dtbRow.Rows(0))
        End Function
#End Region

    End Class

End Namespace
