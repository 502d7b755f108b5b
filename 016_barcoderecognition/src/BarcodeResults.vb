''' <summary>
''' A results window that shows decoded barcodes as controls, sorted into six lists: 1D, 2D, QR,
''' PDF417, MicroQR and patch code. The constructor keeps the caller's lists and calls ShowResults.
''' ShowResults labels and enables a button for each non-empty list, totals the counts and puts the
''' first non-empty list into ResultsPanel. Each Show button then swaps the panel to its own list
''' through UpdateResults. On closing, ClearResults empties those same list objects.
''' </summary>
Public Class BarcodeResults
    Private m_Barcode1DResults As List(Of SingleBarcodeInfo)
    Private m_Barcode2DResults As List(Of SingleBarcodeInfo)
    Private m_BarcodeQRResults As List(Of SingleBarcodeInfo)
    Private m_BarcodePDF417Results As List(Of SingleBarcodeInfo)
    Private m_BarcodeMicroQRResults As List(Of SingleBarcodeInfo)
    Private m_PatchCodeResults As List(Of SingleBarcodeInfo)
    ''' <summary>
    ''' Sum of the sizes of the non-empty lists, built once in ShowResults for the count label.
    ''' </summary>
    Private m_totalBarcodeCount As Integer = 0

    Public Sub New(ByVal barcode1DResults As List(Of SingleBarcodeInfo), ByVal barcode2DResults As List(Of SingleBarcodeInfo), ByVal barcodeQRResults As List(Of SingleBarcodeInfo), ByVal barcodePDF417Results As List(Of SingleBarcodeInfo), ByVal barcodeMicroQRResults As List(Of SingleBarcodeInfo), ByVal PatchCodeResults As List(Of SingleBarcodeInfo))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_Barcode1DResults = barcode1DResults
        m_Barcode2DResults = barcode2DResults
        m_BarcodeQRResults = barcodeQRResults
        m_BarcodePDF417Results = barcodePDF417Results
        m_BarcodeMicroQRResults = barcodeMicroQRResults
        m_PatchCodeResults = PatchCodeResults

        ' Must follow InitializeComponent and the field assignments, since it edits designer
        ' controls and reads the lists.
        ShowResults()

    End Sub

    ''' <summary>
    ''' Checks the lists in a fixed order (1D, 2D, QR, PDF417, MicroQR, patch code), and bDone makes
    ''' the first non-empty one the list shown at start. For example, with 1D empty, three QR
    ''' results and two patch codes, QR is shown, the QR and patch buttons gain " - 3" and " - 2",
    ''' and the total is 5.
    ''' </summary>
    Private Sub ShowResults()

        Dim bDone As Boolean = False

        If Not m_Barcode1DResults Is Nothing AndAlso m_Barcode1DResults.Count > 0 Then
            ' The count is appended to the designer text, so this is meant to run once per form; a
            ' null or empty list leaves its button as designed.
            Show1DButton.Text = Show1DButton.Text + " - " + m_Barcode1DResults.Count.ToString()
            m_totalBarcodeCount += m_Barcode1DResults.Count
            Show1DButton.Enabled = True
            UpdateResults(m_Barcode1DResults)
            bDone = True
        End If

        If Not m_Barcode2DResults Is Nothing AndAlso m_Barcode2DResults.Count > 0 Then
            Show2DButton.Text = Show2DButton.Text + " - " + m_Barcode2DResults.Count.ToString()
            m_totalBarcodeCount += m_Barcode2DResults.Count
            Show2DButton.Enabled = True
            If bDone = False Then
                UpdateResults(m_Barcode2DResults)
                bDone = True
            End If
        End If

        If Not m_BarcodeQRResults Is Nothing AndAlso m_BarcodeQRResults.Count > 0 Then
            ShowQRButton.Text = ShowQRButton.Text + " - " + m_BarcodeQRResults.Count.ToString()
            m_totalBarcodeCount += m_BarcodeQRResults.Count
            ShowQRButton.Enabled = True
            If bDone = False Then
                UpdateResults(m_BarcodeQRResults)
                bDone = True
            End If
        End If

        If Not m_BarcodePDF417Results Is Nothing AndAlso m_BarcodePDF417Results.Count > 0 Then
            ShowPDF417Button.Text = ShowPDF417Button.Text + " - " + m_BarcodePDF417Results.Count.ToString()
            m_totalBarcodeCount += m_BarcodePDF417Results.Count
            ShowPDF417Button.Enabled = True
            If bDone = False Then
                UpdateResults(m_BarcodePDF417Results)
                bDone = True
            End If
        End If

        If Not m_BarcodeMicroQRResults Is Nothing AndAlso m_BarcodeMicroQRResults.Count > 0 Then
            ShowMicroQRButton.Text = ShowMicroQRButton.Text + " - " + m_BarcodeMicroQRResults.Count.ToString()
            m_totalBarcodeCount += m_BarcodeMicroQRResults.Count
            ShowMicroQRButton.Enabled = True
            If bDone = False Then
                UpdateResults(m_BarcodeMicroQRResults)
                bDone = True
            End If
        End If

        If Not m_PatchCodeResults Is Nothing AndAlso m_PatchCodeResults.Count > 0 Then
            ShowPatchCodeButton.Text = ShowPatchCodeButton.Text + " - " + m_PatchCodeResults.Count.ToString()
            m_totalBarcodeCount += m_PatchCodeResults.Count
            ShowPatchCodeButton.Enabled = True
            If bDone = False Then
                UpdateResults(m_PatchCodeResults)
                bDone = True
            End If
        End If

        ' With every list null or empty the total is 0 and the panel keeps its designer contents.
        ResultCountLabel.Text = ResultCountLabel.Text + " " + m_totalBarcodeCount.ToString()

    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click

        Close()

    End Sub

    Private Sub BarcodeResults_FormClosing() Handles MyBase.FormClosing

        ' Runs on every way the form closes, CloseButton included.
        ClearResults()

    End Sub

    ''' <summary>
    ''' The fields hold the caller's own list objects, so Clear empties them for the caller too; the
    ''' null checks cover lists that were never supplied.
    ''' </summary>
    Private Sub ClearResults()

        If m_Barcode1DResults IsNot Nothing Then m_Barcode1DResults.Clear()
        If m_Barcode2DResults IsNot Nothing Then m_Barcode2DResults.Clear()
        If m_BarcodeQRResults IsNot Nothing Then m_BarcodeQRResults.Clear()
        If m_BarcodePDF417Results IsNot Nothing Then m_BarcodePDF417Results.Clear()
        If m_BarcodeMicroQRResults IsNot Nothing Then m_BarcodeMicroQRResults.Clear()
        If m_PatchCodeResults IsNot Nothing Then m_PatchCodeResults.Clear()

    End Sub

    Private Sub UpdateResults(ByVal res As List(Of SingleBarcodeInfo))

        ' Removes the previous category's controls first so only one list is on screen; the items
        ' stay in their lists and can be added back on a later click.
        ResultsPanel.Controls.Clear()

        ' Reads res.Count without a null check, so it needs a list; ShowResults calls it only for
        ' non-empty ones.
        For i = 0 To res.Count - 1

            ResultsPanel.Controls.Add(res(i))

        Next

    End Sub

    ''' <summary>
    ''' Each Show button replaces the panel contents with its own list through UpdateResults.
    ''' </summary>
    Private Sub Show1DButton_Click(sender As Object, e As EventArgs) Handles Show1DButton.Click

        UpdateResults(m_Barcode1DResults)

    End Sub

    Private Sub Show2DButton_Click(sender As Object, e As EventArgs) Handles Show2DButton.Click

        UpdateResults(m_Barcode2DResults)

    End Sub

    Private Sub ShowQRButton_Click(sender As Object, e As EventArgs) Handles ShowQRButton.Click

        UpdateResults(m_BarcodeQRResults)

    End Sub

    Private Sub ShowPDF417Button_Click(sender As Object, e As EventArgs) Handles ShowPDF417Button.Click

        UpdateResults(m_BarcodePDF417Results)

    End Sub

    Private Sub ShowMicroQRButton_Click(sender As Object, e As EventArgs) Handles ShowMicroQRButton.Click

        UpdateResults(m_BarcodeMicroQRResults)

    End Sub

    Private Sub ShowPatchCodeButton_Click(sender As Object, e As EventArgs) Handles ShowPatchCodeButton.Click

        UpdateResults(m_PatchCodeResults)

    End Sub

End Class
