''' <summary>
''' A settings dialog for thresholding in the owning Form1. Each control change writes a value
''' straight into one of the owner's fields and then calls its doThreshold, so the image updates
''' live rather than on OK. The mode combo box picks one of three modes. On a real change of mode it
''' sets the threshold scroll bar's labels, range and default value, and shows or hides the
''' smoothing and contrast panels. The scroll bar handlers show the new value in their text boxes
''' and pass the raw integer to the owner. OK and Cancel only set DialogResult and close.
''' </summary>
Public Class Dialog1
    Private ownerForm As Form1
    ''' <summary>
    ''' The last applied mode, 0 to 2. It lets the combo handler skip resetting the controls when
    ''' the same mode is chosen again, and it is the value copied into the owner's _thresholdType.
    ''' </summary>
    Private oldThresholdType As Integer

    Public Sub New(ByRef FormReference As Form1)
        ' Tento hovor vyžaduje Návrhář
        InitializeComponent()

        ' Pokud doplníte další inicializaci, udělejte to pod tímto voláním.
        ownerForm = FormReference
        ' Setting the index can raise SelectedIndexChanged, which uses ownerForm, so the reference
        ' is stored first.
        ModeComboBox.SelectedIndex = 0
        oldThresholdType = 0

    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' DialogResult is set before Close so a caller of ShowDialog receives it.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ModeComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ModeComboBox.SelectedIndexChanged
        Select Case (ModeComboBox.SelectedIndex)

            Case 0
                ' Range and default are reset only when the mode differs from the last one, so
                ' reselecting a mode keeps the current scroll position.
                If (oldThresholdType <> 0) Then
                    ThresholdTitleLabel.Text = "black"
                    ThresholdUnitLabel.Text = "max"
                    ThresholdColonLabel.Text = "white"
                    ThresholdScrollBar.Minimum = 1
                    ThresholdScrollBar.Maximum = 254
                    ThresholdScrollBar.Value = 128
                    ThresholdTextBox.Text = ThresholdScrollBar.Value.ToString()

                    ThresholdPanel.Visible = True
                    SmoothingPanel.Visible = False
                    ContrastPanel.Visible = False
                End If
                oldThresholdType = 0


            Case 1
                If (oldThresholdType <> 1) Then
                    ThresholdTitleLabel.Text = "black"
                    ThresholdUnitLabel.Text = "threshold"
                    ThresholdScrollBar.Minimum = 0
                    ThresholdColonLabel.Text = "kernel"
                    ThresholdScrollBar.Maximum = 100
                    ThresholdScrollBar.Value = 50
                    ThresholdTextBox.Text = ThresholdScrollBar.Value.ToString()

                    ThresholdPanel.Visible = True
                    SmoothingPanel.Visible = False
                    ContrastPanel.Visible = False
                End If
                oldThresholdType = 1

            Case 2
                If (oldThresholdType <> 2) Then
                    ThresholdTitleLabel.Text = "threshold"
                    ThresholdUnitLabel.Text = "white"
                    ThresholdColonLabel.Text = "kernel"
                    ThresholdScrollBar.Minimum = 0
                    ThresholdScrollBar.Maximum = 100
                    ThresholdScrollBar.Value = 35
                    ' Mode 2 shows the scroll value as a fraction with two decimals, for example
                    ' 35 becomes 0.35.
                    ThresholdTextBox.Text = Math.Round(ThresholdScrollBar.Value / 100, 2).ToString()

                    ThresholdPanel.Visible = True
                    ' Only mode 2 shows the smoothing and contrast panels.
                    SmoothingPanel.Visible = True
                    ContrastPanel.Visible = True
                End If
                oldThresholdType = 2

        End Select

        ' Apply thresholding
        ownerForm._thresholdType = oldThresholdType  'set thresholdType of this instance of Form1
        ' This runs on every selection event, even when the mode is unchanged.
        ownerForm.doThreshold()
    End Sub

    Private Sub ThresholdScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles ThresholdScrollBar.Scroll
        ' Pending window messages are handled before the possibly slow recompute.
        Application.DoEvents()
        ' Scroll events can repeat the same value, and only a changed value triggers a recompute.
        If (e.NewValue <> e.OldValue) Then
            If (ModeComboBox.SelectedIndex = 2) Then
                ThresholdTextBox.Text = Math.Round(ThresholdScrollBar.Value / 100, 2).ToString()
            Else
                ThresholdTextBox.Text = e.NewValue.ToString()
            End If

            ' Apply thresholding
            ownerForm._thresholdValue = e.NewValue               'set thresholdValue of this instance of Form1
            ownerForm.doThreshold()
        End If
    End Sub

    Private Sub SmoothingScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles SmoothingScrollBar.Scroll
        Application.DoEvents()
        If (e.NewValue <> e.OldValue) Then

            ' Smoothing has no mode-specific scaling, so the integer is shown as it is.
            SmoothingTextBox.Text = e.NewValue.ToString()

            ' Apply thresholding
            ownerForm._smoothKernel = e.NewValue             'set smoothingKernel of this instance of Form1
            ownerForm.doThreshold()

        End If
    End Sub

    Private Sub ContrastScrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles ContrastScrollBar.Scroll
        Application.DoEvents()
        If (e.NewValue <> e.OldValue) Then
            ContrastTextBox.Text = e.NewValue.ToString()

            ' Apply thresholding
            ownerForm._contrastMinDif = e.NewValue           'set contrastMinDifference of this instance of Form1
            ' Like the other scroll bars, each contrast change reruns the thresholding at once.
            ownerForm.doThreshold()
        End If
    End Sub
End Class
