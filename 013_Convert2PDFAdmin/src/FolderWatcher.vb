' Keeps a two-column table of watched folder paths ("Pfad") and process folders ("Prozessordner")
' in watch.htm beside the executable, one "path|folder" line per row. Loading fills the grid from
' that file, and closing writes the grid back before starting the watch service on Form1.
Imports System.ComponentModel
Imports System.IO

Public Class FolderWatcher
    Private Sub Form_Load(c As Object, e As EventArgs) Handles Me.Load
        Try
            'diese Line für die Größenanpassung der Spalten
            Dim width = Me.Width

            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Without a saved file the grid stays empty.
            If Not File.Exists(Application.StartupPath & "\watch.htm") Then Exit Sub

            Using reader As New StreamReader(Application.StartupPath & "\watch.htm")
                While reader.Peek <> -1
                    ' A line without "|" gives one element, so arr(1) throws and loading stops
                    ' with the rows read so far.
                    Dim arr() As String = reader.ReadLine.Split(New Char() {"|"c})

                    Dim col1 As String = arr(0)
                    Dim col2 As String = arr(1)

                    dgv.Rows.Add(col1, col2)

                End While
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Form_Closing(c As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' An empty grid leaves the file untouched and the service not started.
            If dgv.RowCount = 0 Then Exit Sub

            Dim MyPath As String = Application.StartupPath & "\watch.htm"
            Dim f As String = System.IO.Path.GetFileNameWithoutExtension(MyPath)
            Dim ext As String = System.IO.Path.GetExtension(MyPath)
            Dim dir As String = System.IO.Path.GetDirectoryName(MyPath)
            Dim watchFile = MyPath

            If IO.File.Exists(watchFile) Then
                ' Deleting first means the append-mode writer starts a fresh file.
                IO.File.Delete(watchFile)
            End If

            Using writer As New StreamWriter(watchFile, True)
                Dim daten As String = ""
                For Each r As DataGridViewRow In dgv.Rows
                    For Each col As DataGridViewColumn In dgv.Columns
                        ' Rows with an empty Pfad, such as the new-row placeholder, are skipped.
                        If Convert.ToString(r.Cells("Pfad").Value) = Nothing Then Continue For

                        ' With two columns this builds "C:\in|C:\out" plus a line break per row.
                        If col.Index = 0 Then
                            daten += $"{Convert.ToString(r.Cells("Pfad").Value)}|"
                        Else
                            daten += $"{Convert.ToString(r.Cells("Prozessordner").Value)}{Environment.NewLine}"
                        End If
                    Next

                Next

                ' WriteLine adds one more line break after the last row.
                writer.WriteLine(daten)

            End Using

            Form1.ServiceStart(True)
            Form1.lblServiceStatus.Text = "Watching autom. folder"
            Form1.lblServiceStatus.ForeColor = Color.Green

        Catch ex As Exception

        End Try


    End Sub
End Class
