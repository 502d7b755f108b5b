' Stand-in for the PowerPoint host's interop (Microsoft.Office.Interop.PowerPoint): the application with its
' open presentations, as far as the add-in and a host harness use it. Presentations are .pptx files read and
' written with DocumentFormat.OpenXml; the PDF export writes the slides' text with PDFsharp.
Public Class Application
    Private ReadOnly _presentations As New Presentations(Me)

    Public ReadOnly Property Presentations As Presentations
        Get
            Return _presentations
        End Get
    End Property

    ''' <summary>The presentation opened last that is still open.</summary>
    Public ReadOnly Property ActivePresentation As Presentation
        Get
            If _presentations.Items.Count = 0 Then Throw New InvalidOperationException("No presentation is open.")
            Return _presentations.Items(_presentations.Items.Count - 1)
        End Get
    End Property
End Class

Public Class Presentations
    Private ReadOnly _app As Application
    Friend ReadOnly Items As New List(Of Presentation)

    Friend Sub New(app As Application)
        _app = app
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    ''' <summary>Opens a .pptx file (it must be a presentation package) and makes it the active presentation.</summary>
    Public Function Open(FileName As String) As Presentation
        Dim p As New Presentation(Me, FileName, File.ReadAllBytes(FileName))
        Items.Add(p)
        Return p
    End Function
End Class

' The presentation's members the add-in calls through the interface.
Public Interface _Presentation
    ReadOnly Property Name As String
    ReadOnly Property FullName As String
    Sub SaveAs(FileName As String)
    Sub Close()
End Interface

Public Enum PpFixedFormatType
    ppFixedFormatTypeXPS = 1
    ppFixedFormatTypePDF = 2
End Enum

Public Enum PpFixedFormatIntent
    ppFixedFormatIntentScreen = 1
    ppFixedFormatIntentPrint = 2
End Enum

Public Enum PpPrintHandoutOrder
    ppPrintHandoutVerticalFirst = 1
    ppPrintHandoutHorizontalFirst = 2
End Enum

Public Enum PpPrintOutputType
    ppPrintOutputSlides = 1
End Enum
