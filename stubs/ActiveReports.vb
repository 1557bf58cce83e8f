' Stand-in for the report engine (GrapeCity.ActiveReports): a renderer, not rebuilt. A SectionReport
' draws its page header and one detail band a row of its DataSource (fields with a fixed text or a
' DataField) onto page bitmaps; TiffExport writes the pages one under the other into one TIFF
' (libgdiplus cannot save a multi-page TIFF); the Viewer paints the pages.
Namespace GrapeCity.ActiveReports

    Public Class Field
        Public Property Text As String = ""
        Public Property DataField As String = ""
        Public Property OutputFormat As String = ""
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Font As New Font(FontFamily.GenericSansSerif, 10)
    End Class

    Public Class Section
        Public Property Height As Single
        Public ReadOnly Property Controls As New List(Of Field)

        Friend Sub Draw(g As Graphics, dtrRow As DataRow, sngTop As Single)
            For Each fld As Field In Controls
                Dim strText As String = fld.Text
                If fld.DataField <> "" Then strText = Format(dtrRow(fld.DataField), fld.OutputFormat)
                g.DrawString(strText, fld.Font, Brushes.Black, New RectangleF(fld.Left, sngTop + fld.Top, fld.Width, Height - fld.Top))
            Next
        End Sub
    End Class

    Public Class SectionReport
        Inherits ComponentModel.Component

        Public Property DataSource As DataTable
        Public ReadOnly Property Document As New Document.SectionDocument
        Public ReadOnly Property PageHeader As New Section
        Public ReadOnly Property Detail As New Section
        ' A4 at 100 dpi
        Public Property PageSize As New Size(827, 1169)

        Public Sub Run()
            Dim objPage As Document.Section.Page = Nothing
            Dim sngY As Single = 0
            Document.Pages.Clear()
            For Each dtrRow As DataRow In DataSource.Rows
                If objPage Is Nothing OrElse sngY + Detail.Height > PageSize.Height Then
                    objPage = New Document.Section.Page(PageSize)
                    Document.Pages.Add(objPage)
                    sngY = PageHeader.Height
                    Using g As Graphics = Graphics.FromImage(objPage.Image)
                        PageHeader.Draw(g, dtrRow, 0)
                    End Using
                End If
                Using g As Graphics = Graphics.FromImage(objPage.Image)
                    Detail.Draw(g, dtrRow, sngY)
                End Using
                sngY += Detail.Height
            Next
        End Sub
    End Class

    Public Class Viewer
        Inherits ScrollableControl

        ' Read when painting, so pages made after it is set are shown.
        Public Property Document As Document.SectionDocument

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
            BackColor = Color.Gray
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Document Is Nothing Then Return
            Dim intY As Integer = 0
            For Each objPage As Document.Section.Page In Document.Pages
                e.Graphics.DrawImage(objPage.Image, AutoScrollPosition.X, AutoScrollPosition.Y + intY)
                intY += objPage.Image.Height + 10
            Next
            If Document.Pages.Count > 0 AndAlso AutoScrollMinSize.Height <> intY Then
                AutoScrollMinSize = New Size(Document.Pages(0).Image.Width, intY)
            End If
        End Sub
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document

    Public Class SectionDocument
        Public ReadOnly Property Pages As New List(Of Section.Page)
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document.Section

    Public Class Page
        Public ReadOnly Property Image As Bitmap

        Public Sub New(objSize As Size)
            Image = New Bitmap(objSize.Width, objSize.Height)
            Using g As Graphics = Graphics.FromImage(Image)
                g.Clear(Color.White)
            End Using
        End Sub
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Export.Image.Tiff.Section

    Public Class TiffExport
        Inherits ComponentModel.Component

        ''' <summary>
        ''' This stub ignores Dither and always writes 24-bit colour; in ActiveReports the property
        ''' turns on dithering of the TIFF image.
        ''' </summary>
        Public Property Dither As Boolean

        Public Sub Export(objDocument As Global.GrapeCity.ActiveReports.Document.SectionDocument, strFile As String)
            Dim lstPages As List(Of Global.GrapeCity.ActiveReports.Document.Section.Page) = objDocument.Pages
            If lstPages.Count = 0 Then Return
            Using bmpAll As New Bitmap(lstPages(0).Image.Width, lstPages.Count * lstPages(0).Image.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb),
                  g As Graphics = Graphics.FromImage(bmpAll),
                  stmFile As New FileStream(strFile, FileMode.Create)
                For intPage As Integer = 0 To lstPages.Count - 1
                    g.DrawImage(lstPages(intPage).Image, 0, intPage * lstPages(0).Image.Height)
                Next
                bmpAll.Save(stmFile, System.Drawing.Imaging.ImageFormat.Tiff)
            End Using
        End Sub
    End Class

End Namespace
