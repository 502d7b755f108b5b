' Stand-in for the Excel host's interop (Microsoft.Office.Interop.Excel): the application with its open
' workbooks, as far as the add-in and a host harness use it. Workbooks are .xlsx files read and written with
' DocumentFormat.OpenXml; the PDF export writes the sheets' cell values with PDFsharp.
Public Class Application
    Private ReadOnly _workbooks As New Workbooks()

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return _workbooks
        End Get
    End Property

    ''' <summary>The workbook opened last that is still open.</summary>
    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            If _workbooks.Items.Count = 0 Then Throw New InvalidOperationException("No workbook is open.")
            Return _workbooks.Items(_workbooks.Items.Count - 1)
        End Get
    End Property
End Class

Public Class Workbooks
    Friend ReadOnly Items As New List(Of Workbook)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    ''' <summary>Opens an .xlsx file (it must be a spreadsheet package) and makes it the active workbook.</summary>
    Public Function Open(Filename As String) As Workbook
        Dim wb As New Workbook(Me, Filename, File.ReadAllBytes(Filename))
        Items.Add(wb)
        Return wb
    End Function
End Class

' The workbook's members the add-in calls through the interface.
Public Interface _Workbook
    ReadOnly Property Name As String
    ReadOnly Property FullName As String
    Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
    Sub Close()
    Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing)
End Interface

Public Enum XlFixedFormatType
    xlTypePDF = 0
    xlTypeXPS = 1
End Enum

Public Enum XlFileFormat
    xlOpenXMLWorkbook = 51
End Enum
