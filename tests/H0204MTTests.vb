Imports Oracle.DataAccess.Client

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'------------------------------------------------------------------------------
'The program runs in the test host as a user starts it from its own folder: mono's argv[0] (and so
'Application.StartupPath and Command()) is set to H0204MT.exe in the tests' output folder, which
'holds INI\ and DB\schema.sql; the shipped Setting.xml points at DB\H0204MT.db there.
'------------------------------------------------------------------------------
Public Class H0204MTTests
    Implements IDisposable

    ''' <summary>
    ''' Mono embedding entry point that replaces the runtime's recorded main arguments; Run calls it
    ''' so Application.StartupPath and Command() see the program's own exe in the output folder
    ''' together with the test's switches. It resolves only when running under mono.
    ''' </summary>
    <Runtime.InteropServices.DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv() As String) As Integer
    End Function

    ''' <summary>
    ''' Output folder of the test assembly; the database, the send folder and every file the tests
    ''' write are placed under it.
    ''' </summary>
    Private ReadOnly mstrDir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly mstrDB As String = Path.Combine(mstrDir, "DB", "H0204MT.db")
    ''' <summary>
    ''' Deleted, recreated and published through SFW_SEND_FOLDER for each test; FaxSendEx appends
    ''' send.log here and the F12 test counts the .SFD files it finds.
    ''' </summary>
    Private ReadOnly mstrSend As String = Path.Combine(mstrDir, "send")
    ''' <summary>
    ''' Idle handler armed by CloseNextDialog, kept in a field so a later call and Run can remove
    ''' one that never found its dialog.
    ''' </summary>
    Private mhdlDialog As EventHandler
    ''' <summary>
    ''' Type name and caption of the last dialog CloseNextDialog closed, reset to "" when armed, so
    ''' "" means no dialog appeared.
    ''' </summary>
    Private mstrDialog As String = ""

    'KAISYA, S_DATE, TENPO, SIIRE, DENP, GYO, JAN, TANTO, KOSU, SENDDATE, HAHOU, DELDATE
    Private Const SAMPLE As String = "
        INSERT INTO SYSTM (KAISYA, NM) VALUES (1, '本部');
        INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1) VALUES (1, 999, 20, 1), (1, 999, 69, 2), (1, 999, 86, 1);
        INSERT INTO TENPO VALUES (1, 1, '本店'), (1, 2, '駅前店');
        INSERT INTO SIIRE VALUES (1, 100, '青果', '', '0311112222');
        INSERT INTO SYOHN VALUES (1, 1, 11, 'りんご', '1玉', '');
        INSERT INTO HACYU (KAISYA, S_DATE, TENPO, SIIRE, DENP, GYO, JAN, TANTO, KOSU, SENDDATE, HAHOU, DELDATE) VALUES
            (1, 20261217, 1, 100, 1001, 1, 11, 7, 10, 0, 2, 0), (1, 20261217, 1, 100, 1001, 2, 11, 7, 4, 0, 2, 0),
            (1, 20261218, 1, 100, 1002, 1, 11, 7, 5, 0, 2, 0), (1, 20261217, 2, 200, 1003, 1, 12, 7, 3, 0, 2, 0),
            (1, 20261217, 1, 100, 1004, 1, 13, 7, 1, 20261201, 2, 0), (1, 20261217, 1, 100, 1005, 1, 11, 7, 1, 0, 1, 0),
            (1, 20261217, 1, 100, 1006, 1, 11, 7, 1, 0, 2, 20261201), (2, 20261217, 1, 100, 1007, 1, 11, 7, 1, 0, 2, 0);"

    ''' <summary>
    ''' xUnit builds a new instance per test, so this runs before each one, with parallelization
    ''' disabled because tests share globals and the environment variable. Order: the database file
    ''' is recreated empty, the send folder is reset, the variable is set, and gobjCommDB is cleared
    ''' so the program opens a fresh connection.
    ''' </summary>
    Public Sub New()
        File.Delete(mstrDB)
        File.Create(mstrDB).Close()
        Dim cnnTest As New OracleConnection("Data Source=" & mstrDB)
        cnnTest.Open()
        ' Schema and SAMPLE go as one multi-statement command; each extra HACYU slip differs in
        ' one way: 1004 is already sent, 1005 has HAHOU 1, 1006 has DELDATE, 1007 is company 2,
        ' and 1003 names supplier 200 and JAN 12, which have no master rows.
        Dim oraCMD As New OracleCommand With {.Connection = cnnTest,
            .CommandText = File.ReadAllText(Path.Combine(mstrDir, "DB", "schema.sql")) & SAMPLE}
        oraCMD.ExecuteNonQuery()
        cnnTest.Close()
        If Directory.Exists(mstrSend) Then Directory.Delete(mstrSend, True)
        Directory.CreateDirectory(mstrSend)
        Environment.SetEnvironmentVariable("SFW_SEND_FOLDER", mstrSend)
        gobjCommDB = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray takes a snapshot first, since closing a form removes it from
        ' Application.OpenForms during the loop; leftover windows such as the fax monitor would
        ' otherwise reach the next test's OpenForms searches.
        For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToArray()
            frmOpen.Close()
        Next
        ' gobjCommDB is Nothing when the program never started; otherwise its connection is closed
        ' before the next constructor deletes the file.
        gobjCommDB?.mcnnMate?.Close()
    End Sub

    ''' <summary>
    ''' Opens its own connection per call; each row is joined with ":", so DENP 1001 with SENDDATE
    ''' 20261217 reads "1001:20261217". Tests also use it for INSERT and CREATE TRIGGER.
    ''' </summary>
    Private Function Query(ByVal strSQL As String) As String()
        Dim cnnTest As New OracleConnection("Data Source=" & mstrDB)
        Dim dtbRows As New DataTable
        cnnTest.Open()
        dtbRows.Load(New OracleCommand With {.CommandText = strSQL, .Connection = cnnTest}.ExecuteReader())
        cnnTest.Close()
        Return dtbRows.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray)).ToArray()
    End Function

    'Starts the program through My.Application (frmH0204MT, which shows the template as a dialog) and
    'runs act while the template is up; the template is closed afterwards unless act closed it.
    Private Sub Run(ByVal strArgs() As String, ByVal act As Action(Of frmTemplate))
        Dim exAct As Exception = Nothing
        Dim hdlStart As EventHandler = Nothing
        ' argc counts the exe path plus the switches; argv[0] is H0204MT.exe in the output folder.
        mono_runtime_set_main_args(strArgs.Length + 1, {Path.Combine(mstrDir, "H0204MT.exe")}.Concat(strArgs).ToArray())
        ' Runs on each idle tick until the template is visible, then unhooks itself before act so
        ' act runs once even though act pumps messages and opens dialogs that raise Idle again.
        hdlStart = Sub(sender As Object, e As EventArgs)
                       If gFrmプリント範囲 Is Nothing OrElse Not gFrmプリント範囲.Visible Then Return
                       RemoveHandler Application.Idle, hdlStart
                       Try
                           act(gFrmプリント範囲)
                       Catch ex As Exception
                           ' A failed Assert inside the message loop is kept and rethrown after
                           ' Application.Run returns, so the test fails with it.
                           exAct = ex
                       End Try
                       ' Closing the template ends its dialog and lets the program finish; skipped
                       ' when act already hid or closed it, as F1 does.
                       If gFrmプリント範囲.Visible Then gFrmプリント範囲.Close()
                   End Sub
        AddHandler Application.Idle, hdlStart
        Global.H0204MT.My.MyProject.Application.Run(strArgs)
        ' Drops a CloseNextDialog handler that never matched, so it cannot close a dialog during a
        ' later test.
        RemoveHandler Application.Idle, mhdlDialog
        If exAct IsNot Nothing Then Throw exAct
    End Sub

    'Closes the next dialog that the program shows, once it is up, noting its type and caption.
    Private Sub CloseNextDialog()
        RemoveHandler Application.Idle, mhdlDialog
        mstrDialog = ""
        mhdlDialog = Sub(sender As Object, e As EventArgs)
                         ' Picks the most recently opened visible modal form; the template is
                         ' excluded because it is itself shown as a dialog.
                         Dim frmDialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(
                             Function(f) f.Modal AndAlso f.Visible AndAlso f IsNot gFrmプリント範囲)
                         If frmDialog Is Nothing Then Return
                         RemoveHandler Application.Idle, mhdlDialog
                         mstrDialog = frmDialog.GetType().Name & ":" & frmDialog.Text
                         frmDialog.Close()
                     End Sub
        AddHandler Application.Idle, mhdlDialog
    End Sub

    'A function key pressed on the template's panel
    Private Sub Press(ByVal frm As frmTemplate, ByVal intKey As Integer)
        ' PerformClick runs the button's Click handler as a user's click would.
        frm.CntFP.btnFunc(intKey).PerformClick()
    End Sub

    ''' <summary>
    ''' Reads gdtbTable, the program's last result; columns are comma-separated without spaces, so
    ''' "DENP,KOSU" yields entries like "1001:14".
    ''' </summary>
    Private Function Rows(ByVal strColumns As String) As String()
        Return gdtbTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", strColumns.Split(","c).Select(Function(c) r(c)))).ToArray()
    End Function

    <Fact>
    Public Sub Start_ReadsTheSettingsAndShowsTheTemplate()
        ' A leftover TIFF in FAX\ lets the test check that start-up empties that folder.
        Directory.CreateDirectory(Path.Combine(mstrDir, "FAX"))
        File.WriteAllText(Path.Combine(mstrDir, "FAX", "old.Tiff"), "")
        Run({}, Sub(frm)
                    Assert.Equal(1, gintIni会社)
                    Assert.Equal("DB/H0204MT.db", gstrIniオラクル)
                    Assert.Equal("本部", frm.gudtSystmInfo.mstrNM)
                    Assert.Equal({1, 2, 1}, {gintNotUse, gintAddrType, gintAddrSiire})
                    'F5・F8 は /DEBUG の時だけ
                    Assert.Equal({True, True, False, True, False, True, True}, {1, 3, 5, 6, 8, 12, 13}.Select(Function(n) frm.CntFP.btnFunc(n).Visible))
                    Assert.Equal({"0", "9999/99/99"}, {frm.txt日付From.Text, frm.txt日付To.Text})
                    Assert.Empty(Directory.GetFiles(Path.Combine(mstrDir, "FAX")))
                End Sub)
    End Sub

    <Fact>
    Public Sub Start_FailsWithoutTheDatabase()
        ' Without the database file pfc共通開始 returns False; it is called directly rather than
        ' through Run.
        File.Delete(mstrDB)
        Dim objCommDB As New clsCommDB.mclsCommDB With {.mstrPATH = mstrDir, .mstrPGMID = gstrPGMID}
        Assert.False(objCommDB.pfc共通開始(Nothing))
    End Sub

    <Fact>
    Public Sub F12_FaxesEachStoreAndSupplierAndStampsTheirOrders()
        ' Today in the yyyyMMdd form the program writes into SENDDATE.
        Dim strToday As String = Now.ToString("yyyyMMdd")
        Run({}, Sub(frm)
                    ' One fax per store and supplier pair: store 1 with supplier 100 (slips 1001,
                    ' 1002) and store 2 with supplier 200 (1003); 1004 to 1007 drop out through
                    ' SENDDATE, HAHOU, DELDATE and company.
                    Press(frm, 12)
                    Assert.Equal({"青果|本店|2026/12/17, 2026/12/18|1001, 1002|7|  ○ 成功|  ○ 成功", " |駅前店|2026/12/17|1003|7|  ○ 成功|  ○ 成功"},
                                 frm.ListView1.Items.Cast(Of ListViewItem).Select(
                                     Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
                    ' One .SFD per supplier, named with the supplier code.
                    Assert.Equal(2, Directory.GetFiles(mstrSend, "*_100.SFD").Length + Directory.GetFiles(mstrSend, "*_200.SFD").Length)
                    Assert.Equal(2, File.ReadAllLines(Path.Combine(mstrSend, "send.log")).Length)
                    '送信済は次の発注の対象外（メッセージ 15）
                    Press(frm, 12)
                    Assert.Equal("指定された範囲にデータがありません。", frm.CntFP.mcntFPstrMsg)
                    'SENDDATE を更新できない伝票（他で変更中）：更新は × 失敗、メッセージを出す
                    Query("INSERT INTO HACYU (KAISYA, S_DATE, TENPO, SIIRE, DENP, GYO, JAN, TANTO, KOSU) VALUES (1, 20261219, 2, 200, 1008, 1, 12, 7, 1)")
                    Query("CREATE TRIGGER HOLD1008 BEFORE UPDATE ON HACYU WHEN OLD.DENP = 1008 BEGIN SELECT RAISE(IGNORE); END")
                    CloseNextDialog()
                    Press(frm, 12)
                    Assert.EndsWith(":確認", mstrDialog)
                    Assert.Equal("  × 失敗", frm.ListView1.Items(0).SubItems(6).Text)
                End Sub)
        ' After the program ends: 1001 to 1003 carry today, the preset rows keep their values, and
        ' 1008 stays 0 because of the trigger.
        Assert.Equal({"1001:" & strToday, "1001:" & strToday, "1002:" & strToday, "1003:" & strToday, "1004:20261201", "1005:0", "1006:0", "1007:0", "1008:0"},
                     Query("SELECT DENP, SENDDATE FROM HACYU ORDER BY DENP, GYO"))
        Assert.Equal({"H0204MT:" & strToday}, Query("SELECT DISTINCT PGMID, HENDATE FROM HACYU WHERE SENDDATE = " & strToday))
    End Sub

    <Fact>
    Public Sub F12_WithoutTheSendFolder_StopsWithTheMessage()
        Environment.SetEnvironmentVariable("SFW_SEND_FOLDER", Nothing)
        Run({}, Sub(frm)
                    CloseNextDialog()
                    Press(frm, 12)
                    Assert.EndsWith(":確認", mstrDialog)
                    Assert.Empty(frm.ListView1.Items)
                End Sub)
        Assert.Empty(Query("SELECT DENP FROM HACYU WHERE SENDDATE > 20261201"))
    End Sub

    <Fact>
    Public Sub F8_ShowsTheOrdersInRange_NarrowedByTheRangePairs()
        ' /DEBUG makes F5 and F8 visible, and F8 then includes sent slips.
        Run({"/DEBUG"}, Sub(frm)
                            ' F8 shows its rows in frmDebug as a dialog, so when no dialog appears
                            ' the helper returns an empty array.
                            Dim F8 = Function() As String()
                                         CloseNextDialog()
                                         Press(frm, 8)
                                         Return If(mstrDialog = "", {}, Rows("DENP"))
                                     End Function
                            '範囲未指定：すべて（/DEBUG では送信済も）、無いマスタは NVL の値
                            Assert.Equal({"1001", "1001", "1004", "1002", "1003"}, F8())
                            Assert.Same(gdtbTable, Global.H0204MT.My.MyProject.Forms.frmDebug.DataGridView1.DataSource)
                            Assert.Equal({"りんご:青果:0311112222", "りんご:青果:0311112222", " :青果:0311112222", "りんご:青果:0311112222", " : :0"},
                                         Rows("JAN_NM,SIIRE_NM,FAX"))
                            '変更あり：BETWEEN
                            frm.txt店舗From.Text = "2"
                            Assert.Equal({"1003"}, F8())
                            frm.txt店舗From.Text = "0"
                            frm.txt日付From.Text = "2026/12/18"
                            Assert.Equal({"1002"}, F8())
                            frm.txt日付From.Text = "0"
                            '初期値の From と To が同じ：From と一致
                            frm.gudt項目Data(14).mlngInitTo = 0
                            frm.txtレポートFrom.Text = "1001"
                            Assert.Equal({"1001", "1001"}, F8())
                            frm.txtレポートFrom.Text = "0"
                            Assert.Empty(F8())
                        End Sub)
    End Sub

    <Fact>
    Public Sub F5_PreviewsTheSheet_ReportType5SumsEachProductOfADeliveryDate()
        Run({"/DEBUG"}, Sub(frm)
                            ' Keeps the range result before F5 replaces gdtbTable with the
                            ' report's sums.
                            Dim dtbRead As DataTable = gdtbTable
                            frm.gudt項目Data(0).mintNoteFlag = 5
                            CloseNextDialog()
                            Press(frm, 5)
                            Assert.StartsWith("frmView:", mstrDialog)
                            Assert.Single(Global.H0204MT.My.MyProject.Forms.frmView.Viewer1.Document.Pages)
                            Assert.Equal({"1001:14", "1004:1", "1002:5", "1003:3"}, Rows("DENP,KOSU"))
                            Assert.Equal(5, dtbRead.Rows.Count)
                        End Sub)
    End Sub

    <Fact>
    Public Sub F6_DisablesTheTemplateUntilTheProgramExits()
        ' Shell script that exits after one second; chmod makes it executable so F6 can start it.
        Dim strProgram As String = Path.Combine(mstrDir, "send", "status.sh")
        File.WriteAllText(strProgram, "#!/bin/sh" & vbLf & "sleep 1" & vbLf)
        Process.Start("chmod", "+x " & strProgram).WaitForExit()
        Run({}, Sub(frm)
                    ' A path that does not exist leaves the template enabled.
                    frm.gudt項目Data(0).mstrMemo2 = strProgram & ".none"
                    Press(frm, 6)
                    Assert.True(frm.Enabled)
                    frm.gudt項目Data(0).mstrMemo2 = strProgram
                    Press(frm, 6)
                    Assert.False(frm.Enabled)
                    ' Pumps messages for up to ten seconds so the program can re-enable the
                    ' template when the script exits.
                    Dim dtmLimit As Date = Now.AddSeconds(10)
                    Do Until frm.Enabled OrElse Now > dtmLimit
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                    Loop
                    Assert.True(frm.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub F1_IsRefusedWhileTheFaxMonitorRuns()
        Run({}, Sub(frm)
                    frm.txt店舗From.Text = "2"
                    ' The F12 send starts the fax monitor; its window stays open, so MonStatus is
                    ' 1 and F1 is refused with a dialog.
                    Press(frm, 12)
                    CloseNextDialog()
                    Press(frm, 1)
                    Assert.EndsWith(":確認", mstrDialog)
                    Assert.True(frm.Visible)
                    ' Closing the monitor window disposes it, MonStatus becomes 0 and F1 then
                    ' hides the template.
                    Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "FAX monitor (stand-in)").Close()
                    Press(frm, 1)
                    Assert.False(frm.Visible)
                End Sub)
    End Sub

End Class
