' Provides a dialog that either creates a new box row or edits an existing one in the boxes table
' for one account, through the DBConnecter passed in. The first constructor opens an empty form.
' The second fills the text boxes from the current name and folders, reads the six permission
' flags from the matching row and checks the corresponding check boxes. The change handlers set
' AnyValueChanged, which controls both saving and the discard prompt on cancel. Saving goes to
' editBox or createBox depending on editmode, and a separate button creates one box per line of a
' multi-line text box.
Imports System.Windows
Imports System.Windows.Controls

Public Class AddBoxWindow
    ''' <summary>
    ''' Set by every change handler, and reset at the end of the edit constructor so that filling
    ''' the form does not count as a user change.
    ''' </summary>
    Private AnyValueChanged As Boolean = False
    Private dbc As DBConnecter
    Private accountID As Integer
    ''' <summary>
    ''' Set by whichever constructor ran, and decides whether save updates the row or inserts a new
    ''' one.
    ''' </summary>
    Private editmode As Boolean = False
    ''' <summary>
    ''' These hold the row's values as they were when the window opened, and editBox uses them in
    ''' its WHERE clause to find the row even after the user renames it or changes its folders.
    ''' </summary>
    Private oldname As String
    Private oldinput As String
    Private oldoutput As String

    Public Sub New(ByVal ldbc As DBConnecter, ByVal accID As Integer)
        MyBase.New()
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        dbc = ldbc
        accountID = accID
        ' Fügen Sie nach dem Aufruf von InitializeComponent() alle Initialisierungen hinzu.
    End Sub

    Public Sub New(ByVal ldbc As DBConnecter, ByVal accID As Integer, ByVal currentName As String, ByVal currentInput As String, ByVal currentOutput As String)
        MyBase.New()
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        editmode = True
        dbc = ldbc
        accountID = accID
        ' Fügen Sie nach dem Aufruf von InitializeComponent() alle Initialisierungen hinzu.
        oldname = currentName
        oldinput = currentInput
        oldoutput = currentOutput
        boxname_txbx.Text = oldname
        input_txbx.Text = oldinput
        output_txbx.Text = oldoutput
        ' Looks up the row by account, old name and old folders, with backslashes in the folder
        ' paths doubled so each appears twice in the SQL literal. The six returned values are read
        ' in the column order of this SELECT.
        Dim fields As List(Of String) = dbc.getAllFields("SELECT view, change_metadata, edit_Document, send_Document, change_doctype, create_Workflow FROM boxes WHERE accID = " + accountID.ToString() + " AND name = '" + oldname + "' AND input_foldername = '" + oldinput.Replace("\", "\\") + "' AND output_foldername = '" + oldoutput.Replace("\", "\\") + "';")
        'Werte aus der Datenbank einfügen
        If fields(0) = 1 Then
            ViewCckbx.IsChecked = True
        End If

        If fields(1) = 1 Then
            changeMetaCckbx.IsChecked = True
        End If

        If fields(2) = 1 Then
            editDocCckbx.IsChecked = True
        End If
        If fields(3) = 1 Then
            sendDocCckbx.IsChecked = True
        End If
        If fields(4) = 1 Then
            changeDoctypCckbx.IsChecked = True
        End If
        If fields(5) = 1 Then
            createWFCckbx.IsChecked = True
        End If
        ' Assigning the text boxes above raised their TextChanged handlers, and without this reset
        ' an untouched form would still run an UPDATE on save and ask to discard on cancel.
        AnyValueChanged = False
    End Sub

    ''' <summary>
    ''' hier wird der create Sql Code für die Box ausgeführt
    ''' </summary>
    Private Function createBox(ByVal boxname As String, ByVal inputfolder As String, ByVal outputfolder As String) As Boolean
        'Sql Injection test
        If DBConnecter.AntiSQLi.IsMatch(boxname) = False Then
            ' The name must match the DBConnecter.AntiSQLi pattern, otherwise nothing is written
            ' and False keeps the window open.
            MsgBox("Der Boxname enthält unzulässige Zeichen.")
            Return False
        End If

        'Überprüfen von Perioden
        inputfolder = dbc.replaceCharacters(inputfolder)
        outputfolder = dbc.replaceCharacters(outputfolder)

        ' Each checked box becomes 1, and every other state, including an unset IsChecked, stays
        ' 0. The six values fill the columns in the order listed in the INSERT.
        Dim view, change, edit, send, doc, wf As Integer
        view = 0
        change = 0
        edit = 0
        send = 0
        doc = 0
        wf = 0
        If ViewCckbx.IsChecked = True Then
            view = 1
        End If
        If changeMetaCckbx.IsChecked = True Then
            change = 1
        End If
        If editDocCckbx.IsChecked = True Then
            edit = 1
        End If
        If sendDocCckbx.IsChecked = True Then
            send = 1
        End If
        If changeDoctypCckbx.IsChecked = True Then
            doc = 1
        End If
        If createWFCckbx.IsChecked = True Then
            wf = 1
        End If

        'Sql code, der die Box erstellt
        dbc.execute("INSERT INTO boxes(name, input_foldername, output_foldername, accID, view, change_metadata, edit_Document, send_Document, change_doctype, create_Workflow) VALUES ('" + boxname + "', '" + inputfolder + "', '" + outputfolder + "', '" + accountID.ToString() + "', '" + view.ToString() + "', '" + change.ToString() + "', '" + edit.ToString() + "', '" + send.ToString() + "', '" + doc.ToString() + "', '" + wf.ToString() + "');")
        ' Returns True once execute has been called, and the outcome of the INSERT itself is not
        ' checked here.
        Return True
    End Function

    ''' <summary>
    ''' hier wird der Sql code ausgeführt, der die Box editiert
    ''' </summary>
    Private Function editBox(ByVal boxname As String, ByVal inputfolder As String, ByVal outputfolder As String) As Boolean
        'Sql Injection test
        If DBConnecter.AntiSQLi.IsMatch(boxname) = False Then
            MsgBox("Der Boxname enthält unzulässige Zeichen.")
            Return False
        End If

        ' Here the folders also get their backslashes doubled after replaceCharacters, the same
        ' treatment the old values get in the WHERE clause.
        inputfolder = dbc.replaceCharacters(inputfolder).Replace("\", "\\")
        outputfolder = dbc.replaceCharacters(outputfolder).Replace("\", "\\")

        Dim view, change, edit, send, doc, wf As Integer
        view = 0
        change = 0
        edit = 0
        send = 0
        doc = 0
        wf = 0
        If ViewCckbx.IsChecked = True Then
            view = 1
        End If
        If changeMetaCckbx.IsChecked = True Then
            change = 1
        End If
        If editDocCckbx.IsChecked = True Then
            edit = 1
        End If
        If sendDocCckbx.IsChecked = True Then
            send = 1
        End If
        If changeDoctypCckbx.IsChecked = True Then
            doc = 1
        End If
        If createWFCckbx.IsChecked = True Then
            wf = 1
        End If

        ' Permission values are written unquoted here, and the row is matched by the values
        ' captured when the window opened, not by the new ones.
        dbc.execute("UPDATE boxes SET name ='" + boxname + "', input_foldername = '" + inputfolder + "' , output_foldername = '" + outputfolder + "' , view = " + view.ToString() + ", change_metadata = " + change.ToString() + ", edit_Document = " + edit.ToString() + ", send_Document = " + send.ToString() + ", change_doctype = " + doc.ToString() + ", create_Workflow = " + wf.ToString() + " WHERE accID =" + accountID.ToString() + " AND name = '" + oldname + "' AND input_foldername = '" + oldinput.Replace("\", "\\") + "' AND output_foldername = '" + oldoutput.Replace("\", "\\") + "';")
        Return True
    End Function

    Private Sub cancel_btn_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        ' With nothing changed the window closes at once, otherwise it closes only if the user
        ' answers Yes.
        If AnyValueChanged = False Then
            Me.Close()
        Else
            If MessageBox.Show("Möchten Sie die Änderungen verwerfen?", "Achtung", MessageBoxButton.YesNo, MessageBoxImage.Information) = MessageBoxResult.Yes Then
                Me.Close()
            End If
        End If
    End Sub

    Private Sub boxname_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles boxname_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub input_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles input_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub output_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles output_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub save_btn_Click(sender As Object, e As RoutedEventArgs) Handles save_btn.Click
        ' With no change recorded, Save does nothing and the window stays open. If the create or
        ' edit returns False the window also stays open so the name can be corrected.
        If AnyValueChanged = True Then
            If editmode = True Then
                If editBox(boxname_txbx.Text, input_txbx.Text, output_txbx.Text) = True Then
                    Me.Close()
                End If
            Else
                If createBox(boxname_txbx.Text, input_txbx.Text, output_txbx.Text) = True Then
                    Me.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the form as changed when a permission check box is clicked.
    ''' </summary>
    Private Sub checkbox_Clicked(sender As Object, e As RoutedEventArgs)
        AnyValueChanged = True
    End Sub

    Private Sub AddBoxWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Merges the shared MainWindow.dict resource dictionary into this window's resources on
        ' load, then puts the cursor in the name field.
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
        boxname_txbx.Focus()
    End Sub

    Private Sub txbCreateMultipleBoxes_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txbCreateMultipleBoxes.TextChanged
        Try
            AnyValueChanged = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub save_btnMulti_Click(sender As Object, e As RoutedEventArgs) Handles save_btnMulti.Click
        Try
            ' Splitting on LF and then removing CR handles both Windows and Unix line endings, so
            ' "A\r\nB\r\n" gives "A\r", "B\r" and "", which become boxes A and B while the empty
            ' last entry is skipped.
            Dim boxenListe As String() = txbCreateMultipleBoxes.Text.Split(vbLf)
            For Each boxName In boxenListe
                Dim boxNameTmp As String = boxName
                boxNameTmp = boxNameTmp.Replace(vbCr, "").Replace(vbLf, "").Replace(vbCrLf, "")
                If boxNameTmp <> "" Then
                    ' Every box gets the same input and output folders from the single-box fields,
                    ' and a name rejected by createBox is skipped while the loop continues.
                    createBox(boxNameTmp, input_txbx.Text, output_txbx.Text)
                End If
            Next
            ' The window closes after the loop, but if an exception is thrown the remaining lines
            ' are not processed and the window stays open.
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
