' Stand-in for the Excel host's workbook (Microsoft.Office.Interop.Excel.Workbook): an open .xlsx package held
' in memory. SaveAs writes it to the file asked for, ExportAsFixedFormat writes a PDF with the used cells of
' each sheet, a row a line.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Public Class Workbook
    Implements _Workbook

    Private ReadOnly _owner As Workbooks
    Private _path As String
    Private _data As Byte()

    Friend Sub New(owner As Workbooks, path As String, data As Byte())
        Using doc = SpreadsheetDocument.Open(New MemoryStream(data, False), False)
            If doc.WorkbookPart Is Nothing Then Throw New IOException(path & " is not a workbook.")
        End Using
        _owner = owner
        _path = System.IO.Path.GetFullPath(path)
        _data = data
    End Sub

    Public ReadOnly Property Name As String Implements _Workbook.Name
        Get
            Return System.IO.Path.GetFileName(_path)
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements _Workbook.FullName
        Get
            Return _path
        End Get
    End Property

    ''' <summary>Writes the workbook to Filename as .xlsx (the one format written); from then on the workbook stands under that name.</summary>
    Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing) Implements _Workbook.SaveAs
        If _data Is Nothing Then Throw New InvalidOperationException("The workbook is closed.")
        If FileFormat IsNot Nothing AndAlso CInt(FileFormat) <> XlFileFormat.xlOpenXMLWorkbook Then Throw New NotSupportedException("Only .xlsx is written.")
        File.WriteAllBytes(CStr(Filename), _data)
        _path = System.IO.Path.GetFullPath(CStr(Filename))
    End Sub

    Public Sub Close() Implements _Workbook.Close
        _data = Nothing
        _owner.Items.Remove(Me)
    End Sub

    ''' <summary>Writes a PDF to Filename: the sheets in order, each from a new page, a row a line with the cells' shown
    ''' values (shared strings resolved) in columns.</summary>
    Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing) Implements _Workbook.ExportAsFixedFormat
        If _data Is Nothing Then Throw New InvalidOperationException("The workbook is closed.")
        If Type <> XlFixedFormatType.xlTypePDF Then Throw New NotSupportedException("Only PDF is written.")
        Dim target = If(Filename Is Nothing, System.IO.Path.ChangeExtension(_path, ".pdf"), CStr(Filename))
        PdfFonts.Install()
        Using doc = SpreadsheetDocument.Open(New MemoryStream(_data, False), False), pdf As New PdfDocument
            pdf.Info.Title = Name
            Dim part = doc.WorkbookPart
            Dim strings = If(part.SharedStringTablePart Is Nothing, New List(Of String),
                part.SharedStringTablePart.SharedStringTable.Elements(Of SharedStringItem)().Select(Function(s) s.InnerText).ToList())
            Dim font As New XFont("Arial", 10)
            For Each sheet In part.Workbook.Sheets.Elements(Of Sheet)()
                Dim rows = CType(part.GetPartById(sheet.Id.Value), WorksheetPart).Worksheet.Descendants(Of Row)().ToList()
                Dim page As PdfPage = Nothing, g As XGraphics = Nothing, y = 0.0
                For Each row In rows
                    If page Is Nothing OrElse y > page.Height.Point - 40 Then
                        If g IsNot Nothing Then g.Dispose()
                        page = pdf.AddPage() : g = XGraphics.FromPdfPage(page) : y = 40
                        g.DrawString(sheet.Name.Value, font, XBrushes.Black, 40, y, XStringFormats.BaseLineLeft) : y += 20
                    End If
                    Dim x = 40.0
                    ' Cells are placed 90 points apart in stored order, ignoring their column
                    ' reference, so a row missing a cell shifts later ones left, unlike Excel's
                    ' export.
                    For Each cell In row.Elements(Of Cell)()
                        g.DrawString(CellText(cell, strings), font, XBrushes.Black, x, y, XStringFormats.BaseLineLeft)
                        x += 90
                    Next
                    y += 14
                Next
                If g IsNot Nothing Then g.Dispose()
            Next
            If pdf.PageCount = 0 Then pdf.AddPage()
            pdf.Save(target)
        End Using
    End Sub

    Private Shared Function CellText(cell As Cell, strings As List(Of String)) As String
        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString AndAlso cell.CellValue IsNot Nothing Then Return strings(CInt(cell.CellValue.Text))
        If cell.InlineString IsNot Nothing Then Return cell.InlineString.InnerText
        ' Numbers and booleans come out as their stored text, so a date prints its serial number
        ' and a boolean 1 or 0, where Excel's export shows formatted values.
        Return If(cell.CellValue Is Nothing, "", cell.CellValue.Text)
    End Function
End Class
