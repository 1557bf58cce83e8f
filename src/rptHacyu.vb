Imports GrapeCity.ActiveReports

'------------------------------------------------------------------------------
'発注書（FAX 用）　データは gdtbTable（店舗・仕入先ごと）
'   ヘッダー：仕入先名・FAX、店舗、担当者、発注元（gFrmプリント範囲.gudtSystmInfo）
'   明細：納期日、伝票番号、JAN、商品名、規格、数量
'------------------------------------------------------------------------------
Public Class rptHacyu
    Inherits SectionReport

    Public Sub New()
        Me.New("発　注　書")
    End Sub

    ''' <summary>
    ''' Protected so that each subclass passes its own title; gdtbTable and gFrmプリント範囲 must be set
    ''' before this runs.
    ''' </summary>
    Protected Sub New(ByVal strTitle As String)
        ' Takes the table gdtbTable refers to now; assigning a new table to gdtbTable later does
        ' not change this report.
        DataSource = gdtbTable

        PageHeader.Height = 250
        ' Arguments are text, data field, left, top, width and font size; an empty data field
        ' prints the fixed text, and a named one prints that column of the row.
        subField(PageHeader, strTitle, "", 280, 20, 300, 18)
        subField(PageHeader, "", "SIIRE_NM", 40, 80, 300, 13)
        subField(PageHeader, "御中", "", 340, 82, 60)
        subField(PageHeader, "FAX", "", 40, 110, 40)
        subField(PageHeader, "", "FAX", 80, 110, 200)
        subField(PageHeader, "店舗", "", 40, 140, 40)
        subField(PageHeader, "", "TENPO_NM", 80, 140, 240)
        subField(PageHeader, "担当", "", 40, 165, 40)
        subField(PageHeader, "", "TANTO_NM", 80, 165, 240)
        ' The issuer's name, address and numbers are fixed text, so every page shows the same
        ' issuer block.
        With gFrmプリント範囲.gudtSystmInfo
            subField(PageHeader, .mstrNM, "", 480, 80, 320, 12)
            subField(PageHeader, "〒" & .mstrZIPCD & " " & .mstrADDR1 & .mstrADDR2, "", 480, 105, 320)
            subField(PageHeader, "TEL " & .mstrTEL & "  FAX " & .mstrFAX, "", 480, 125, 320)
        End With
        Dim strHeads() As String = {"納期日", "伝票番号", "JAN", "商品名", "規格", "数量"}
        Dim strFields() As String = {"S_DATE", "DENP", "JAN", "JAN_NM", "KIKAKU", "KOSU"}
        Dim sngLefts() As Single = {40, 140, 230, 360, 600, 720}
        ' Headings at y 220 and detail values at y 2 share each left edge, so every value sits
        ' under its heading; column 3, the product name, is 240 wide, from 360 up to the next
        ' column at 600.
        For intCol As Integer = 0 To strHeads.Length - 1
            subField(PageHeader, strHeads(intCol), "", sngLefts(intCol), 220, 110)
            subField(Detail, "", strFields(intCol), sngLefts(intCol), 2, If(intCol = 3, 240, 110))
        Next
        ' Controls(0) is the first field added to Detail, S_DATE, so only the delivery date gets
        ' this format; reordering the arrays moves it to another column.
        Detail.Controls(0).OutputFormat = "0000/00/00"
        Detail.Height = 24
    End Sub

    Private Sub subField(ByVal sctBand As Section, ByVal strText As String, ByVal strDataField As String,
                         ByVal sngLeft As Single, ByVal sngTop As Single, ByVal sngWidth As Single, Optional ByVal sngSize As Single = 10)
        sctBand.Controls.Add(New Field With {.Text = strText, .DataField = strDataField, .Left = sngLeft, .Top = sngTop,
                                             .Width = sngWidth, .Font = New Font(FontFamily.GenericSansSerif, sngSize)})
    End Sub

End Class
