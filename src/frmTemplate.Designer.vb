<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTemplate
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CntHP = New H0204MT.CntHP()
        Me.CntFP = New H0204MT.CntFP()
        Me.pnl範囲 = New System.Windows.Forms.Panel()
        Me.txt店舗From = New System.Windows.Forms.TextBox()
        Me.txt店舗To = New System.Windows.Forms.TextBox()
        Me.txt日付From = New System.Windows.Forms.TextBox()
        Me.txt日付To = New System.Windows.Forms.TextBox()
        Me.txt仕入先From = New System.Windows.Forms.TextBox()
        Me.txt仕入先To = New System.Windows.Forms.TextBox()
        Me.txt委託From = New System.Windows.Forms.TextBox()
        Me.txt委託To = New System.Windows.Forms.TextBox()
        Me.txt担当者From = New System.Windows.Forms.TextBox()
        Me.txt担当者To = New System.Windows.Forms.TextBox()
        Me.txtレポートFrom = New System.Windows.Forms.TextBox()
        Me.txtレポートTo = New System.Windows.Forms.TextBox()
        Me.txt年月日From = New System.Windows.Forms.TextBox()
        Me.txt年月日To = New System.Windows.Forms.TextBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.AxSfwDoc1 = New AxStarFax.AxSfwDoc()
        Me.AxSTARFAX1 = New AxStarFax.AxSTARFAX()
        Me.pnl範囲.SuspendLayout()
        Me.SuspendLayout()
        '
        'CntHP
        '
        Me.CntHP.Dock = System.Windows.Forms.DockStyle.Top
        Me.CntHP.Name = "CntHP"
        '
        'CntFP
        '
        Me.CntFP.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CntFP.Name = "CntFP"
        '
        'pnl範囲
        '
        Me.pnl範囲.Controls.AddRange(New System.Windows.Forms.Control() {Me.txt店舗From, Me.txt店舗To, Me.txt日付From, Me.txt日付To,
            Me.txt仕入先From, Me.txt仕入先To, Me.txt委託From, Me.txt委託To, Me.txt担当者From, Me.txt担当者To,
            Me.txtレポートFrom, Me.txtレポートTo, Me.txt年月日From, Me.txt年月日To})
        Me.pnl範囲.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnl範囲.Name = "pnl範囲"
        Me.pnl範囲.Size = New System.Drawing.Size(760, 206)
        '
        'ListView1
        '
        Me.ListView1.Columns.Add("仕入先", 180)
        Me.ListView1.Columns.Add("店名", 140)
        Me.ListView1.Columns.Add("納期日", 100)
        Me.ListView1.Columns.Add("発注伝票", 100)
        Me.ListView1.Columns.Add("担当者", 80)
        Me.ListView1.Columns.Add("状態", 80)
        Me.ListView1.Columns.Add("更新", 80)
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Name = "ListView1"
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'AxSfwDoc1, AxSTARFAX1
        '
        Me.AxSfwDoc1.Name = "AxSfwDoc1"
        Me.AxSfwDoc1.Visible = False
        Me.AxSTARFAX1.Name = "AxSTARFAX1"
        Me.AxSTARFAX1.Visible = False
        '
        'frmTemplate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 560)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.pnl範囲)
        Me.Controls.Add(Me.CntHP)
        Me.Controls.Add(Me.CntFP)
        Me.Controls.Add(Me.AxSfwDoc1)
        Me.Controls.Add(Me.AxSTARFAX1)
        Me.KeyPreview = True
        Me.Name = "frmTemplate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnl範囲.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CntHP As H0204MT.CntHP
    Friend WithEvents CntFP As H0204MT.CntFP
    Friend WithEvents pnl範囲 As System.Windows.Forms.Panel
    Friend WithEvents txt店舗From As System.Windows.Forms.TextBox
    Friend WithEvents txt店舗To As System.Windows.Forms.TextBox
    Friend WithEvents txt日付From As System.Windows.Forms.TextBox
    Friend WithEvents txt日付To As System.Windows.Forms.TextBox
    Friend WithEvents txt仕入先From As System.Windows.Forms.TextBox
    Friend WithEvents txt仕入先To As System.Windows.Forms.TextBox
    Friend WithEvents txt委託From As System.Windows.Forms.TextBox
    Friend WithEvents txt委託To As System.Windows.Forms.TextBox
    Friend WithEvents txt担当者From As System.Windows.Forms.TextBox
    Friend WithEvents txt担当者To As System.Windows.Forms.TextBox
    Friend WithEvents txtレポートFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtレポートTo As System.Windows.Forms.TextBox
    Friend WithEvents txt年月日From As System.Windows.Forms.TextBox
    Friend WithEvents txt年月日To As System.Windows.Forms.TextBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents AxSfwDoc1 As AxStarFax.AxSfwDoc
    Friend WithEvents AxSTARFAX1 As AxStarFax.AxSTARFAX

End Class
