' Shows a tab-separated log file from the application's startup folder in a grid, where it can be
' filtered by process name and message text or deleted. Loading fills the grid and collects each
' distinct process name from the third column into the dropdown. The reload button passes the
' current dropdown and text-box values to ReloadDGV1, which rereads the whole file on every call.
' Errors are caught and ignored throughout, so a failure can leave the grid partly filled.
Imports System.IO

Public Class LoggingView
    Private Sub LoggingView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            dgv1.Rows.Clear()

            Dim logpath As String = Application.StartupPath & SMTP.Const_logPath

            If File.Exists(logpath) Then
                Dim temp As List(Of String) = File.ReadAllLines(logpath, System.Text.Encoding.Default).ToList

                For x = 0 To temp.Count - 1 Step 1
                    ' Each line is split on tabs, and its fields become the cells of one grid row.
                    Dim parts() = temp.Item(x).Split(vbTab)
                    dgv1.Rows.Add(parts)

                    ' A line with fewer than three fields is still shown, but its missing process
                    ' name raises an error that is swallowed here, so it is left out of the
                    ' dropdown.
                    Try
                        Dim process As String = parts(2)
                        If Not ddlProcess.Items.Contains(process) Then
                            ddlProcess.Items.Add(process)
                        End If
                    Catch ex As Exception

                    End Try


                Next
            End If

            ' Column widths are recalculated only after all rows have been added.
            dgv1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            dgv1.AutoResizeColumns()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnReload_Click(sender As Object, e As EventArgs) Handles btnReload.Click
        Try
            ' A selected index of -1 means no process is chosen, so only the text filter, or no
            ' filter at all, applies.
            If ddlProcess.SelectedIndex <> -1 Then
                If txbSearchText.Text <> "" Then
                    ReloadDGV1(ddlProcess.SelectedItem.ToString, txbSearchText.Text.ToLower)
                Else
                    ReloadDGV1(ddlProcess.SelectedItem.ToString, "")
                End If

            Else
                If txbSearchText.Text <> "" Then
                    ReloadDGV1("", txbSearchText.Text.ToLower)
                Else
                    ReloadDGV1("", "")
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rows are kept only if the third field equals processname exactly (case-sensitive) and the
    ''' fifth field contains SearchString without regard to case; an empty argument disables that
    ''' test. For example, with processname "Convert" and search "ERROR", the fields "Convert" and
    ''' "Error in file" match.
    ''' </summary>
    Public Sub ReloadDGV1(Optional processname As String = "", Optional SearchString As String = "")
        Try


            dgv1.Rows.Clear()

            Dim logpath As String = Application.StartupPath & SMTP.Const_logPath

            If File.Exists(logpath) Then
                Dim temp As List(Of String) = File.ReadAllLines(logpath, System.Text.Encoding.Default).ToList

                For x = 0 To temp.Count - 1 Step 1
                    Dim parts() = temp.Item(x).Split(vbTab)
                    ' A line too short for a field being tested raises an error and is skipped
                    ' rather than shown.
                    Try
                        If processname <> "" Then
                            If SearchString = "" Then
                                If parts(2).ToString = processname Then
                                    dgv1.Rows.Add(parts)
                                End If
                            Else
                                If parts(2).ToString = processname And parts(4).ToString.ToLower.Contains(SearchString.ToLower) Then
                                    dgv1.Rows.Add(parts)
                                End If
                            End If

                        Else
                            If SearchString <> "" Then
                                If parts(4).ToString.ToLower.Contains(SearchString.ToLower) Then
                                    dgv1.Rows.Add(parts)
                                End If
                            Else
                                ' With both filters empty, every line is added, including short
                                ' ones.
                                dgv1.Rows.Add(parts)
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If

            dgv1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            dgv1.AutoResizeColumns()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnDeleteLogfile_Click(sender As Object, e As EventArgs) Handles btnDeleteLogfile.Click
        Try
            Dim logpath As String = Application.StartupPath & SMTP.Const_logPath
            ' A setting other than "DE" or "EN" matches no case, so nothing is asked or deleted.
            Select Case Form1.Anzeigesprache
                Case "DE"
                    If MsgBox("Do you want to delete the log-file?", MsgBoxStyle.OkCancel, "Question") = MsgBoxResult.Ok Then
                        If File.Exists(logpath) Then
                            File.Delete(logpath)
                            ' Reloading with no filters clears the grid, since the file no longer
                            ' exists.
                            ReloadDGV1()
                        End If
                    End If
                Case "EN"
                    If MsgBox("Wollen Sie die Log-Datei löschen?", MsgBoxStyle.OkCancel, "Frage") = MsgBoxResult.Ok Then
                        If File.Exists(logpath) Then
                            File.Delete(logpath)
                            ReloadDGV1()
                        End If
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub
End Class
